' Error description texts for the Helper namespace. The system-error texts are held per instance,
' while the business-logic texts are Friend Shared and used across the assembly.
Namespace Helper
Public Class Errors

#Region "Business logic errors"
#Region "Системные ошибки"
    Public DecToHex_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
    Public DecToHex_2 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"

#End Region
#Region "Бизнес-логика ошибок"

    ''' <summary>
    ''' Because it is shared across the assembly, reassigning it at run time changes the text for
    ''' every caller.
    ''' </summary>
    Friend Shared Convert1251To8859_1 As String = "ваше_описание_ошибки"
    Friend Shared AddArray_1 As String = "ваше_описание_ошибки"

    ' Ошибки из библиотеки Helper.dll
    Friend Shared GetVersionFromPAD_1 As String = "ваше_описание_ошибки"

    Friend Shared BytesToString1_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"

#End Region
#End Region
End Class
End Namespace
