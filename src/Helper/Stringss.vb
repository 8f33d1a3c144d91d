' Shared message texts for Helper code: error prefixes that are concatenated into messages, plus
' one descriptive title per routine.
Namespace Helper
Public Class Stringss

    Friend Shared ErrorIn As String = "Ошибка в "
    Friend Shared Errors As String = "Ошибка! "
    ''' <summary>
    ''' It has no trailing space or line break, unlike ErrorIn, so the caller must add its own
    ''' separator after it.
    ''' </summary>
    Friend Shared ErrorDetails As String = "данные в момент ошибки"
    Friend Shared TTConvert1251To8859 As String = "Преобразование строки из 1251 в 8859 или обратно"
    Friend Shared TTAddArray As String = "Строки из второго массива добавляются к первому массиву"

    ' Строки из кода Helper.dll
    Friend Shared TTGetVersionFromPAD As String = "Из Portable Application Description файла выделяет версию программы"


    ' Массив байт преоюразую в строку.
    Friend Shared TTBytesToString1 As String = "Массив байт преоюразую в строку."

End Class
End Namespace
