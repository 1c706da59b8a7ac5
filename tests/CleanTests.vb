Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Start, clicked on the dialog as the program opens it, on Mono's registry emulation, which
''' the test command points at a folder of the run's own.
''' </summary>
Public Class CleanTests

    ''' <summary>
    ''' Resiliency lists under HKEY_CURRENT_USER, in the native and the Wow6432Node view; Entries
    ''' turns each into one True/False word, the first four words of its result.
    ''' </summary>
    Private Shared ReadOnly Lists As String() = {
        "Software\Microsoft\Office\16.0\Outlook\Resiliency\CrashingAddinList",
        "Software\Wow6432Node\Microsoft\Office\16.0\Outlook\Resiliency\CrashingAddinList",
        "Software\Microsoft\Office\16.0\Outlook\Resiliency\DisabledItems",
        "Software\Wow6432Node\Microsoft\Office\16.0\Outlook\Resiliency\DisabledItems"}
    ''' <summary>
    ''' Per-user add-in keys, giving Entries its fifth and sixth True/False words.
    ''' </summary>
    Private Shared ReadOnly UserAddins As String() = {
        "Software\Microsoft\Office\Outlook\Addins",
        "Software\Wow6432Node\Microsoft\Office\Outlook\Addins"}
    ''' <summary>
    ''' Machine add-in keys, including the ClickToRun copies; each gives Entries a word such as
    ''' DWord2, the value kind followed by LoadBehavior.
    ''' </summary>
    Private Shared ReadOnly MachineAddins As String() = {
        "Software\Microsoft\Office\Outlook\Addins",
        "Software\Wow6432Node\Microsoft\Office\Outlook\Addins",
        "SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Wow6432Node\Microsoft\Office\Outlook\Addins",
        "SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Microsoft\Office\Outlook\Addins"}

    ''' <summary>
    ''' The add-in's entries as Outlook writes them: its name in each list, once as a value
    ''' name and once, upper-cased, as the path in a binary value; its per-user key; and its
    ''' machine keys with LoadBehavior 2.
    ''' </summary>
    Private Shared Sub Seed(ByVal id As String)
        For Each path In Lists
            Using key = Registry.CurrentUser.CreateSubKey(path)
                key.SetValue(id & ".connect", 1, RegistryValueKind.DWord)
                ' Starts with the four bytes of the integer 2, then the upper-cased DLL path in
                ' UTF-16 with a closing null, the layout that Convert.ByteToString reads back.
                Dim data As New List(Of Byte)(BitConverter.GetBytes(2))
                data.AddRange(Encoding.Unicode.GetBytes("C:\Addins\" & id.ToUpper & ".DLL" & vbNullChar))
                key.SetValue(id & "-binary", data.ToArray, RegistryValueKind.Binary)
            End Using
        Next
        For Each path In UserAddins
            ' Only the key's existence matters, so the key that CreateSubKey opens is closed at
            ' once.
            Registry.CurrentUser.CreateSubKey(path & "\" & id & ".connect").Close()
        Next
        For Each path In MachineAddins
            Using key = Registry.LocalMachine.CreateSubKey(path & "\" & id & ".connect")
                key.SetValue("LoadBehavior", 2, RegistryValueKind.DWord)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Whether each of the add-in's entries is there, and its LoadBehavior values.
    ''' </summary>
    Private Shared Function Entries(ByVal id As String) As String
        Dim found As New List(Of String)
        For Each path In Lists
            Using key = Registry.CurrentUser.OpenSubKey(path)
                ' True only while both the value named after the add-in and the binary value
                ' remain in that list.
                found.Add(key.GetValue(id & ".connect") IsNot Nothing AndAlso key.GetValue(id & "-binary") IsNot Nothing)
            End Using
        Next
        For Each path In UserAddins
            found.Add(Registry.CurrentUser.OpenSubKey(path & "\" & id & ".connect") IsNot Nothing)
        Next
        For Each path In MachineAddins
            Using key = Registry.LocalMachine.OpenSubKey(path & "\" & id & ".connect")
                found.Add(key.GetValueKind("LoadBehavior").ToString & key.GetValue("LoadBehavior"))
            End Using
        Next
        ' For a freshly seeded add-in: "True True True True True True DWord2 DWord2 DWord2
        ' DWord2".
        Return String.Join(" ", found)
    End Function

    ''' <summary>
    ''' Types the ID, clicks Start and returns the English texts of the message box that
    ''' follows. The steps given, if any, come after it on the dialog's windows.
    ''' </summary>
    Private Shared Function Clean(ByVal id As String, ByVal ParamArray more As Action(Of Form)()) As String
        Dim message As String = Nothing
        ' Steps in the order Drive hands windows over: the main dialog, then the message box that
        ' Start opens, then the caller's steps, then closing the main dialog.
        Dim steps As New List(Of Action(Of Form)) From {
            Sub(frm)
                Dim dlg As frmMain = frm
                dlg.txtName.Text = id
                dlg.cmdOK.PerformClick()
            End Sub,
            Sub(box)
                ' Captured by the closure; message stays Nothing if no message box ever came.
                message = Ui.TextOf(box)
                box.Close()
            End Sub}
        steps.AddRange(more)
        steps.Add(Sub(frm) frm.Close())
        Using dlg As New frmMain
            ' The English culture makes Language.Offset 10000, so the message matches the English
            ' texts the tests look for.
            Ui.InLanguage("en-US", Sub() Ui.Drive(Sub() dlg.Display(), steps.ToArray))
        End Using
        Return message
    End Function

    <Fact>
    Public Sub StartCleansOnlyTheTypedAddin()
        Seed("MyAddin")
        Seed("OtherAddin")
        ' Snapshot taken before Start, so the second assertion proves the other add-in was left
        ' untouched.
        Dim other As String = Entries("OtherAddin")

        Dim message As String = Clean("MyAddin")

        ' Four lists without either value, two user keys deleted, and four machine keys kept with
        ' LoadBehavior changed from 2 to 3.
        Assert.Equal("False False False False False False DWord3 DWord3 DWord3 DWord3", Entries("MyAddin"))
        Assert.Equal(other, Entries("OtherAddin"))
        Assert.Contains("Deleted values.", message)
        Assert.Contains("LoadBehavior set to 3", message)
    End Sub

    <Fact>
    Public Sub StartChangesNothingWhileOutlookRuns()
        Seed("BusyAddin")
        Dim before As String = Entries("BusyAddin")
        Dim outlook As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(outlook)
        outlook = IO.Path.Combine(outlook, "OUTLOOK")
        ' A copy of sleep named OUTLOOK in its own temporary folder, so the process list shows a
        ' running Outlook.
        IO.File.Copy("/bin/sleep", outlook)
        ' Sleeping 60 seconds outlasts the dialog; Kill in Finally ends it even when the assertion
        ' fails.
        Using process = Diagnostics.Process.Start(outlook, "60")
            Try
                Assert.Contains("Please close Outlook", Clean("BusyAddin"))
            Finally
                process.Kill()
            End Try
        End Using
        ' Same words as before Start: nothing was deleted or changed.
        Assert.Equal(before, Entries("BusyAddin"))
    End Sub

    <Fact>
    Public Sub StartFindsNothingForAnUnknownId()
        Assert.Contains("No values found.", Clean("UnknownAddin"))
    End Sub

    <Fact>
    Public Sub ReportShowsTheLogThatStartWrote()
        Dim before As String = Nothing
        Dim after As String = Nothing
        ' Deleting the log first makes the first report empty; File.Delete does not fail when the
        ' file is absent.
        IO.File.Delete(ThisApp.Log.FilePath & ThisApp.Log.FileName)
        Using dlg As New frmMain
            Ui.Drive(Sub() dlg.Display(),
                Sub(frm) dlg.cmdReport.PerformClick(),
                Sub(window)
                    ' The only control in the window that Log.Show opens is its docked TextBox.
                    before = window.Controls(0).Text
                    window.Close()
                End Sub,
                Sub(frm) frm.Close())
        End Using
        Assert.Equal("", before)

        Seed("LoggedAddin")
        Clean("LoggedAddin",
            Sub(frm) CType(frm, frmMain).cmdReport.PerformClick(),
            Sub(window)
                after = window.Controls(0).Text
                window.Close()
            End Sub)

        Dim lines As String() = after.ToLower.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.EndsWith("started - addin-id: loggedaddin", lines.First)
        ' Two values in each of the four lists make 8, plus the two per-user keys, gives 10.
        Assert.Equal(10, lines.Count(Function(l) l.Contains("deleted: hkey_current_user\software\") AndAlso l.Contains("loggedaddin")))
        Assert.Equal(4, lines.Count(Function(l) l.Contains("loadbehavior set to 3: hkey_local_machine\software\") AndAlso l.EndsWith("loggedaddin.connect")))
        Assert.EndsWith("finished", lines.Last)
        ' One started line, 10 deletions, 4 LoadBehavior changes and one finished line make 16.
        Assert.Equal(16, lines.Length)
    End Sub

End Class
