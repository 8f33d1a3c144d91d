Namespace Coding

    ''' <summary>
    ''' Код страницы
    ''' </summary>
    Public Enum CodePage

        ''' <summary>
        ''' Западнаяь европейская Windows
        ''' </summary>
        WESTERN_EUROPEAN_WINDOWS = 1252

        ''' <summary>
        ''' Центральная европейская Windows
        ''' </summary>
        CENTRAL_EUROPEAN_WINDOWS = 1250

        ''' <summary>
        ''' Центральная европейская DOS
        ''' </summary>
        CENTRAL_EUROPEAN_DOS = 852

        ''' <summary>
        ''' Центральная европейская ISO
        ''' </summary>
        CENTRAL_EUROPEAN_ISO = 28592

        ''' <summary>
        ''' Baltic Windows
        ''' </summary>
        BALTIC_WINDOWS = 1257

        ''' <summary>
        ''' Кириллица Windows
        ''' </summary>
        CYRILLIC_WINDOWS = 1251

        ''' <summary>
        ''' Кириллица KOI8-R
        ''' </summary>
        CYRILLIC_KOI8_R = 20866

        ''' <summary>
        ''' Кириллица DOS
        ''' </summary>
        CYRILLIC_DOS = 866

        ''' <summary>
        ''' Греческая Windows
        ''' </summary>
        GREEK_WINDOWS = 1253

        ''' <summary>
        ''' Турецая Windows
        ''' </summary>
        TURKISH_WINDOWS = 1254

        ''' <summary>
        ''' Иврит
        ''' </summary>
        HEBREW = 1255

        ''' <summary>
        ''' Арабский
        ''' </summary>
        ARABIC = 1256

        ''' <summary>
        ''' Япония Shift-JIS
        ''' </summary>
        JAPANESE_SHIFT_JIS = 932

        ''' <summary>
        ''' Традиционное Китайское Big5
        ''' </summary>
        CHINESE_TRADITIONAL_BIG5 = 950

        ''' <summary>
        ''' Упрощённое Китайское GB2312
        ''' </summary>
        CHINESE_SIMPLIFIED_GB2312 = 936

        ''' <summary>
        ''' Корейский
        ''' </summary>
        KOREAN = 949

        ''' <summary>
        ''' Корейский ISO
        ''' </summary>
        KOREAN_ISO = 50225

        ''' <summary>
        ''' Тайский
        ''' </summary>
        THAI = 874

        ''' <summary>
        ''' Вьетнамский
        ''' </summary>
        VIETNAMESE = 1258

    End Enum

End Namespace
