' Runs a modal dialog that takes an add-in identifier, removes matching entries under
' Registry.CurrentUser.Key and sets a LoadBehavior value of 3 under Registry.LocalMachine.Key.
' Display assigns resource IDs to the controls, shows the form and returns its result. Clicking
' Start runs Execute, which does nothing while IsOutlookRunning is true and otherwise calls
' FindAndDeleteSubKeys, FindAndDeleteKey and SetLoadBehavior in a fixed order. Those helpers share
' two ByRef flags owned by Execute that they only ever set to True, and Execute's Finally turns
' the flags into the summary message. GetResource supplies every caption and message, shifted by
' Language.Offset.
Option Explicit On
Option Strict Off

Imports Microsoft.Win32
Imports PrideTor
Imports PrideTor.ControlsTT
Imports System.Windows.Forms


Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements PrideTor.IControlResource


    ' Properties

    Public ReadOnly Property Formular As Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' True between the form's Load and FormClosed events, as set by Dialog_Load and
    ''' Dialog_FormClosed.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Friend ReadOnly Property MyParent As Object
        Get
            Return _parent
        End Get
    End Property


    ' Variables

    Private _owner As IWin32Window = Nothing
    ''' <summary>
    ''' Stored by Display and returned through MyParent.
    ''' </summary>
    Private _parent As Object = Nothing
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False


    ' Office-Versions

    Dim Versions As String() = {"16.0"}


    ' Methods
    ''' <summary>
    ''' Startroutine
    ''' </summary>
    Friend Shared Sub Main()
        ' Any exception from Display, including the one it rethrows after showing its own message
        ' box, ends here as a second message box.
        Try
            My.Forms.frmMain.Display()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The tags are assigned before LabelControls is handed the form, which implements
    ''' IControlResource; each ID is a key of GetResource below, for example 2004 for the report
    ''' button.
    ''' </summary>
    Friend Function Display(Optional ByVal parent As Object = Nothing, Optional ByVal owner As IWin32Window = Nothing) As DialogResult
        Dim retVal As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.None

        Try
            _owner = owner
            _parent = parent

            Me.Tag = New PrideTor.ControlsTT.ControlDescription(2000) 'PrideTor Addin-Manager
            Me.cmdOK.Tag = New PrideTor.ControlsTT.ControlDescription(2001) '&Start
            Me.cmdClose.Tag = New PrideTor.ControlsTT.ControlDescription(2002) 'Schließen
            Me.cmdReport.Tag = New PrideTor.ControlsTT.ControlDescription(2004) 'Bericht
            Me.lblDesc.Tag = New PrideTor.ControlsTT.ControlDescription(2005) 'Dieses Tool bereinigt die Registry, ...
            Me.lblName.Tag = New PrideTor.ControlsTT.ControlDescription(2003) 'ID des Addins

            PrideTor.ControlsTT.LabelControls(Me, Nothing)
            ' With disableAll False every control is enabled except Start, which stays off until
            ' txtName holds text.
            EnableControls(False)
            ' ShowDialog blocks until the form closes, so the registry work happens during this
            ' call, through the Start button's Click handler.
            retVal = Me.ShowDialog(owner)

            If retVal = Windows.Forms.DialogResult.OK Then
                Try
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    MsgBox(Err.Description, MsgBoxStyle.Information)
                End Try
            End If

            Return retVal
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Me.Close()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Start is disabled for the whole run and re-enabled in Finally, which also runs after the
    ''' early Exit Sub.
    ''' </summary>
    Private Sub Execute(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim MySearchString As String
        Dim valueDeleted As Boolean
        Dim loadBehaviorSet As Boolean
        Dim Cancel As Boolean

        Try
            cmdOK.Enabled = False
            Dim addinId As String = txtName.Text
            ' The raw ID is logged as typed; each helper builds its own lower-case copy.
            PrideTor.Log.WriteMsg(GetResource(3002), addinId)

            ' The check comes before any registry access, so no key is touched; Cancel makes
            ' Finally skip the summary.
            If PrideTor.Process.IsOutlookRunning Then
                MsgBox(GetResource(3000), MsgBoxStyle.Information)
                PrideTor.Log.WriteMsg(GetResource(3004))
                Cancel = True
                Exit Sub
            End If

            MySearchString = "Software\Microsoft\Office\{0}\Outlook\Resiliency\CrashingAddinList\"
            ' The {0} in the path is replaced by each Versions entry in turn; with the single
            ' entry "16.0", one formatted path is searched.
            FindAndDeleteSubKeys(MySearchString, addinId, valueDeleted)

            MySearchString = "Software\Wow6432Node\Microsoft\Office\{0}\Outlook\Resiliency\CrashingAddinList\"
            FindAndDeleteSubKeys(MySearchString, addinId, valueDeleted)

            MySearchString = "Software\Microsoft\Office\{0}\Outlook\Resiliency\DisabledItems\"
            FindAndDeleteSubKeys(MySearchString, addinId, valueDeleted)

            MySearchString = "Software\Wow6432Node\Microsoft\Office\{0}\Outlook\Resiliency\DisabledItems\"
            FindAndDeleteSubKeys(MySearchString, addinId, valueDeleted)

            'Reagiert nicht
            MySearchString = "Software\Microsoft\Office\{0}\Outlook\Resiliency\DoNotDisableAddinList\"

            'Reagiert nicht
            MySearchString = "Software\Wow6432Node\Microsoft\Office\{0}\Outlook\Resiliency\DoNotDisableAddinList\"

            'Access denied hier
            MySearchString = "Software\Microsoft\Office\Outlook\Addins\"
            ' The Addins paths have no {0}, so they are used unformatted. Deletion here goes
            ' through Registry.CurrentUser.Key, while the LoadBehavior steps below go through
            ' Registry.LocalMachine.Key.
            FindAndDeleteKey(MySearchString, addinId, valueDeleted)

            'Access denied hier
            MySearchString = "Software\Wow6432Node\Microsoft\Office\Outlook\Addins\"
            FindAndDeleteKey(MySearchString, addinId, valueDeleted)

            'Anpassen nicht gelöschter Schlüssel
            MySearchString = "Software\Microsoft\Office\Outlook\Addins\"
            SetLoadBehavior(MySearchString, addinId, loadBehaviorSet)

            'Anpassen nicht gelöschter Schlüssel
            MySearchString = "Software\Wow6432Node\Microsoft\Office\Outlook\Addins\"
            SetLoadBehavior(MySearchString, addinId, loadBehaviorSet)

            'Click to run Office 2013
            MySearchString = "SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Wow6432Node\Microsoft\Office\Outlook\Addins\"
            ' Only SetLoadBehavior lets exceptions out, because both delete helpers catch
            ' everything. An error here skips the remaining calls, and flags already set stay set
            ' for the summary.
            SetLoadBehavior(MySearchString, addinId, loadBehaviorSet)

            MySearchString = "SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Microsoft\Office\Outlook\Addins\"
            SetLoadBehavior(MySearchString, addinId, loadBehaviorSet)

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(Err.Description, MsgBoxStyle.Information)
        Finally
            ' With deletions only, the summary shows the 3005 text. With LoadBehavior changes
            ' only, it shows a newline plus the 3007 text, since &= onto Nothing yields just the
            ' appended part. With both it shows both lines, and with neither the 3006 text.
            If Not Cancel Then
                PrideTor.Log.WriteMsg(GetResource(3003))
                Dim result As String = Nothing
                If valueDeleted Then
                    result = GetResource(3005)
                End If
                If loadBehaviorSet Then
                    result &= ControlChars.NewLine & GetResource(3007)
                End If
                If result Is Nothing Then
                    result = GetResource(3006)
                End If
                MsgBox(GetResource(3003) & ControlChars.NewLine & result, MsgBoxStyle.Information)
            End If
            cmdOK.Enabled = True
        End Try
    End Sub


    ''' <summary>
    ''' Removes, from each version-formatted path, a value whose name is &lt;id&gt;.connect, or an
    ''' array value whose text from Convert.ByteToString contains &lt;id&gt;.dll, all compared in
    ''' lower case. For the ID "My.Addin" these are "my.addin.connect" and "my.addin.dll".
    ''' </summary>
    Private Sub FindAndDeleteSubKeys(ByVal find As String, ByVal id As String, ByRef valueDeleted As Boolean)

        Dim regMS As RegistryKey = Nothing
        Dim counter As Integer
        Dim folder As String = ""
        Dim asValue As Object = Nothing
        Dim valueName As String = ""
        Dim idConnect As String

        idConnect = id.ToLower & ".connect"
        id = id.ToLower & ".dll"

        Try
            For counter = 0 To Versions.Length - 1
                folder = String.Format(find, Versions(counter))
                regMS = PrideTor.Registry.CurrentUser.Key.OpenSubKey(folder, True)
                ' A path missing for one version is skipped, and the remaining versions are still
                ' searched.
                If regMS Is Nothing Then Continue For
                If regMS.ValueCount > 0 Then
                    ' The walk runs from the last index down and rereads the names each step, so
                    ' deleting the current value leaves the lower indexes still to be visited
                    ' where they were.
                    For i As Integer = regMS.ValueCount - 1 To 0 Step -1
                        valueName = regMS.GetValueNames()(i)
                        If valueName.ToLower = idConnect Then
                            regMS.DeleteValue(valueName)
                            valueDeleted = True
                            PrideTor.Log.WriteMsg(GetResource(3001), regMS.Name & "\" & valueName) 'Gelöscht
                            ' Continue For here continues the inner loop over values, not the
                            ' outer loop over versions.
                            Continue For
                        Else
                            asValue = regMS.GetValue(valueName)
                            If IsArray(asValue) Then
                                If PrideTor.Convert.ByteToString(asValue).ToLower.IndexOf(id) > -1 Then
                                    regMS.DeleteValue(valueName)
                                    valueDeleted = True
                                    PrideTor.Log.WriteMsg(GetResource(3001), regMS.Name & "\" & valueName) 'Gelöscht
                                End If
                            End If
                        End If
                    Next
                End If
                regMS.Close()
            Next
        Catch ex As Exception
            Try
                If regMS IsNot Nothing Then
                    regMS.Close()
                End If
            Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the subkey named &lt;id&gt;.connect, lower-cased, directly under the given path of
    ''' Registry.CurrentUser.Key.
    ''' </summary>
    Private Sub FindAndDeleteKey(ByVal key As String, ByVal id As String, ByRef valueDeleted As Boolean)
        Dim regMS As RegistryKey = Nothing
        Dim regAddin As RegistryKey = Nothing

        id = id.ToLower & ".connect"

        Try
            regMS = PrideTor.Registry.CurrentUser.Key.OpenSubKey(key, True)
            If regMS Is Nothing Then Exit Sub
            If regMS.SubKeyCount > 0 Then
                ' Opened read-only, only to check that the subkey exists and to get its full name
                ' for the log.
                regAddin = regMS.OpenSubKey(id)
                If regAddin Is Nothing Then Exit Sub
                ' DeleteSubKey throws if the add-in key has subkeys of its own or if access is
                ' refused. The empty Catch swallows that, so valueDeleted stays as it was.
                regMS.DeleteSubKey(id)
                valueDeleted = True
                PrideTor.Log.WriteMsg(GetResource(3001), regAddin.Name) 'Gelöscht
            End If
        Catch ex As Exception
        Finally
            Try
                If regAddin IsNot Nothing Then
                    regAddin.Close()
                End If
            Catch : End Try
            Try
                If regMS IsNot Nothing Then
                    regMS.Close()
                End If
            Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' Writes LoadBehavior into the &lt;id&gt;.connect subkey, lower-cased, under the given path;
    ''' SetValue with an Integer stores a DWORD.
    ''' </summary>
    Private Sub SetLoadBehavior(ByVal key As String, ByVal id As String, ByRef loadBehaviorSet As Boolean)
        Dim regMS As RegistryKey = Nothing
        Dim regAddin As RegistryKey = Nothing

        id = id.ToLower & ".connect"

        Try
            ' Writing needs write access to the local machine hive. Without it the open, or under
            ' Mono the Flush, fails and Execute logs and shows the error; loadBehaviorSet stays
            ' unchanged.
            regMS = PrideTor.Registry.LocalMachine.Key.OpenSubKey(key, True)
            If regMS Is Nothing Then Exit Sub
            ' A path with no subkeys, or without the add-in's subkey, leaves loadBehaviorSet
            ' untouched, and Finally still closes whatever was opened.
            If regMS.SubKeyCount > 0 Then
                regAddin = regMS.OpenSubKey(id, True)
                If regAddin Is Nothing Then Exit Sub
                regAddin.SetValue("LoadBehavior", 3)
                ' Flush commits the write before the flag is set and the change is logged.
                regAddin.Flush()
                loadBehaviorSet = True
                PrideTor.Log.WriteMsg(GetResource(3007), regAddin.Name) 'LoadBehavior auf 3 gesetzt
            End If
        Finally
            Try
                If regAddin IsNot Nothing Then
                    regAddin.Close()
                End If
            Catch : End Try
            Try
                If regMS IsNot Nothing Then
                    regMS.Close()
                End If
            Catch : End Try
        End Try
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        Try
            ' Start follows the text box: any non-empty ID enables it, and clearing the box
            ' disables it.
            cmdOK.Enabled = (txtName.Text.Length > 0)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReport.Click
        Try
            ' Shows the log written through Log.WriteMsg, where Execute records its start, each
            ' deleted entry and its end.
            PrideTor.Log.Show()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Passing True disables every input control, Close included.
    ''' </summary>
    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)
        Try
            ' Start is enabled only while an ID has been typed, as in txtName_TextChanged.
            cmdOK.Enabled = Not disableAll AndAlso txtName.Text.Length > 0
            txtName.Enabled = Not disableAll
            cmdReport.Enabled = Not disableAll
            cmdClose.Enabled = Not disableAll
        Catch : End Try
    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        _isLoaded = True
    End Sub

    ''' <summary>
    ''' Adds Language.Offset to the tag and looks up the sum in two blocks, 2000 to 3007 in German
    ''' and 12000 to 13007 in English. With an offset of 0, tag 3003 gives "Beendet"; with 10000 it
    ''' becomes 13003, "Finished". Tag 0, and any sum outside the table, returns an empty string.
    ''' Unqualified GetResource calls in this form resolve here, not to ThisApp.GetResource.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim retVal As String = ""
        Dim res As Integer = 0

        If Tag = 0 Then Return retVal
        res = Tag + PrideTor.Language.Offset

        Select Case res
            Case 2000
                retVal = " PrideTor Addin-Manager"
            Case 2001
                retVal = "&Start"
            Case 2002
                retVal = "Schließen"
            Case 2003
                retVal = "Geben Sie hier die Kennung des Addins ein." & ControlChars.NewLine & "Die Kennung erfahren Sie vom Hersteller"
            Case 2004
                retVal = "Bericht"
            Case 2005
                retVal = "Dieses Tool bereinigt die Registry, so dass ein Addin nicht bei jedem Start Outlooks manuell aktiviert werden muss."

            Case 3000
                retVal = "Bitte beenden Sie Outlook und drücken Sie dann erneut auf 'Start'"
            Case 3001
                retVal = "Gelöscht"
            Case 3002
                retVal = "Gestartet - Addin-ID"
            Case 3003
                retVal = "Beendet"
            Case 3004
                retVal = "Abbruch. Outlook läuft."
            Case 3005
                retVal = "Es wurden Einträge gelöscht. Details stehen im Bericht."
            Case 3006
                retVal = "Es wurden keine Einträge gefunden."
            Case 3007
                retVal = "Startwert wurde auf 3 gesetzt"

            Case 12000
                retVal = " PrideTor Addin-Manager"
            Case 12001
                retVal = "&Start"
            Case 12002
                retVal = "Close"
            Case 12003
                retVal = "Enter the ID of the Addin." & ControlChars.NewLine & "Please ask the vendor for the ID"
            Case 12004
                retVal = "Report"
            Case 12005
                retVal = "This tool cleans the Registry, so that an Addin doesn´t have to be manually activated each time Outlook starts."

            Case 13000
                retVal = "Please close Outlook, then press again on 'Start'"
            Case 13001
                retVal = "Deleted"
            Case 13002
                retVal = "Started - Addin-ID"
            Case 13003
                retVal = "Finished"
            Case 13004
                retVal = "Cancelled. Outlook is running."
            Case 13005
                retVal = "Deleted values. See the report for details."
            Case 13006
                retVal = "No values found."
            Case 13007
                retVal = "LoadBehavior set to 3"
        End Select

        Return retVal
    End Function

End Class
