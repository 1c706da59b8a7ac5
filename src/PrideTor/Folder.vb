Imports System.IO

Namespace Global.PrideTor

    Friend NotInheritable Class Folder

        ''' <summary>
        ''' The user's application-data folder for this program, created when missing. It ends
        ''' in the directory separator, so a file name can be appended directly.
        ''' </summary>
        Friend Shared Function GetFolderUserAppData() As String
            Dim path As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "PrideTor", AddinManager.ThisApp.DisplayName)
            Directory.CreateDirectory(path)
            Return path & IO.Path.DirectorySeparatorChar
        End Function

        ''' <summary>
        ''' True when the user can create or edit the file in the folder. A file that the check
        ''' creates is deleted again.
        ''' </summary>
        Friend Shared Function UserCanCreateOrEditFile(ByVal folder As String, ByVal name As String) As Boolean
            Dim fullname As String = IO.Path.Combine(folder, name)
            Dim existed As Boolean = IO.File.Exists(fullname)
            Try
                IO.File.Open(fullname, FileMode.OpenOrCreate, FileAccess.Write).Close()
                If Not existed Then IO.File.Delete(fullname)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
