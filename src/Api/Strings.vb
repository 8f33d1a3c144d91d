' Shared texts for Api code. Helper.StrPtr joins ErrorIn, TTStrPtr and ErrorDetails into its
' exception message, and inside Namespace Api the name Strings binds to this class.
Namespace Api
Public Class Strings

    Friend Shared ErrorIn As String = "Ошибка в "
    Friend Shared Errors As String = "Ошибка! "
    Friend Shared ErrorDetails As String = "данные в момент ошибки"

    ' Название функций
    Friend Shared TTStrPtr As String = "Получит указатель объекта в памити"
    Friend Shared TTCopySecurity As String = "Копирование прав от источника к получателю"

End Class
End Namespace
