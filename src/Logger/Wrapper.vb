Namespace Logger
    ''' <summary>
    ''' Shared entry points to FixIt and to the config file that the error reporting reads.
    ''' </summary>
    Public Class Wrapper
        ''' <summary>
        ''' The config file that GetValueFromAppConfig reads and beside which ShowError logs;
        ''' the program's own config file unless a caller sets it.
        ''' </summary>
        Public Shared appConfigFile As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile

        ''' <summary>
        ''' The value of key in section of appConfigFile, Nothing when it is absent.
        ''' </summary>
        Public Shared Function GetValueFromAppConfig(ByVal key As String, ByVal section As String) As String
            Using config As New XML.AppSettings(appConfigFile, section)
                Return config.GetValue(key)
            End Using
        End Function

        Public Shared Sub ShowError(ByVal message As String, ByVal msgType As Constants.MessageType, ByVal showMsg As Boolean, _
                                    Optional ByVal reserved1 As Boolean = False, Optional ByVal reserved2 As Boolean = False)
            Dim fix As New FixIt
            fix.ShowWriteError(message, appConfigFile, msgType, showMsg, reserved1, reserved2)
        End Sub
    End Class
End Namespace
