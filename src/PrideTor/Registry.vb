Imports Microsoft.Win32

Namespace Global.PrideTor

    ''' <summary>
    ''' Small wrappers over the system registry, the process list and byte decoding.
    ''' </summary>
    Friend NotInheritable Class Registry

        Friend NotInheritable Class CurrentUser
            Friend Shared ReadOnly Property Key As RegistryKey
                Get
                    Return Microsoft.Win32.Registry.CurrentUser
                End Get
            End Property
        End Class

        Friend NotInheritable Class LocalMachine
            Friend Shared ReadOnly Property Key As RegistryKey
                Get
                    Return Microsoft.Win32.Registry.LocalMachine
                End Get
            End Property
        End Class

    End Class

    Friend NotInheritable Class Process

        Friend Shared ReadOnly Property IsOutlookRunning As Boolean
            Get
                ' True when any process named OUTLOOK exists, whatever its path; CleanTests starts
                ' a copy of sleep under that name to make this true.
                Return Diagnostics.Process.GetProcessesByName("OUTLOOK").Length > 0
            End Get
        End Property

    End Class

    Friend NotInheritable Class Convert

        ''' <summary>
        ''' The text in a registry binary value, stored as UTF-16LE.
        ''' </summary>
        Friend Shared Function ByteToString(ByVal bytes As Byte()) As String
            ' Decodes two bytes per character, so a trailing null in the data stays in the result
            ' as a null character.
            Return Text.Encoding.Unicode.GetString(bytes)
        End Function

    End Class

End Namespace
