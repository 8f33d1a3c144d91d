Namespace Logger
    ''' <summary>
    ''' Turns exceptions into the tagged text that ErrorForm parses, writes messages to a log file
    ''' and shows them in ErrorForm.
    ''' </summary>
    Public Class FixIt

        ''' <summary>
        ''' The exception and each of its inner exceptions as numbered blocks:
        ''' &lt;0&gt;message&lt;StackTrace/&gt;Stack = trace&lt;/0&gt;&lt;1&gt;...&lt;/1&gt;. Never throws.
        ''' </summary>
        Public Shared Function ErrorDetails(ByVal ex As Exception) As String
            Dim details As New System.Text.StringBuilder
            Dim n As Integer = 0
            Try
                Do While ex IsNot Nothing
                    details.Append("<" & n & ">" & ex.Message & "<StackTrace/>Stack = " & ex.StackTrace & "</" & n & ">")
                    ex = ex.InnerException
                    n += 1
                Loop
            Catch
            End Try
            Return details.ToString
        End Function

        ''' <summary>
        ''' The log file of a config file: the same path with the extension .log
        ''' (Shop.exe.config gives Shop.exe.log).
        ''' </summary>
        Private Shared Function LogFileName(ByVal configFile As String) As String
            Return System.IO.Path.ChangeExtension(configFile, ".log")
        End Function

        ''' <summary>
        ''' Appends the message with date, time and msgType to the log file of configFile; when
        ''' showMsg is True, shows it in ErrorForm, modally. The last two arguments are accepted
        ''' for the callers and not used.
        ''' </summary>
        Public Sub ShowWriteError(ByVal message As String, ByVal configFile As String, _
                                  ByVal msgType As Constants.MessageType, ByVal showMsg As Boolean, _
                                  Optional ByVal reserved1 As Boolean = False, Optional ByVal reserved2 As Boolean = False)
            Try
                System.IO.File.AppendAllText(LogFileName(configFile), _
                    DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & msgType.ToString & " " & message & Environment.NewLine)
            Catch ex As Exception
            End Try
            If showMsg Then
                Dim form As New ErrorForm
                form.ClipboardMsg = message
                form.ShowDialog()
            End If
        End Sub
    End Class
End Namespace
