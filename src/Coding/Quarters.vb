Namespace Coding

    ''' <summary>
    ''' Квартал
    ''' </summary>
    Public Enum Quarters

        ''' <summary>
        ''' Первый квартал
        ''' </summary>
        First = 1

        ''' <summary>
        ''' Второй квартал
        ''' </summary>
        Second = 2

        ''' <summary>
        ''' Третий квартал
        ''' </summary>
        Third = 3

        ''' <summary>
        ''' Четвёртый квартал
        ''' </summary>
        Fourth = 4

    End Enum

End Namespace
