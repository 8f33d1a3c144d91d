Imports SysaLix.Common

Public Class CommandLineTests
    <Fact>
    Public Sub ParsesEverySwitchForm()
        ' The leading "stray" comes before any switch and is not stored. The six switches give
        ' five keys, with values taken from the next token, after ":" or "=", or from inside
        ' single quotes; "/q" gets "". Keys match without regard to case, as "OUT" shows.
        Dim cl As New CommandLine({"stray", "/file", "a.txt", "--out:b.txt", "-mode=fast", "/name='x y'", "/q"})
        Assert.Equal("", cl.errors)
        Assert.Equal(5, cl.Count)
        Assert.Equal("a.txt", cl("file"))
        Assert.Equal("b.txt", cl("OUT"))
        Assert.Equal("fast", cl("mode"))
        Assert.Equal("x y", cl("name"))
        Assert.Equal("", cl("q"))
        Assert.False(cl.ContainsKey("stray"))
    End Sub

    <Fact>
    Public Sub LaterValueReplacesAndRepeatedSwitchStopsWithError()
        ' "1" and "2" both follow /a, and the later one is kept. /A repeats the same switch, so
        ' parsing stops with an error and /b is never stored.
        Dim cl As New CommandLine({"/a", "1", "2", "/A", "3", "/b"})
        Assert.Equal(1, cl.Count)
        Assert.Equal("2", cl("a"))
        Assert.StartsWith("<0>", cl.errors)
        Assert.Equal(0, New CommandLine(Nothing).Count)
        Assert.Equal("", New CommandLine(New String() {}).errors)
    End Sub
End Class
