Imports SysaLix.Common.Text

''' <summary>
''' Checks HtmlHelper's static text routines: writing XML elements on tab-indented new lines,
''' escaping and tag stripping, and pulling reference values of a chosen kind out of HTML. It also
''' covers turning HTML entities, percent escapes and RTF character codes into Cyrillic text.
''' </summary>
Public Class HtmlHelperTests
    <Fact>
    Public Sub WritesAndEscapesXmlAndHtmlText()
        ' Each indent level adds one tab after a leading CRLF, and the element text is escaped.
        Assert.Equal(vbCrLf & vbTab & "<item>a&lt;b&amp;c&gt;</item>", HtmlHelper.WriteElement("item", "a<b&c>", 1))
        Assert.Equal(vbCrLf & vbTab & vbTab & "<list>", HtmlHelper.WriteElement("list", 2))
        Assert.Equal(vbCrLf & "<x>", HtmlHelper.WriteElement("x", 0))
        ' Only the ampersand is escaped here; quotes are left as they are.
        Assert.Equal("&amp;lt;""'", HtmlHelper.CleanXmlString("&lt;""'"))
        Assert.Equal("a&apos;&quot;&lt;", HtmlHelper.StringToHtml("a'""<"))
        ' A bare "<" that starts no tag is kept.
        Assert.Equal("Hi there 1 < 2", HtmlHelper.StripTags("<p>Hi <b>there</b></p> 1 < 2"))
    End Sub

    <Fact>
    Public Sub GetRefFromHtmlReturnsOnlyReferenceValuesOfTheAskedKind()
        Dim html As String = "<p style=""background-image: url('bg.png')""><img src=a.png border=0>" &
            "<a href=""http://x.org/p"">x</a> <a href=""page.htm"">y</a> <a href=""#top"">z</a></p>" &
            "<span>files/image1.gif</span>"
        Assert.Equal(New String() {"a.png", "http://x.org/p", "page.htm", "top", "bg.png", "files/image1.gif"},
                     HtmlHelper.GetRefFromHtml(html, HtmlHelper.HrefType.All))
        ' Every kind returns one slot per reference found, and references of other kinds leave an
        ' empty string instead of being removed.
        Assert.Equal(New String() {"", "http://x.org/p", "", "", "", ""},
                     HtmlHelper.GetRefFromHtml(html, HtmlHelper.HrefType.External))
        Assert.Equal(New String() {"a.png", "", "page.htm", "top", "bg.png", "files/image1.gif"},
                     HtmlHelper.GetRefFromHtml(html, HtmlHelper.HrefType.Internal))
        ' The bookmark kind keeps the "#", while Internal gives "top" without it.
        Assert.Equal(New String() {"", "", "", "#top", "", ""},
                     HtmlHelper.GetRefFromHtml(html, HtmlHelper.HrefType.InternalBookMark))
    End Sub

    <Fact>
    Public Sub RussianEntitiesEscapesAndRtfCodesBecomeCyrillic()
        Assert.Equal("АЧачя", HtmlHelper.RestoreRussianAgraveToA("&Agrave;&times;&agrave;&divide;&yuml;"))
        ' The expected output leaves "%41" in place.
        Assert.Equal("При x%41", HtmlHelper.RusUriToRus("%D0%9F%D1%80%D0%B8%20x%41"))
        Assert.Equal("При x", HtmlHelper.RusRtfToRus("\u1055?\u1088?u1080? x"))
        Assert.Equal("", HtmlHelper.RusUriToRus(Nothing))
        Assert.Equal("", HtmlHelper.RusRtfToRus(""))
    End Sub
End Class
