Imports SysaLix.Common.IO
Imports SysaLix.Common.Coding

Public Class StreamsTests
    Inherits TempFolderTest

    ''' <summary>
    ''' dir is set by TempFolderTest's field initialiser before this one runs, so each test writes
    ''' a.txt in its own fresh folder.
    ''' </summary>
    Private ReadOnly f As String = System.IO.Path.Combine(dir, "a.txt")
    Private ReadOnly s As New Streams

    ' L6, L7, L8
    <Fact>
    Public Sub StreamsWriteReadAndReplaceInTheGivenEncoding()
        ' The expected bytes come from the framework's 1251 encoder, so ANSI paired with
        ' CYRILLIC_WINDOWS must write plain single-byte Windows-1251 with no preamble.
        Dim cp1251 As System.Text.Encoding = System.Text.Encoding.GetEncoding(1251)
        s.StringBuilderToFile(New System.Text.StringBuilder("один два"), f, Encode.ANSI, CodePage.CYRILLIC_WINDOWS)
        Assert.Equal(cp1251.GetBytes("один два"), System.IO.File.ReadAllBytes(f))
        Assert.Equal("один два", s.FileToStrBuilder(f, Encode.ANSI, CodePage.CYRILLIC_WINDOWS).ToString)
        ' ReplaceInFile reads and rewrites the file in the same encoding, so the result is again
        ' pure 1251 bytes.
        s.ReplaceInFile(f, "два", "три", Encode.ANSI, CodePage.CYRILLIC_WINDOWS)
        Assert.Equal(cp1251.GetBytes("один три"), System.IO.File.ReadAllBytes(f))
        s.StringBuilderToFile(New System.Text.StringBuilder("aб"), f, System.Text.Encoding.UTF8)
        ' Encoding.UTF8 carries a preamble, so the file starts with the three-byte mark, then one
        ' byte for "a" and two for "б".
        Assert.Equal(New Byte() {&HEF, &HBB, &HBF, &H61, &HD0, &HB1}, System.IO.File.ReadAllBytes(f))
        s.ReplaceInFile(f, "a", "b", System.Text.Encoding.UTF8)
        Assert.Equal("bб", s.FileToStrBuilder(f, System.Text.Encoding.UTF8).ToString)
    End Sub

    <Fact>
    Public Sub OnlyTheEncodingOverloadDetectsAByteOrderMark()
        System.IO.File.WriteAllText(f, "aб", New System.Text.UTF8Encoding(True))
        ' The file is UTF-8 with a mark but is read as Unicode. The Encoding overload follows the
        ' mark and still gets the text, while the Encode/CodePage overload does not.
        Assert.Equal("aб", s.FileToStrBuilder(f, System.Text.Encoding.Unicode).ToString)
        Assert.NotEqual("aб", s.FileToStrBuilder(f, Encode.UNICODE, CodePage.CYRILLIC_WINDOWS).ToString)
    End Sub

    <Fact>
    Public Sub MissingInputGivesNothingReturnsQuietlyOrThrows()
        Dim missing As String = System.IO.Path.Combine(dir, "none.txt")
        ' A missing file gives Nothing from both readers. ReplaceInFile returns without creating
        ' the file, and an empty search text leaves the content unchanged.
        Assert.Null(s.FileToStrBuilder(missing, Encode.UTF8, CodePage.CYRILLIC_WINDOWS))
        Assert.Null(s.FileToStrBuilder(missing, System.Text.Encoding.UTF8))
        s.ReplaceInFile(missing, "a", "b", Encode.UTF8, CodePage.CYRILLIC_WINDOWS)
        Assert.False(System.IO.File.Exists(missing))
        System.IO.File.WriteAllText(f, "abc")
        s.ReplaceInFile(f, "", "b", System.Text.Encoding.UTF8)
        Assert.Equal("abc", System.IO.File.ReadAllText(f))
        ' StringBuilderToFile throws on a null builder or an empty path instead of returning
        ' quietly.
        Assert.Throws(Of Exception)(Sub() s.StringBuilderToFile(Nothing, f, Encode.UTF8, CodePage.CYRILLIC_WINDOWS))
        Assert.Throws(Of Exception)(Sub() s.StringBuilderToFile(New System.Text.StringBuilder("x"), "", System.Text.Encoding.UTF8))
    End Sub
End Class
