Namespace XML
    ''' <summary>
    ''' One &lt;add key="..." value="..."/&gt; entry of an AppSettings section.
    ''' </summary>
    Public Class AppSetting
        Public Key As String
        Public Value As String

        ''' <summary>
        ''' The last two arguments are accepted for the callers and not used.
        ''' </summary>
        Public Sub New(ByVal key As String, ByVal value As String, ByVal reserved1 As String, ByVal reserved2 As String)
            Me.Key = key
            Me.Value = value
        End Sub
    End Class
End Namespace
