Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports SysaLix.Common.RegexExp

''' <summary>
''' Exercises FindReplace, which holds a text in TextToParse and answers regex queries and
''' replacements against it. When the constructor is given the path of an existing file, the file's
''' contents become that text. The parse methods raise ParseStarted, MatchFound and ParseFinished on
''' a thread named by ThreadName. RunParse subscribes to all three events, waits for the finish and
''' then unsubscribes, so one instance can be parsed several times in a row. File tests work in a
''' GUID-named temp folder that Finally deletes, even when an assertion fails.
''' </summary>
Public Class FindReplaceTests
    Private Shared Function NewTempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' L13: a file named in the constructor is searched.
    <Fact>
    Public Sub SearchesTheTextOfAFileNamedInTheConstructor()
        Dim dir As String = NewTempDir()
        Try
            Dim name As String = Path.Combine(dir, "orders.txt")
            File.WriteAllText(name, "Order 12, order 345, ORDER 6")
            ' The path names an existing file, so TextToParse holds the file's contents rather
            ' than the path itself.
            Dim fr As New FindReplace(name)
            Assert.Equal("Order 12, order 345, ORDER 6", fr.TextToParse)
            Assert.Equal("12", fr.GetOneMatch("\d+"))
            ' numberMatch.Last picks the final match "6" from "12", "345" and "6".
            Assert.Equal("6", fr.GetOneMatchByNumber("\d+", FindReplace.numberMatch.Last))
            Assert.Equal(New Object() {"12", "345", "6"}, fr.GetMatchArrayList("\d+").ToArray())
            ' The default options ignore case, so "Order 12", "order 345" and "ORDER 6" all match;
            ' with WC only the lowercase "order 345" does.
            Assert.Equal(3, fr.GetMatchCollection("order\ \d+").Count)
            Assert.Equal(1, fr.GetMatchCollection("order\ \d+", FindReplace.regexExpOptions.WC).Count)
            ' Text over 256 characters is taken as text even when it names a file.
            Dim longName As String = Path.Combine(dir, New String("f"c, 250))
            File.WriteAllText(longName, "x")
            ' dir already holds the temp path plus a 36-character GUID, so adding 250 characters
            ' takes the name past 256.
            Assert.Equal(longName, New FindReplace(longName).TextToParse)
            File.Delete(name)
            ' Once the file is deleted, the same path no longer names a file and is kept as text.
            Assert.Equal(name, New FindReplace(name).TextToParse)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub EmptyTextPatternOrNoMatchGiveTheirOwnResults()
        Dim fr As New FindReplace("b a c a")
        ' A pattern that finds nothing gives "" here, while an empty pattern gives Nothing and
        ' GetOneMatchByNumber returns the whole text.
        Assert.Equal("", fr.GetOneMatch("z"))
        Assert.Null(fr.GetOneMatch(""))
        Assert.Null(fr.GetMatchArrayList(""))
        Assert.Equal("b a c a", fr.GetOneMatchByNumber("", FindReplace.numberMatch.First))
        Assert.Equal("", New FindReplace("").GetOneMatchByNumber("a", FindReplace.numberMatch.Last))
        ' Zero-length matches are dropped; sort orders the rest.
        Assert.Equal(New Object() {"a", "a", "b", "c"}, fr.GetMatchArrayList("\w*", False, FindReplace.regexExpOptions.CMSWC, True).ToArray())
        Dim failed As Boolean
        ' With an invalid pattern the list is not Nothing: it holds one item, and the ByRef flag
        ' reports the failure.
        Assert.Equal(1, fr.GetMatchArrayList("(", failed).Count)
        Assert.True(failed)
        ' A bad pattern is a failure, not a match.
        Assert.Null(fr.GetOneMatch("("))
        ' Unlike GetOneMatch, this method lets the pattern error escape to the caller.
        Assert.ThrowsAny(Of Exception)(Function() fr.GetOneMatchByNumber("(", FindReplace.numberMatch.First))
    End Sub

    <Fact>
    Public Sub MatchGroupsAreReadByMatchNumberOrByGroupNumber()
        Dim fr As New FindReplace("a=1; b=; c=3")
        ' The pattern matches "a=1", "b=" and "c=3", which are matches 0, 1 and 2.
        Dim m As Match = fr.GetMatchObject("(\w)=(\d?)")
        ' Match 1 is "b=", whose second group is empty and is left out of the array.
        Assert.Equal(New String() {"b"}, fr.GetMatchGroups(m, 1))
        Assert.Equal(New String() {"c", "3"}, fr.GetMatchGroups(m, 2))
        ' Asking past the last match gives a one-element array holding Nothing.
        Assert.Equal(New String() {Nothing}, fr.GetMatchGroups(m, 5))
        ' Group 2 is collected across all matches, and the empty group of "b=" is skipped.
        Assert.Equal(New String() {"1", "3"}, fr.GetGroupsByNumber(m, 2))
        Assert.Empty(fr.GetGroupsByNumber(fr.GetMatchObject("z(\d)"), 1))
        ' The parameterless constructor sets no text, so the match call throws.
        Assert.ThrowsAny(Of Exception)(Function() New FindReplace().GetMatchObject("a"))
    End Sub

    <Fact>
    Public Sub GetMatchFromArrayLineGivesTheFirstMatchingLineInEitherDirection()
        Dim fr As New FindReplace()
        Dim lines() As String = {"T_PIC 1", "", "b2", "c3", "d"}
        ' Searching forward from index 0, "T_PIC 1" is the first line with a digit.
        Assert.Equal(0S, fr.GetMatchFromArrayLine(lines, "\d", 0, 4, True))
        Assert.Equal(2S, fr.GetMatchFromArrayLine(lines, "\d", 0, 4, True, "T_PIC"))
        ' Searching backward from 4, "d" has no digit and "c3" at 3 does.
        Assert.Equal(3S, fr.GetMatchFromArrayLine(lines, "\d", 0, 4, False))
        Assert.Equal(-1S, fr.GetMatchFromArrayLine(lines, "\d", 4, 4, True))
        ' An invalid pattern returns -1 instead of throwing.
        Assert.Equal(-1S, fr.GetMatchFromArrayLine(lines, "(", 0, 4, True))
        ' The end index 9 lies past the five-element array, and the search throws.
        Assert.ThrowsAny(Of Exception)(Function() fr.GetMatchFromArrayLine(lines, "z", 0, 9, True))
    End Sub

    ' Runs one parse, stopping it by Abort after stopAfter matches, and waits for ParseFinished.
    Private Shared Function RunParse(fr As FindReplace, start As Action, Optional stopAfter As Integer = 0) As List(Of String())
        Dim found As New List(Of String())
        ' This records the name of the thread that raised ParseStarted, which is checked once the
        ' parse has finished.
        Dim startedOn As String = Nothing
        Dim finished As New ManualResetEventSlim()
        Dim onStart As FindReplace.ParseStartedEventHandler = Sub() startedOn = Thread.CurrentThread.Name
        Dim onMatch As FindReplace.MatchFoundEventHandler =
            Sub(items)
                ' A clone stores a copy of each reported array, separate from the array the event
                ' passes in.
                found.Add(CType(items.Clone(), String()))
                ' stopAfter defaults to 0, and the count is at least 1 after an Add, so a default
                ' run never aborts.
                If found.Count = stopAfter Then fr.Abort = True
            End Sub
        Dim onFinish As FindReplace.ParseFinishedEventHandler = Sub() finished.Set()
        AddHandler fr.ParseStarted, onStart
        AddHandler fr.MatchFound, onMatch
        AddHandler fr.ParseFinished, onFinish
        start()
        ' The 10-second limit fails the test instead of hanging when ParseFinished never comes.
        Assert.True(finished.Wait(10000), "ParseFinished was not raised")
        ' Removing the handlers stops this run's lambdas from adding to an old list or setting
        ' Abort during a later parse on the same instance.
        RemoveHandler fr.ParseStarted, onStart
        RemoveHandler fr.MatchFound, onMatch
        RemoveHandler fr.ParseFinished, onFinish
        Assert.Equal("ParseThread", startedOn)
        Return found
    End Function

    ' L14: ParseLinks reports each link through MatchFound on the parse thread.
    <Fact>
    Public Sub ParseLinksRaisesMatchFoundForEachLink()
        Dim fr As New FindReplace("<a href=""a.htm"">A</a> <A HREF='b.htm'>B</a> <a href=""mailto:m@x.org"">M</a>")
        ' This is the thread name that RunParse expects ParseStarted to come from.
        fr.ThreadName = "ParseThread"
        Dim links As List(Of String()) = RunParse(fr, AddressOf fr.ParseLinks)
        Assert.Equal(3, fr.NumberFound)
        ' Each report is the whole anchor, its href value and its link text.
        Assert.Equal(New String() {"<a href=""a.htm"">A</a>", "a.htm", "A"}, links(0))
        Assert.Equal(New String() {"b.htm", "mailto:m@x.org"}, {links(1)(1), links(2)(1)})
    End Sub

    <Fact>
    Public Sub EachParseKindPicksItsOwnMatches()
        Dim fr As New FindReplace("<a href=""a.htm"">A</a> <a href=""mailto:m@x.org"">M</a> <img src=""p.png""><b>x</b>")
        fr.ThreadName = "ParseThread"
        Dim found As List(Of String()) = RunParse(fr, AddressOf fr.ParseHTML)
        ' The seven reports are the two opening anchors, their two closing tags, the img, "<b>"
        ' and "</b>", so index 5 is "<b>".
        Assert.Equal(7, found.Count)
        Assert.Equal(New String() {"<b>", ""}, found(5))
        found = RunParse(fr, AddressOf fr.ParseEmails)
        Assert.Equal(New String() {"<a href=""mailto:m@x.org"">M</a>", "mailto:m@x.org", "M"}, found.Single())
        found = RunParse(fr, AddressOf fr.ParseImages)
        Assert.Equal(New String() {"<img src=""p.png"">", "p.png"}, found.Single())
        found = RunParse(fr, Sub() fr.ParseCustom("(\w+)@(\w+)", 3))
        ' The report holds the whole match and its two groups, three items, matching the 3 passed
        ' in.
        Assert.Equal(New String() {"m@x", "m", "x"}, found.Single())
    End Sub

    <Fact>
    Public Sub AbortStopsTheParseAndTheNextParseRunsOnTheSameText()
        Dim fr As New FindReplace("1 2 3 4")
        fr.ThreadName = "ParseThread"
        Assert.Equal(2, RunParse(fr, Sub() fr.ParseCustom("\d", 1), 2).Count)
        ' Aborting after the second report leaves NumberFound at 2.
        Assert.Equal(2, fr.NumberFound)
        ' A fresh run finds all four digits, so the earlier Abort does not carry over and the text
        ' is unchanged.
        Assert.Equal(4, RunParse(fr, Sub() fr.ParseCustom("\d", 1)).Count)
        Assert.Equal(4, fr.NumberFound)
        Assert.Equal("1 2 3 4", fr.TextToParse)
    End Sub

    ' L15: RegexFolderReplacement rewrites the files its rules change.
    <Fact>
    Public Sub RegexFolderReplacementRewritesOnlyTheFilesThatMatch()
        Dim dir As String = NewTempDir()
        Try
            Dim a As String = Path.Combine(dir, "a.txt"), b As String = Path.Combine(dir, "b.txt")
            File.WriteAllText(a, "Colour and color")
            File.WriteAllText(b, "nothing here")
            Dim fr As New FindReplace()
            ' pattern#options#replacement; an empty pattern skips the entry; \n in the replacement is a line feed.
            Dim rules() As String = {"colou?r#61#hue", "#note#61#x", "hue\ and#60#A\nB"}
            ' The options value 61 includes IgnoreCase, so "Colour and color" becomes "hue and
            ' hue". Value 60 leaves IgnoreCase out, and "hue\ and" then gives "A", a line feed, "B
            ' hue". The call returns True because a file changed.
            Assert.True(fr.RegexFolderReplacement(New String() {a, b}, rules))
            Assert.Equal("A" & vbLf & "B hue", File.ReadAllText(a).TrimEnd())
            Assert.Equal("nothing here", File.ReadAllText(b))
            ' No rule changes b.txt, so the call reports False.
            Assert.False(fr.RegexFolderReplacement(New String() {b}, rules))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ReplaceAndReplace2DifferOnlyWhenNothingMatches()
        ' The default options ignore case, so "Cat" is replaced as well.
        Dim fr As New FindReplace("Cat cat")
        Assert.Equal("dog dog", fr.Replace("cat", "dog"))
        Assert.Equal("dog dog", fr.Replace2("cat", "dog"))
        ' When nothing matches, Replace returns "" while Replace2 returns the text unchanged.
        Assert.Equal("", fr.Replace("z", "y"))
        Assert.Equal("Cat cat", fr.Replace2("z", "y"))
        Assert.Equal("Cat cat", fr.Replace("", "y"))
        Assert.Equal("", New FindReplace("").Replace2("a", "b"))
        ' An invalid pattern makes Replace throw.
        Assert.ThrowsAny(Of Exception)(Function() fr.Replace("(", "x"))
    End Sub

    <Fact>
    Public Sub EachRegexExpOptionsValueSetsItsOptions()
        Dim text As String = "a" & vbLf & "b"
        Dim fr As New FindReplace(text)
        ' The default options ignore case and let "." cross the line feed.
        Assert.Equal("X", fr.Replace2("A.B", "X"))
        Assert.Equal("X", fr.Replace2("a.b", "X", FindReplace.regexExpOptions.CSWC))
        ' With CMWC, "." no longer matches the line feed, so the text is unchanged.
        Assert.Equal(text, fr.Replace2("a.b", "X", FindReplace.regexExpOptions.CMWC))
        ' With CMWC, "^" also matches after the line feed, and case is still ignored.
        Assert.Equal("a" & vbLf & "X", fr.Replace2("^B", "X", FindReplace.regexExpOptions.CMWC))
        ' With CWC, "^" matches only at the start of the text.
        Assert.Equal(text, fr.Replace2("^b", "X", FindReplace.regexExpOptions.CWC))
        Assert.Equal("X" & vbLf & "b", fr.Replace2("A", "X", FindReplace.regexExpOptions.CWC))
        ' WC matches case-sensitively, so "A" finds nothing.
        Assert.Equal(text, fr.Replace2("A", "X", FindReplace.regexExpOptions.WC))
    End Sub

    <Fact>
    Public Sub ReplaceMatchItSelfWrapsEachFoundTextAndKeepsTheResult()
        Dim fr As New FindReplace("a1 b22 c1")
        ' The marker template takes each found text in turn, so "22" becomes "[22]".
        Assert.Equal("a[1] b[22] c[1]", fr.ReplaceMatchItSelf("\d+", "[></\str/\regex/\><]"))
        ' The replaced text is kept as the new TextToParse.
        Assert.Equal("a[1] b[22] c[1]", fr.TextToParse)
        Dim failed As Boolean
        ' An invalid pattern returns an error message and sets the ByRef flag instead of throwing.
        Assert.StartsWith("Ошибка в Function ReplaceMatchItSelf", fr.ReplaceMatchItSelf("(", "x", failed))
        Assert.True(failed)
    End Sub

    <Fact>
    Public Sub RuleListsApplyInOrderAndSkipEntriesTheyCannotUse()
        Dim fr As New FindReplace()
        ' "n#60#z" leaves out IgnoreCase, so the uppercase N from the first rule is left alone.
        ' "#skip#61#x" has an empty pattern and is skipped.
        Assert.Equal("aNbN", fr.RegexsStringReplacement("a1b2", New String() {"\d+#61#N", "#skip#61#x", "n#60#z"}))
        ' Entries take the form pattern#replacement#option names. "skipped#entry" has only two
        ' parts and is passed over, and "5 eur" becomes "5 Euro" and then "5_Euro".
        Assert.Equal("5_Euro", FindReplace.RegexReplacement("5 eur", New String() {"EUR#Euro#IgnoreCase", "skipped#entry", "(\d)\s#$1_#None"}))
        Assert.Equal("5 eur", FindReplace.RegexReplacement("5 eur", Nothing))
        ' Multiline (2) plus Singleline (16) gives 18. The "RegexOptions." prefix is accepted and
        ' the unknown name is ignored.
        Assert.Equal(18, FindReplace.GetRegexOptionsNumber("Multiline, RegexOptions.Singleline, Bogus"))
        Assert.Equal(0, FindReplace.GetRegexOptionsNumber(""))
    End Sub
End Class
