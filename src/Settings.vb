' Reports whether settings.ini in Folder.GetFolderUserAppData is read-only for the current user,
' and exposes a debug flag that stays False because nothing here assigns it.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Xml.Serialization
Imports PrideTor

Class Settings

    Private Const INI_NAME As String = "settings.ini"

    Private _DebugMode As Boolean = False

    ''' <returns>DebugMode settings value</returns>
    Friend ReadOnly Property DebugMode() As Boolean
        Get
            Return _DebugMode
        End Get
    End Property

    Friend Function IsReadOnly() As Boolean
        Return IsReadOnly(PrideTor.Folder.GetFolderUserAppData & INI_NAME)
    End Function

    Friend Function IsReadOnly(ByVal Fullname As String) As Boolean
        ' An empty path returns False; otherwise the file counts as read-only when the user can
        ' neither create nor edit it in its directory.
        If Fullname.Length > 0 Then
            Dim MyFile As New IO.FileInfo(Fullname)
            Return Not PrideTor.Folder.UserCanCreateOrEditFile(MyFile.Directory.FullName, MyFile.Name)
        End If
        Return False
    End Function

End Class
