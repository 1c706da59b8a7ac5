' Gathers application-wide values that callers read through shared members: display names, web and
' support addresses, log and trace file limits and locations, a nested exception type and a small
' German string table. The Log and Trace paths are taken from Folder.GetFolderUserAppData once,
' when each nested class is first used, so they do not follow later changes to that folder.
' GetResource adds Language.Offset to the tag before looking it up, so the same tag can give
' different text depending on the offset.
Imports PrideTor

''' <summary>
''' This Module contains application-wide defined constants.
''' Please provide your specific values here.
''' </summary>
Class ThisApp

    Friend Shared ReadOnly DisplayName As String = "Addin-Manager"
    Friend Shared ReadOnly DisplayNamePrideTor As String = "PrideTor Addin-Manager"

    Friend Shared ReadOnly ProjectId As String = ""

    Friend Shared ReadOnly Homepage As String = "http://www.product.example/"
    Friend Shared ReadOnly WebShop As String = "http://www.product.example/"

    Private Shared _SupportAddress As String = "support@product.example"
    Friend Shared ReadOnly IsRedemptionStandAlone As Boolean = False

    Friend Shared ReadOnly CallTrace As Boolean = True
    Friend Shared ReadOnly AsyncStartupDelay As Integer = 0

    Friend Class Log
        ''' <summary>
        ''' 100 * 1024 gives 102400, one tenth of the 1024000 limit that Trace uses.
        ''' </summary>
        Friend Shared ReadOnly MaxFileSize As Integer = 100 * 1024
        Friend Shared ReadOnly FileName As String = "error.txt"
        Friend Shared ReadOnly FilePath As String = PrideTor.Folder.GetFolderUserAppData
        Friend Shared ReadOnly DebugFile As Boolean = True
        Friend Shared ReadOnly DebugWindow As Boolean = False
    End Class

    Friend Class Trace
        Friend Shared ReadOnly MaxFileSize As Integer = 1000 * 1024
        Friend Shared ReadOnly FileName As String = "trace.txt"
        Friend Shared ReadOnly FilePath As String = PrideTor.Folder.GetFolderUserAppData
    End Class

    Friend Class Exceptions
        Friend Class ObjectNotFoundException
            Inherits System.ApplicationException

            Friend Sub New(ByVal msg As String, Optional ByVal inner As System.Exception = Nothing)
                MyBase.New(msg, inner)
            End Sub
        End Class
    End Class

    Friend Class Globals
    End Class


    ''' <summary>
    ''' Gets and sets the Support-Email-Address
    ''' </summary>
    ''' <value>Email address</value>
    Friend Shared Property SupportAddress() As String
        Get
            Return _SupportAddress
        End Get
        Set(ByVal Value As String)
            ' The length is converted to Boolean, so an empty string counts as False and leaves
            ' the current address in place.
            If Value.Length Then _SupportAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' Provides a translated string for the given internal resource ID.
    ''' </summary>
    ''' <param name="Tag">Internal identifier for a string</param>
    ''' <returns>String</returns>
    Friend Shared Function GetResource(ByVal Tag As Integer) As String

        Dim retVal As String = ""
        Dim res As Integer = 0

        If Tag = 0 Then Return retVal
        ' With an offset of 0, tag 2001 gives "Beenden"; a sum outside 2000 to 2002 falls to Case
        ' Else and returns the empty string.
        res = Tag + PrideTor.Language.Offset

        Select Case res
            Case 2000
                retVal = "Neue Nachrichten"
            Case 2001
                retVal = "Beenden"
            Case 2002
                retVal = "Ordner anzeigen"
            Case Else
        End Select

        Return retVal
    End Function


End Class
