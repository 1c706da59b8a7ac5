Imports System.IO

Namespace Global.PrideTor

    ''' <summary>
    ''' The program's log file, named by ThisApp.Log.
    ''' </summary>
    Friend NotInheritable Class Log

        Private Shared ReadOnly Property FullName As String
            Get
                Return AddinManager.ThisApp.Log.FilePath & AddinManager.ThisApp.Log.FileName
            End Get
        End Property

        ''' <summary>
        ''' Appends a dated line, with the detail after a colon when one is given. A log that has
        ''' passed ThisApp.Log.MaxFileSize is started anew.
        ''' </summary>
        Friend Shared Sub WriteMsg(ByVal text As String, Optional ByVal detail As String = "")
            Dim info As New FileInfo(FullName)
            Dim append As Boolean = Not (info.Exists AndAlso info.Length > AddinManager.ThisApp.Log.MaxFileSize)
            If detail.Length > 0 Then text &= ": " & detail
            Using writer As New StreamWriter(FullName, append)
                writer.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & text)
            End Using
        End Sub

        Friend Shared Sub WriteMsg(ByVal ex As Exception)
            WriteMsg(ex.GetType.Name, ex.ToString)
        End Sub

        ''' <summary>
        ''' Shows the log in a read-only window; an empty one while there is no log.
        ''' </summary>
        Friend Shared Sub Show()
            Using frm As New Form, box As New TextBox
                box.Multiline = True
                box.ReadOnly = True
                box.ScrollBars = ScrollBars.Both
                box.Dock = DockStyle.Fill
                box.Text = If(IO.File.Exists(FullName), IO.File.ReadAllText(FullName), "")
                frm.Controls.Add(box)
                frm.Text = FullName
                frm.Size = New Drawing.Size(640, 400)
                frm.ShowDialog()
            End Using
        End Sub

    End Class

End Namespace
