Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Threading
Imports SysaLix.Common.Coding

Public Class ConverterTests
    ''' <summary>
    ''' These reference encodings are built straight from code page numbers, so the expected bytes
    ''' and strings do not depend on Converter's own CodePage mapping.
    ''' </summary>
    Private Shared ReadOnly Cp1251 As Encoding = Encoding.GetEncoding(1251)
    Private Shared ReadOnly Cp866 As Encoding = Encoding.GetEncoding(866)
    Private Shared ReadOnly Koi8 As Encoding = Encoding.GetEncoding(20866)

    <Fact>
    Public Sub FileEncodeDecodeRewrites1251TextAsKoi8R()
        ' Each run gets a fresh GUID-named folder, and the Finally deletes it with both files even
        ' when an assertion fails.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(dir)
        Try
            Dim source As String = Path.Combine(dir, "win.txt"), dest As String = Path.Combine(dir, "koi.txt")
            File.WriteAllBytes(source, Cp1251.GetBytes("Привет, мир"))
            ' The return value is the text as decoded from the 1251 source, before it is
            ' re-encoded for the destination.
            Assert.Equal("Привет, мир", Converter.FileEncodeDecode(source, dest, Encode.ANSI, CodePage.CYRILLIC_WINDOWS, Encode.ANSI, CodePage.CYRILLIC_KOI8_R))
            ' Comparing bytes rather than text proves the file was written in KOI8-R with nothing
            ' added.
            Assert.Equal(Koi8.GetBytes("Привет, мир"), File.ReadAllBytes(dest))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    ' Text goes through the source and target encodings; letters the target lacks get its fallback.
    <Fact>
    Public Sub ConvertTextEncodingKeepsWhatBothCodePagesHold()
        Dim c As New Converter(Cp1251, Cp866)
        ' Every letter of "Ёлка" exists in both 1251 and 866, so the word survives the trip.
        Assert.Equal("Ёлка", c.ConvertTextEncoding("Ёлка"))
        ' Code page 1252 has no Cyrillic letters, so each of the four letters becomes "?".
        Assert.Equal("????", c.ConvertTextEncoding("Ёлка", Koi8, Encoding.GetEncoding(1252)))
        ' The encodings given last stay on the instance.
        Assert.Equal("??", c.ConvertTextEncoding("да"))
        ' The enum overload resolves ANSI with CYRILLIC_DOS to 866, and UTF8 regardless of the
        ' THAI code page. A UTF-8 target keeps both letters.
        Assert.Equal("да", c.ConvertTextEncoding("да", Encode.ANSI, CodePage.CYRILLIC_DOS, Encode.UTF8, CodePage.THAI))
        Assert.Equal(Encoding.UTF8, c.TARGET_ENCODING)
        ' Assert.Throws needs exactly System.Exception here. An Encode of 0 throws in this
        ' overload, although GetEncodingIs maps it to Encoding.Default.
        Assert.Throws(Of Exception)(Function() c.ConvertTextEncoding(Nothing))
        Assert.Throws(Of Exception)(Function() c.ConvertTextEncoding("да", Encode.ANSI, CodePage.CYRILLIC_DOS, CType(0, Encode), CodePage.THAI))
    End Sub

    ' The bytes come from Encoding.Default; under ru-RU the target bytes come back as 1251 letters.
    <Fact>
    Public Sub TextConverterGivesTargetBytesAsAnsiText()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("ru-RU")
        Try
            ' The source code page is whatever Encoding.Default reports, cast to the CodePage
            ' enum; the target is 866.
            Dim result As String = Converter.TextConverter("Привет", CType(Encoding.Default.CodePage, CodePage), CodePage.CYRILLIC_DOS)
            ' The expected value is "Привет" encoded in 866, with those bytes then read as 1251
            ' characters.
            Assert.Equal(Cp1251.GetString(Cp866.GetBytes("Привет")), result)
            ' A CodePage of 1 makes the call throw System.Exception itself.
            Assert.Throws(Of Exception)(Function() Converter.TextConverter("a", CType(1, CodePage), CodePage.CYRILLIC_DOS))
        Finally
            ' Restoring the culture keeps ru-RU from leaking into later tests on the same thread.
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub CodePageAndEncodingLookups()
        ' MyCodePageIs accepts either a numeric string or a member name. An unmatched number such
        ' as "7777" falls back to WESTERN_EUROPEAN_WINDOWS.
        Assert.Equal(CodePage.CYRILLIC_WINDOWS, Converter.MyCodePageIs("10"))
        Assert.Equal(CodePage.CYRILLIC_KOI8_R, Converter.MyCodePageIs("CYRILLIC_KOI8_R"))
        Assert.Equal(CodePage.WESTERN_EUROPEAN_WINDOWS, Converter.MyCodePageIs("7777"))
        Assert.Equal(866, Converter.GetEncodingIs(Encode.ANSI, CodePage.CYRILLIC_DOS).CodePage)
        ' BIGENDIANUNICODE ignores the THAI code page, and an Encode of 0, which names no member,
        ' gives Encoding.Default.
        Assert.Equal(Encoding.BigEndianUnicode, Converter.GetEncodingIs(Encode.BIGENDIANUNICODE, CodePage.THAI))
        Assert.Equal(Encoding.Default, Converter.GetEncodingIs(CType(0, Encode), CodePage.THAI))
    End Sub
End Class
