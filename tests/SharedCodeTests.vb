''' <summary>
''' The PrideTor log's size rule and the settings file check, on HOME as the test command sets it.
''' </summary>
Public Class SharedCodeTests

    <Fact>
    Public Sub LogStartsAnewOncePastItsLimit()
        Dim logFile As String = ThisApp.Log.FilePath & ThisApp.Log.FileName
        ' At exactly MaxFileSize, WriteMsg still appends, since only a greater length restarts the
        ' log; one byte more makes it start anew, dropping the x's.
        For Each size In {ThisApp.Log.MaxFileSize, ThisApp.Log.MaxFileSize + 1}
            ' Each x is one byte in UTF-8, so the file length equals size.
            IO.File.WriteAllText(logFile, New String("x"c, size))
            PrideTor.Log.WriteMsg("Next")
            Dim text As String = IO.File.ReadAllText(logFile)
            Assert.EndsWith("Next" & Environment.NewLine, text)
            Assert.Equal(size <= ThisApp.Log.MaxFileSize, text.StartsWith("x"))
        Next
    End Sub

    <Fact>
    Public Sub IsReadOnlyTellsWhetherTheFileCanBeWritten()
        Dim settings As New Settings
        Dim ini As String = PrideTor.Folder.GetFolderUserAppData & "settings.ini"
        Dim existing As String = IO.Path.GetTempFileName
        IO.File.WriteAllText(existing, "kept")

        Assert.False(settings.IsReadOnly(""))
        Assert.False(settings.IsReadOnly())
        ' The check of the default settings file must leave no file behind.
        Assert.False(IO.File.Exists(ini))
        Assert.False(settings.IsReadOnly(existing))
        ' The check must not alter an existing file's content.
        Assert.Equal("kept", IO.File.ReadAllText(existing))
        ' A folder that does not exist, so the file cannot be created.
        Assert.True(settings.IsReadOnly(IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName, "settings.ini")))
    End Sub

End Class
