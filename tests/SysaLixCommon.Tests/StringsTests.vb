Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports S = SysaLix.Common.Helper.Strings

Public Class StringsTests
    <Fact>
    Public Sub ReplaceUserInputByTableValueFillsPlaceholdersFromThePairList()
        ' The pair list is comma-separated key=value pairs, and spaces around values are trimmed,
        ' so "+10 " becomes "+10". Each key found in the line is replaced by its value.
        Assert.Equal("x=+10, y=-20", S.ReplaceUserInputByTableValue("x=!v1!, y=!v2!", "!v1!=+10 ,!v2!=-20"))
        ' A single pair without the splitter leaves the line as it is.
        Assert.Equal("x=!v1!", S.ReplaceUserInputByTableValue("x=!v1!", "!v1!=5"))
        ' Each pair is split at its first "=" only, so "b=c" stays a whole value. A pair with no
        ' "=" throws.
        Dim pairs As String(,) = S.GetArrayReplacements("a=b=c, d=e")
        Assert.Equal(New String(,) {{"a", "b=c"}, {"d", "e"}}, pairs)
        Assert.ThrowsAny(Of Exception)(Function() S.GetArrayReplacements("a=1,b"))
    End Sub

    <Fact>
    Public Sub SplitTrimAndArrayConversions()
        Dim parts() As String = {""}
        ' parts starts as a one-element array and is replaced by the result. The inner empty piece
        ' is kept and the trailing one is dropped.
        S.Split("a,,b,", ",", parts, -1)
        Assert.Equal(New String() {"a", "", "b"}, parts)
        Assert.Equal("a", S.Trim("  a  ", " "))
        ' Lines split at vbNewLine and spaces are trimmed from each item. Chr(31) turns into vbLf
        ' inside the second item, and empty input gives Nothing.
        Assert.Equal(New String() {"a", "b" & vbLf & "c"}, S.StringToArray(" a " & vbCrLf & "b" & Chr(31) & "c", vbNewLine, " "))
        Assert.Null(S.StringToArray(""))
        ' A separator follows every item, the last one included.
        Assert.Equal("a,b,", S.ArrayToString(New String() {"a", "b"}, ","))
        Assert.Equal(2, S.CountSubstringInString("a;b;c", ";"))
        ' A trailing separator still counts, so "a;b;" gives 2, the same as "a;b;c".
        Assert.Equal(2, S.CountSubstringInString("a;b;", ";"))
        Assert.Equal(1, S.CountSubstringInString("ab", "ab"))
        ' With True, empty and Nothing items are removed and the rest come back sorted.
        Assert.Equal(New String() {"a", "b"}, S.RemoveEmptyLinesFromArray(New String() {"b", "", Nothing, "a"}, True))
        Assert.Equal(New String() {"a", "b", "c"}, S.AddArray(New String() {"a"}, New String() {"b", "c"}))
        ' Non-string items are converted to text.
        Assert.Equal(New String() {"x", "1"}, S.ArrayListToArray(New ArrayList From {"x", 1}))
    End Sub

    <Fact>
    Public Sub HashTableConversionsKeepKeysAndValues()
        Dim table As Hashtable = Nothing
        ' "tolower" lowers keys. The value keeps the "|" and what follows it, and the later
        ' duplicate "open" adds nothing, so four items give three keys. An item without a
        ' separator is stored as its own value.
        S.ArrayToHashTable(New String() {"Open|OpenTable", "open|other", "Plain", """q""|x"}, table, "|", False, "tolower")
        Assert.Equal("|OpenTable", table("open"))
        Assert.Equal("Plain", table("plain"))
        Assert.Equal(3, table.Count)
        ' True as the fourth argument leaves the separator out of the stored value.
        Assert.Equal("OpenTable", S.ArrayToHashTable(New String() {"K|OpenTable"}, Nothing, "|", True)("K"))
        ' The ArrayList form stores an item without a separator as its own value too.
        Dim fromList As Hashtable = S.ArrayToHashTable(New ArrayList From {"a|1", "b"}, Nothing)
        Assert.Equal("|1", fromList("a"))
        Assert.Equal("b", fromList("b"))
        ' With "?" as the second argument, only keys come back. Without it, each entry is its key
        ' joined to its stored value, so "a" with "|1" gives "a|1".
        Dim keys() As String = S.HashTableToArray(fromList, "?")
        Array.Sort(keys)
        Assert.Equal(New String() {"a", "b"}, keys)
        Assert.Contains("a|1", S.HashTableToArray(fromList))
        ' True skips the entry whose key is empty, leaving one pair.
        Dim pairs As ArrayList = S.HashTableToArrayList(New Hashtable From {{"", "skip"}, {"k", "v"}}, True)
        Dim pair As S.arrayListPair = pairs(0)
        Assert.Equal(1, pairs.Count)
        Assert.Equal("k", pair.key)
        Assert.Equal("v", pair.value)
    End Sub

    <Fact>
    Public Sub SortByListMovesListedItemsToTheFront()
        Dim items() As String = {"store|x", "other|z", "sales|y"}
        Assert.True(S.SortByList(items, New String() {"sales", "store"}))
        Assert.Equal(New String() {"sales|y", "store|x", "other|z"}, items)
    End Sub

    <Fact>
    Public Sub NumbersDatesAndPadVersions()
        Dim value As String = "10"
        ' 10 minus -15 gives 25, and the ByRef value is updated too. An unknown operator gives
        ' text starting with "False".
        Assert.Equal("25", S.AddNumber(value, "-", "-15"))
        Assert.Equal("25", value)
        Assert.StartsWith("False", S.AddNumber("1", "*", "2"))
        ' Hex output is padded to an even number of digits. For example, 2^32 has nine digits and
        ' gains a leading zero.
        Assert.Equal("00", S.DecToHex(0))
        Assert.Equal("0A", S.DecToHex(10))
        Assert.Equal("0100000000", S.DecToHex(2 ^ 32))
        ' The date comes with the given separator, followed by an underscore and more text.
        Assert.StartsWith(DateTime.Now.ToString("yyyy-MM-dd") & "_", S.DateYYYYMMDD("-"))
        Dim pad As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        File.WriteAllText(pad, "<XML><Program_Version>1.2.3</Program_Version></XML>")
        Try
            ' The version digits are joined without dots, so 1.2.3 becomes 123. Once the file is
            ' deleted, the call throws.
            Assert.Equal(123, S.GetVersionFromPAD(pad))
        Finally
            File.Delete(pad)
        End Try
        Assert.ThrowsAny(Of Exception)(Function() S.GetVersionFromPAD(pad))
    End Sub

    <Fact>
    Public Sub TextToHtmlSafeFileNameAndPathWithoutDrive()
        ' With False, only the body text is returned: double spaces become &nbsp;, and both CRLF
        ' and LF become <br>. The default call wraps the text in a page declaring windows-1251.
        Assert.Equal("a&nbsp;&nbsp;&lt;b&gt;&amp;<br>&quot;<br>", S.TextToHtml("a  <b>&" & vbCrLf & """" & vbLf, False))
        Dim page As String = S.TextToHtml("x")
        Assert.StartsWith("<html><head>", page)
        Assert.Contains("charset=windows-1251", page)
        Assert.EndsWith("<body>" & vbNewLine & "x" & vbNewLine & "</body></html>", page)
        ' "/", ":" and "," are removed from the name.
        Assert.Equal("abcd", S.SafeFileName("a/b:c,d"))
        ' A drive or UNC prefix is stripped, and a relative path gives "".
        Assert.Equal("dir\sub", S.GetPathWithoutDrive("C:\dir\sub"))
        Assert.Equal("server\share", S.GetPathWithoutDrive("\\server\share"))
        Assert.Equal("", S.GetPathWithoutDrive("dir\sub"))
    End Sub

    <Fact>
    Public Sub ValidateTagSplitsOffAnAllowedFirstOrLastTag()
        ' input is ByRef. When the first tag is allowed, the rest of the text is returned and
        ' input keeps the tag. False checks the last tag instead, and with no allowed tag, input
        ' is emptied and the whole text is returned.
        Dim input As String = "<b>text</b>"
        Assert.Equal("text</b>", S.ValidateTag(input, "<b>,</b>"))
        Assert.Equal("<b>", input)
        input = "<b>text</b>"
        Assert.Equal("<b>text", S.ValidateTag(input, "<b>,</b>", False))
        Assert.Equal("</b>", input)
        input = "<i>text</i>"
        Assert.Equal("<i>text</i>", S.ValidateTag(input, "<b>,</b>"))
        Assert.Equal("", input)
    End Sub

    ''' <summary>
    ''' Swaps in the ru-RU culture for the body and restores the saved culture in Finally, so later
    ''' tests are not affected.
    ''' </summary>
    Private Shared Sub InRussianCulture(body As Action)
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("ru-RU")
        Try
            body()
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub CyrillicConversionsUseTheWindows1251CodePage()
        InRussianCulture(
            Sub()
                Assert.Equal(New Byte() {&HC0, &HE1, &H7A}, S.StringToBytes("Абz"))
                ' Empty text gives Nothing rather than an empty array.
                Assert.Null(S.StringToBytes(""))
                Assert.Equal("Абz", S.BytesToString(New Byte() {&HC0, &HE1, &H7A}))
                ' With True, each byte becomes the character with the same code.
                Assert.Equal(ChrW(&HC0) & ChrW(&HE1), S.BytesToString(New Byte() {&HC0, &HE1}, True))
                ' With True, BytesToString1 drops the line-feed byte; by default it keeps it.
                Assert.Equal("Hi", S.BytesToString1(New Byte() {72, 10, 105}, True))
                Assert.Equal("H" & vbLf & "Я", S.BytesToString1(New Byte() {72, 10, &HDF}))
                Assert.Equal(ChrW(&HB0) & "z", S.Convert1251To8859("Аz"))
                ' False runs the conversion the other way.
                Assert.Equal("Аz", S.Convert1251To8859(ChrW(&HB0) & "z", False))
                Assert.Equal("Kolbasa SHuchai Nand", S.RusToLat("Колбаса Щучя\:#&"))
                ' With True, a backslash is kept.
                Assert.Equal("a\b", S.RusToLat("а\б", True))
            End Sub)
    End Sub

    <Fact>
    Public Sub GetRusShiftShiftsEachLetterOnce()
        InRussianCulture(
            Sub()
                ' р (0xF0) moves down 16 to 0xE0, а (0xE0) down 64 to 0xA0.
                Assert.Equal("а" & ChrW(&HA0) & "z", S.GetRusShift("раz"))
            End Sub)
    End Sub

    <Fact>
    Public Sub UTF8CyrToWinCyrRepairsDosTextReadAsWindows1251()
        InRussianCulture(
            Sub()
                ' The alphabet (no Ё) in code page 866 read as 1251; Я at the end is a mapped letter
                ' whose check is followed by more checks of the next byte.
                Dim alphabet As String = "x абвгдежзийклмнопрстуфхцчшщъыьэюя АБВГДЕЖЗИЙКЛМНОПРСТУФХЦЧШЩЪЫЬЭЮЯ"
                ' The misread text comes from encoding the alphabet in 866 and decoding it as
                ' 1251. UTF8CyrToWinCyr must restore it exactly, with no error text, while plain
                ' Latin passes through unchanged.
                Dim misread As String = System.Text.Encoding.GetEncoding(1251).GetString(System.Text.Encoding.GetEncoding(866).GetBytes(alphabet))
                Dim errorText As String = ""
                Assert.Equal(alphabet, S.UTF8CyrToWinCyr(misread, errorText))
                Assert.Equal("", errorText)
                Assert.Equal("abc", S.UTF8CyrToWinCyr("abc"))
            End Sub)
    End Sub
End Class
