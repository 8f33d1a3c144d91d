' Message texts for Security code: Public Shared error prefixes that other assemblies can read,
' and Friend Shared titles for the hashing routines.
Namespace Security
Public Class Strings

    Public Shared ErrorIn As String = "Ошибка в "
    Public Shared Errors As String = "Ошибка! "
    ''' <summary>
    ''' It ends with a space, unlike ErrorDetails in the Helper namespace.
    ''' </summary>
    Public Shared ErrorDetails As String = "данные в момент ошибки "

#Region "Хинты в формах, а также при isclick  ListView "
    ' tooltips -> ttKeyPairsList_Click ResourceStrings
    Friend Shared TTCreateHash As String = "Возвращает hash SHA1 base64 виде"
    Friend Shared TTGetHashSha512 As String = "Возвращает hash Sha512 в base64 виде"

    Friend Shared TTAddFileSecurity As String = ""
#End Region

End Class
End Namespace
