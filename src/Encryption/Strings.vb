Namespace Encryption
''' <summary>
''' Тексты модуля
''' </summary>
''' <remarks></remarks>
Public Class Strings


    Friend Shared ErrorIn As String = "Ошибка в "
    Friend Shared Errors As String = "Ошибка! "
    ''' <summary>
    ''' ErrorDetails ends with a space here, so text appended directly stays separated.
    ''' </summary>
    Friend Shared ErrorDetails As String = "данные в момент ошибки "

    ' tooltips -> ttKeyPairsList_Click ResourceStrings
    '  - хинты в формах, а также при isclick  ListView 
    Friend Shared TTEncrypt As String = "Шифруем текст на публичном ключе"
    ''' <summary>
    ''' TT fields hold tooltip descriptions for the methods named after the TT prefix.
    ''' </summary>
    Friend Shared TTCreateKeyPair As String = "Создаем пару RSA ключей"
    Friend Shared TTDecrypt64 As String = "Декрептуем строку на основе RSA ключей"

End Class
End Namespace
