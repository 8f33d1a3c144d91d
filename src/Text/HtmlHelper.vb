Imports System.Text.RegularExpressions

Imports SysaLix.Common.Helper
Imports SysaLix.Common.Logger

Namespace Text
Public Class HtmlHelper
    ''' <summary>
    ''' Capture groups by position: 1 is the url inside background-image:url('...'), 2 the word src
    ''' or background, 3 its value, 5 the word href, 6 its value. Groups 4 and 7 are the terminators
    ''' nested in 3 and 6. Values in 3 and 6 include their terminator (a quote and space, "&gt;",
    ''' "#", a newline, or a following height=/width=/style=/border=), which GetRefFromHtml trims off
    ''' afterwards.
    ''' </summary>
    Public Const HtmlReference As String = "background-image:\surl\('(.*?)'\)|\s(src|background)\s*=\s*(.*?(\n|""\s|'\s|>|\sheight=|\swidth=|\sstyle=|\sborder=))|\s(href)\s*=\s*(.*?(\#|"".*?""|""\s|'\s|>|\sh|\sw))"
#Region " Public Methods "
    ''' <summary>
    ''' Writes only an opening tag on a new indented line, so the caller must write the matching
    ''' closing tag later; element is appended as given, without escaping.
    ''' </summary>
    Public Shared Function WriteElement(ByVal element As String, ByVal indent As Integer) As String
        Dim sb As New System.Text.StringBuilder(element.Trim.Length + 20)
        ' vbNewLine is two characters (CR LF), so padding it to indent + 2 adds exactly indent
        ' tabs: indent 3 gives CR LF, three tabs, then the tag. An indent of -1 or -2 adds no
        ' tabs. An indent of -3 or lower makes the width negative, and PadRight then throws
        ' ArgumentOutOfRangeException.
        sb.Append(vbNewLine.PadRight(indent + 2, ControlChars.Tab))
        sb.Append("<").Append(element).Append(">")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Writes a complete one-line element, for example WriteElement("name", "A&amp;B", 1) gives CR
    ''' LF, one tab, then &lt;name&gt;A&amp;amp;B&lt;/name&gt;. The capacity sum is only a starting
    ''' size for the builder; a Nothing element or value throws at Trim before anything is written.
    ''' </summary>
    Public Shared Function WriteElement(ByVal element As String, ByVal elementValue As String, ByVal indent As Integer) As String
        Dim sb As New System.Text.StringBuilder(element.Trim.Length + elementValue.Trim.Length + 20)
        sb.Append(vbNewLine.PadRight(indent + 2, ControlChars.Tab))
        sb.Append("<").Append(element).Append(">")
        ' Only the value is escaped; element goes into both tags untouched, so it must already be
        ' a valid tag name.
        sb.Append(CleanXmlString(elementValue))
        sb.Append("</").Append(element).Append(">")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Not idempotent: escaping "a&lt;b" once gives "a&amp;lt;b", and escaping that result again
    ''' gives "a&amp;amp;lt;b", so a string must pass through here only once. Replace is the VB
    ''' string function, which compares case-sensitively by default.
    ''' </summary>
    Public Shared Function CleanXmlString(ByVal buffer As String) As String
        ' Хорошая идея - исключить из вывода символы, которые могут испортить XML-файл
        Dim newBuffer As String
        ' "&" must be escaped first; done after "<", it would turn "&lt;" into "&amp;lt;". Quotes
        ' are left alone, so the result suits element text but not attribute values; StringToHtml
        ' adds them.
        newBuffer = Replace(buffer, "&", "&amp;")
        newBuffer = Replace(newBuffer, "<", "&lt;")
        newBuffer = Replace(newBuffer, ">", "&gt;")
        Return newBuffer
    End Function
    ''' <summary>
    ''' Escapes text for use inside a quoted HTML attribute, for example He's "x" becomes
    ''' He&amp;apos;s &amp;quot;x&amp;quot;, with &amp;, &lt; and &gt; handled first by
    ''' CleanXmlString.
    ''' </summary>
    Public Shared Function StringToHtml(ByVal buffer As String) As String
        Dim newBuff As String = CleanXmlString(buffer)
        ' The quote entities are added after CleanXmlString on purpose; done before it, their
        ' leading "&" would be escaped again to "&amp;quot;".
        newBuff = newBuff.Replace("""", "&quot;")
        Return newBuff.Replace("'", "&apos;")
    End Function
    ''' <summary>
    ''' Turns each named entity in the table into the Cyrillic letter paired with it on the same
    ''' line, upper-case letters first and then lower-case. Each entity is a fixed token ending in
    ''' ";", and Replace matches case-sensitively. Because of that, "&amp;Agrave;" never consumes
    ''' "&amp;agrave;", and the order of the lines does not change the result. Entities not listed,
    ''' such as &amp;nbsp; or &amp;amp;, pass through unchanged.
    ''' </summary>
    Public Shared Function RestoreRussianAgraveToA(html As String) As String
        Try

            html = Replace(html, "&Agrave;", "А")
            html = Replace(html, "&Aacute;", "Б")
            html = Replace(html, "&Acirc;", "В")
            html = Replace(html, "&Atilde;", "Г")
            html = Replace(html, "&Auml;", "Д")
            html = Replace(html, "&Aring;", "Е")
            html = Replace(html, "&AElig;", "Ж")
            html = Replace(html, "&Ccedil;", "З")
            html = Replace(html, "&Egrave;", "И")
            html = Replace(html, "&Eacute;", "Й")
            html = Replace(html, "&Ecirc;", "К")
            html = Replace(html, "&Euml;", "Л")
            html = Replace(html, "&Igrave;", "М")
            html = Replace(html, "&Iacute;", "Н")
            html = Replace(html, "&Icirc;", "О")
            html = Replace(html, "&Iuml;", "П")
            html = Replace(html, "&ETH;", "Р")
            html = Replace(html, "&Ntilde;", "С")
            html = Replace(html, "&Ograve;", "Т")
            html = Replace(html, "&Oacute;", "У")
            html = Replace(html, "&Ocirc;", "Ф")
            html = Replace(html, "&Otilde;", "Х")
            html = Replace(html, "&Ouml;", "Ц")
            ' The table uses the &times; and &divide; entities for Ч and ч; any genuine
            ' multiplication or division sign written this way in the input also becomes a letter.
            html = Replace(html, "&times;", "Ч")
            html = Replace(html, "&Oslash;", "Ш")
            html = Replace(html, "&Ugrave;", "Щ")
            html = Replace(html, "&Uacute;", "Ъ")
            html = Replace(html, "&Ucirc;", "Ы")
            html = Replace(html, "&Uuml;", "Ь")
            html = Replace(html, "&Yacute;", "Э")
            html = Replace(html, "&THORN;", "Ю")
            html = Replace(html, "&szlig;", "Я")
            ' The lower-case run needs its own lines because the case-sensitive Replace above left
            ' every lower-case entity untouched.
            html = Replace(html, "&agrave;", "а")
            html = Replace(html, "&aacute;", "б")
            html = Replace(html, "&acirc;", "в")
            html = Replace(html, "&atilde;", "г")
            html = Replace(html, "&auml;", "д")
            html = Replace(html, "&aring;", "е")
            html = Replace(html, "&aelig;", "ж")
            html = Replace(html, "&ccedil;", "з")
            html = Replace(html, "&egrave;", "и")
            html = Replace(html, "&eacute;", "й")
            html = Replace(html, "&ecirc;", "к")
            html = Replace(html, "&euml;", "л")
            html = Replace(html, "&igrave;", "м")
            html = Replace(html, "&iacute;", "н")
            html = Replace(html, "&icirc;", "о")
            html = Replace(html, "&iuml;", "п")
            html = Replace(html, "&eth;", "р")
            html = Replace(html, "&ntilde;", "с")
            html = Replace(html, "&ograve;", "т")
            html = Replace(html, "&oacute;", "у")
            html = Replace(html, "&ocirc;", "ф")
            html = Replace(html, "&otilde;", "х")
            html = Replace(html, "&ouml;", "ц")
            html = Replace(html, "&divide;", "ч")
            html = Replace(html, "&oslash;", "ш")
            html = Replace(html, "&ugrave;", "щ")
            html = Replace(html, "&uacute;", "ъ")
            html = Replace(html, "&ucirc;", "ы")
            html = Replace(html, "&uuml;", "ь")
            html = Replace(html, "&yacute;", "э")
            html = Replace(html, "&thorn;", "ю")
            html = Replace(html, "&yuml;", "я")
            Return html
        Catch ex As Exception
            ' The rethrown exception carries the html value and the ErrorDetails text in its
            ' message. ex is not attached as an inner exception, so handlers can only read that
            ' message.
            Throw New Exception("Ошибка в RestoreRussianAgraveToA (Заменяем символы типа &Agrave; на А)" & vbNewLine & "данные в момент ошибки" & vbNewLine & "html(строка с символами типа &Agrave;) = " & html.ToString & vbNewLine & vbNewLine & vbNewLine & ErrorDetails(ex))
        End Try
    End Function

    ''' <summary>
    ''' Removes every run from "&lt;" to the next "&gt;", so "&lt;b&gt;Hi&lt;/b&gt;" becomes "Hi".
    ''' Text between tags, including script or style bodies, is kept, and entities are not decoded.
    ''' A "&lt;" with no later "&gt;" stays in the output, while "a &lt; b &gt; c" loses " b "
    ''' because the pattern takes it for a tag.
    ''' </summary>
    Public Shared Function StripTags(ByVal HTML As String) As String

        ' Удаляет HTML теги
        Return Regex.Replace(HTML, "<[^>]*>", "")

    End Function
    ''' <summary>
    ''' Filter applied by GetRefFromHtml after cleaning each reference; blanked entries stay in the
    ''' returned array as "".
    ''' </summary>
    Public Enum HrefType
        ''' <summary>
        ''' All has no case in the filter, so every cleaned reference is returned.
        ''' </summary>
        All
        External
        Internal
        InternalBookMark
    End Enum
    ''' <summary>
    ''' The group numbers 1, 3 and 6 read below are tied to HtmlReference. A custom regex must
    ''' put the same data in the same group numbers, and adding a group early in HtmlReference
    ''' shifts them all. Entries that are filtered out are set to "" rather than removed, so callers
    ''' must skip empty strings.
    ''' </summary>
    Public Shared Function GetRefFromHtml(html As String, typeRef As HrefType, Optional ByVal regex As String = HtmlReference) As String()
        Dim findReplace As SysaLix.Common.RegexExp.FindReplace
        Dim objMatch As System.Text.RegularExpressions.Match
        ' The loop index is a Short, so more than 32767 collected references overflow it; the
        ' exception is wrapped by the catch block below.
        Dim s As Short
        Try
            findReplace = New SysaLix.Common.RegexExp.FindReplace(html)
            Dim aResult() As String

            ' погружаем тень с фоном из css стиля
            objMatch = findReplace.GetMatchObject(regex, True, SysaLix.Common.RegexExp.FindReplace.regexExpOptions.CMSWC)
            ' src and background values (group 3) come first in the result, then href values
            ' (group 6) are appended after them.
            aResult = findReplace.GetGroupsByNumber(objMatch, 3)
            Dim myArray() As String = findReplace.GetGroupsByNumber(objMatch, 6)
            ' Results are ordered by group (3, 6, 1, then the span pass), not by position in
            ' the document.
            aResult = Helper.Strings.AddArray(aResult, myArray)

            ' Group 1 holds the url from a CSS background-image:url('...'), without its quotes.
            myArray = findReplace.GetGroupsByNumber(objMatch, 1)
            aResult = Helper.Strings.AddArray(aResult, myArray)

            ' Доделываем для картинок с вставкой затеей <span style="..."></span>
            'ищем все ссылки и выделяем их
            objMatch = findReplace.GetMatchObject("<span>(.*?files/image\w{1,5}\.\w{3,4}).*</span>", False, SysaLix.Common.RegexExp.FindReplace.regexExpOptions.WC)
            ' The second pattern finds image names inside <span> elements; group 1 runs from just
            ' after "<span>" to a name such as files/image12.png. Its text may therefore still
            ' hold markup before the file name, which the loop below partly strips.
            myArray = findReplace.GetGroupsByNumber(objMatch, 1)
            aResult = Helper.Strings.AddArray(aResult, myArray)
            ' Each value still carries the terminator that HtmlReference matched, so these steps
            ' peel it away. The order matters because each Trim only removes characters at the
            ' current ends.
            For s = 0 To aResult.Length - 1
                aResult(s) = aResult(s).Replace("<span>", "").Replace("</span>", "")
                ' These words come from terminators like " width=". Replace removes them anywhere
                ' in the value, not only at its end.
                aResult(s) = aResult(s).Replace("style=", "").Replace("width=", "").Replace("height=", "").Replace("border=", "")
                aResult(s) = aResult(s).Trim("'"c)
                aResult(s) = aResult(s).Trim("'"c)
                aResult(s) = aResult(s).Trim(ControlChars.Lf).Trim(ControlChars.NullChar)
                ' Worked trace: src='pic.gif' width=10 captures "'pic.gif' width=". The line above
                ' turns it into "'pic.gif' ", the apostrophe trims remove only the leading quote
                ' because a space ends the string, and this line removes the space and then the
                ' trailing quote, leaving pic.gif.
                aResult(s) = aResult(s).Trim(" "c).Trim(">"c).Trim(""""c).Trim("'"c)
                ' For the bookmark filter a leading "#" must survive, because the test below keeps
                ' only values starting with "#". Every other type trims "#" from both ends, so
                ' "page.htm#" becomes page.htm.
                If typeRef <> HrefType.InternalBookMark Then
                    aResult(s) = aResult(s).Trim("#"c).Trim("'"c).Trim(""""c)
                Else
                    aResult(s) = aResult(s).Trim("'"c).Trim(""""c)
                End If
                ' The earlier Lf trim leaves a CR in place when the value ended in CR LF, for
                ' example "pic.gif" CR LF becomes "pic.gif" CR there; this line removes that CR.
                aResult(s) = aResult(s).Trim(ControlChars.Lf).Trim(ControlChars.Cr)
                Select Case typeRef
                    Case HrefType.External
                        If aResult(s).IndexOf("http://") <> -1 OrElse aResult(s).IndexOf("ftp://") <> -1 Then
                        Else
                            aResult(s) = ""
                        End If

                    Case HrefType.Internal
                        If aResult(s).IndexOf("http://") >= 0 OrElse aResult(s).IndexOf("ftp://") >= 0 Then
                            aResult(s) = ""
                        Else
                        End If

                    Case HrefType.InternalBookMark
                        ' Only values whose first character is "#" are kept; "page.htm#top" is
                        ' blanked because its "#" is at index 5, not 0.
                        If aResult(s).IndexOf("#") <> 0 Then
                            aResult(s) = ""
                        Else
                        End If

                End Select
            Next

            ' The array length equals the total number of matches gathered from both patterns,
            ' including blanked entries; duplicates are kept.
            Return aResult

        Catch ex As Exception
            ' The new message includes the whole html, the regex and the filter; ex reaches the
            ' message only through ErrorDetails.
            Throw New Exception("Error in HtmlHelper.GetRefFromHtml" & vbNewLine & _
                                "details : " & vbNewLine & _
                                "html = " & html.ToString & vbNewLine & "regex = " & regex.ToString & vbNewLine & "typeRef = " & typeRef.ToString & vbNewLine & _
                                ErrorDetails(ex))
        Finally
            findReplace = Nothing
            objMatch = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Decodes only the 64 UTF-8 percent escapes for А–Я and а–я listed below, plus %20; for
    ''' example "%D0%9C%D0%B8%D1%80" becomes "Мир". Matching is case-sensitive, so lower-case hex
    ''' such as "%d0%9c" is left as is, and so is any other escape such as %2F. Nothing or ""
    ''' returns "".
    ''' </summary>
    Public Shared Function RusUriToRus(rusString As String) As String
        If String.IsNullOrEmpty(rusString) Then Return ""

        Try
            ' Every escape pair is six characters and none is a prefix of another, so the order of
            ' these lines does not change the result.
            rusString = Replace(rusString, "%D0%90", "А")
            rusString = Replace(rusString, "%D0%91", "Б")
            rusString = Replace(rusString, "%D0%92", "В")
            rusString = Replace(rusString, "%D0%93", "Г")
            rusString = Replace(rusString, "%D0%94", "Д")
            rusString = Replace(rusString, "%D0%95", "Е")
            rusString = Replace(rusString, "%D0%96", "Ж")
            rusString = Replace(rusString, "%D0%97", "З")
            rusString = Replace(rusString, "%D0%98", "И")
            rusString = Replace(rusString, "%D0%99", "Й")
            rusString = Replace(rusString, "%D0%9A", "К")
            rusString = Replace(rusString, "%D0%9B", "Л")
            rusString = Replace(rusString, "%D0%9C", "М")
            rusString = Replace(rusString, "%D0%9D", "Н")
            rusString = Replace(rusString, "%D0%9E", "О")
            rusString = Replace(rusString, "%D0%9F", "П")
            rusString = Replace(rusString, "%D0%A0", "Р")
            rusString = Replace(rusString, "%D0%A1", "С")
            rusString = Replace(rusString, "%D0%A2", "Т")
            rusString = Replace(rusString, "%D0%A3", "У")
            rusString = Replace(rusString, "%D0%A4", "Ф")
            rusString = Replace(rusString, "%D0%A5", "Х")
            rusString = Replace(rusString, "%D0%A6", "Ц")
            rusString = Replace(rusString, "%D0%A7", "Ч")
            rusString = Replace(rusString, "%D0%A8", "Ш")
            rusString = Replace(rusString, "%D0%A9", "Щ")
            rusString = Replace(rusString, "%D0%AA", "Ъ")
            rusString = Replace(rusString, "%D0%AB", "Ы")
            rusString = Replace(rusString, "%D0%AC", "Ь")
            rusString = Replace(rusString, "%D0%AD", "Э")
            rusString = Replace(rusString, "%D0%AE", "Ю")
            rusString = Replace(rusString, "%D0%AF", "Я")
            rusString = Replace(rusString, "%D0%B0", "а")
            rusString = Replace(rusString, "%D0%B1", "б")
            rusString = Replace(rusString, "%D0%B2", "в")
            rusString = Replace(rusString, "%D0%B3", "г")
            rusString = Replace(rusString, "%D0%B4", "д")
            rusString = Replace(rusString, "%D0%B5", "е")
            rusString = Replace(rusString, "%D0%B6", "ж")
            rusString = Replace(rusString, "%D0%B7", "з")
            rusString = Replace(rusString, "%D0%B8", "и")
            rusString = Replace(rusString, "%D0%B9", "й")
            rusString = Replace(rusString, "%D0%BA", "к")
            rusString = Replace(rusString, "%D0%BB", "л")
            rusString = Replace(rusString, "%D0%BC", "м")
            rusString = Replace(rusString, "%D0%BD", "н")
            rusString = Replace(rusString, "%D0%BE", "о")
            rusString = Replace(rusString, "%D0%BF", "п")
            rusString = Replace(rusString, "%D1%80", "р")
            rusString = Replace(rusString, "%D1%81", "с")
            rusString = Replace(rusString, "%D1%82", "т")
            rusString = Replace(rusString, "%D1%83", "у")
            rusString = Replace(rusString, "%D1%84", "ф")
            rusString = Replace(rusString, "%D1%85", "х")
            rusString = Replace(rusString, "%D1%86", "ц")
            rusString = Replace(rusString, "%D1%87", "ч")
            rusString = Replace(rusString, "%D1%88", "ш")
            rusString = Replace(rusString, "%D1%89", "щ")
            rusString = Replace(rusString, "%D1%8A", "ъ")
            rusString = Replace(rusString, "%D1%8B", "ы")
            rusString = Replace(rusString, "%D1%8C", "ь")
            rusString = Replace(rusString, "%D1%8D", "э")
            rusString = Replace(rusString, "%D1%8E", "ю")
            rusString = Replace(rusString, "%D1%8F", "я")
            ' %20 is handled last with String.Replace; it cannot appear inside a letter escape, so
            ' running it earlier would give the same result.
            Return rusString.Replace("%20", " ")
        Catch ex As Exception
            Dim procName As String = Reflection.MethodBase.GetCurrentMethod().Name
            ' GetCurrentMethod().Name puts "RusUriToRus" into the message, followed by the full
            ' text of ex.
            Throw New Exception("ErrorIn " & procName & " " & vbNewLine & ex.ToString)
        End Try
    End Function
    Public Shared Function RusRtfToRus(rusString As String) As String
        If String.IsNullOrEmpty(rusString) Then Return ""

        Try
            rusString = Replace(rusString, "\u1040?", "А")
            rusString = Replace(rusString, "\u1041?", "Б")
            rusString = Replace(rusString, "\u1042?", "В")
            rusString = Replace(rusString, "\u1043?", "Г")
            rusString = Replace(rusString, "\u1044?", "Д")
            rusString = Replace(rusString, "\u1045?", "Е")
            rusString = Replace(rusString, "\u1046?", "Ж")
            rusString = Replace(rusString, "\u1047?", "З")
            rusString = Replace(rusString, "\u1048?", "И")
            rusString = Replace(rusString, "\u1049?", "Й")
            rusString = Replace(rusString, "\u1050?", "К")
            rusString = Replace(rusString, "\u1051?", "Л")
            rusString = Replace(rusString, "\u1052?", "М")
            rusString = Replace(rusString, "\u1053?", "Н")
            rusString = Replace(rusString, "\u1054?", "О")
            rusString = Replace(rusString, "\u1055?", "П")
            rusString = Replace(rusString, "\u1056?", "Р")
            rusString = Replace(rusString, "\u1057?", "С")
            rusString = Replace(rusString, "\u1058?", "Т")
            rusString = Replace(rusString, "\u1059?", "У")
            rusString = Replace(rusString, "\u1060?", "Ф")
            rusString = Replace(rusString, "\u1061?", "Х")
            rusString = Replace(rusString, "\u1062?", "Ц")
            rusString = Replace(rusString, "\u1063?", "Ч")
            rusString = Replace(rusString, "\u1064?", "Ш")
            rusString = Replace(rusString, "\u1065?", "Щ")
            ' Ь, Ы and Ъ are listed out of numeric order; each token is distinct, so the result is
            ' the same.
            rusString = Replace(rusString, "\u1068?", "Ь")
            rusString = Replace(rusString, "\u1067?", "Ы")
            rusString = Replace(rusString, "\u1066?", "Ъ")
            rusString = Replace(rusString, "\u1069?", "Э")
            rusString = Replace(rusString, "\u1070?", "Ю")
            rusString = Replace(rusString, "\u1071?", "Я")
            rusString = Replace(rusString, "\u1072?", "а")
            rusString = Replace(rusString, "\u1073?", "б")
            rusString = Replace(rusString, "\u1074?", "в")
            rusString = Replace(rusString, "\u1075?", "г")
            rusString = Replace(rusString, "\u1076?", "д")
            rusString = Replace(rusString, "\u1077?", "е")
            rusString = Replace(rusString, "\u1078?", "ж")
            rusString = Replace(rusString, "\u1079?", "з")
            rusString = Replace(rusString, "\u1080?", "и")
            rusString = Replace(rusString, "\u1081?", "й")
            rusString = Replace(rusString, "\u1082?", "к")
            rusString = Replace(rusString, "\u1083?", "л")
            rusString = Replace(rusString, "\u1084?", "м")
            rusString = Replace(rusString, "\u1085?", "н")
            rusString = Replace(rusString, "\u1086?", "о")
            rusString = Replace(rusString, "\u1087?", "п")
            rusString = Replace(rusString, "\u1088?", "р")
            rusString = Replace(rusString, "\u1089?", "с")
            rusString = Replace(rusString, "\u1090?", "т")
            rusString = Replace(rusString, "\u1091?", "у")
            rusString = Replace(rusString, "\u1092?", "ф")
            rusString = Replace(rusString, "\u1093?", "х")
            rusString = Replace(rusString, "\u1094?", "ц")
            rusString = Replace(rusString, "\u1095?", "ч")
            rusString = Replace(rusString, "\u1096?", "ш")
            rusString = Replace(rusString, "\u1097?", "щ")
            rusString = Replace(rusString, "\u1100?", "ь")
            rusString = Replace(rusString, "\u1099?", "ы")
            rusString = Replace(rusString, "\u1098?", "ъ")
            rusString = Replace(rusString, "\u1101?", "э")
            rusString = Replace(rusString, "\u1102?", "ю")
            rusString = Replace(rusString, "\u1103?", "я")
            rusString = Replace(rusString, "u1040?", "А")
            rusString = Replace(rusString, "u1041?", "Б")
            rusString = Replace(rusString, "u1042?", "В")
            rusString = Replace(rusString, "u1043?", "Г")
            rusString = Replace(rusString, "u1044?", "Д")
            rusString = Replace(rusString, "u1045?", "Е")
            rusString = Replace(rusString, "u1046?", "Ж")
            rusString = Replace(rusString, "u1047?", "З")
            rusString = Replace(rusString, "u1048?", "И")
            rusString = Replace(rusString, "u1049?", "Й")
            rusString = Replace(rusString, "u1050?", "К")
            rusString = Replace(rusString, "u1051?", "Л")
            rusString = Replace(rusString, "u1052?", "М")
            rusString = Replace(rusString, "u1053?", "Н")
            rusString = Replace(rusString, "u1054?", "О")
            rusString = Replace(rusString, "u1055?", "П")
            rusString = Replace(rusString, "u1056?", "Р")
            rusString = Replace(rusString, "u1057?", "С")
            rusString = Replace(rusString, "u1058?", "Т")
            rusString = Replace(rusString, "u1059?", "У")
            rusString = Replace(rusString, "u1060?", "Ф")
            rusString = Replace(rusString, "u1061?", "Х")
            rusString = Replace(rusString, "u1062?", "Ц")
            rusString = Replace(rusString, "u1063?", "Ч")
            rusString = Replace(rusString, "u1064?", "Ш")
            rusString = Replace(rusString, "u1065?", "Щ")
            rusString = Replace(rusString, "u1068?", "Ь")
            rusString = Replace(rusString, "u1067?", "Ы")
            rusString = Replace(rusString, "u1066?", "Ъ")
            rusString = Replace(rusString, "u1069?", "Э")
            rusString = Replace(rusString, "u1070?", "Ю")
            rusString = Replace(rusString, "u1071?", "Я")
            rusString = Replace(rusString, "u1072?", "а")
            rusString = Replace(rusString, "u1073?", "б")
            rusString = Replace(rusString, "u1074?", "в")
            rusString = Replace(rusString, "u1075?", "г")
            rusString = Replace(rusString, "u1076?", "д")
            rusString = Replace(rusString, "u1077?", "е")
            rusString = Replace(rusString, "u1078?", "ж")
            rusString = Replace(rusString, "u1079?", "з")
            rusString = Replace(rusString, "u1080?", "и")
            rusString = Replace(rusString, "u1081?", "й")
            rusString = Replace(rusString, "u1082?", "к")
            rusString = Replace(rusString, "u1083?", "л")
            rusString = Replace(rusString, "u1084?", "м")
            rusString = Replace(rusString, "u1085?", "н")
            rusString = Replace(rusString, "u1086?", "о")
            rusString = Replace(rusString, "u1087?", "п")
            rusString = Replace(rusString, "u1088?", "р")
            rusString = Replace(rusString, "u1089?", "с")
            rusString = Replace(rusString, "u1090?", "т")
            rusString = Replace(rusString, "u1091?", "у")
            rusString = Replace(rusString, "u1092?", "ф")
            rusString = Replace(rusString, "u1093?", "х")
            rusString = Replace(rusString, "u1094?", "ц")
            rusString = Replace(rusString, "u1095?", "ч")
            rusString = Replace(rusString, "u1096?", "ш")
            rusString = Replace(rusString, "u1097?", "щ")
            rusString = Replace(rusString, "u1100?", "ь")
            rusString = Replace(rusString, "u1099?", "ы")
            rusString = Replace(rusString, "u1098?", "ъ")
            rusString = Replace(rusString, "u1101?", "э")
            rusString = Replace(rusString, "u1102?", "ю")
            rusString = Replace(rusString, "u1103?", "я")
            ' The result keeps all other RTF control words and braces; only the listed escapes are
            ' replaced.
            Return rusString
        Catch ex As Exception
            Dim procName As String = Reflection.MethodBase.GetCurrentMethod().Name
            Throw New Exception("ErrorIn " & procName & " " & vbNewLine & ex.ToString)
        End Try
    End Function
#End Region
End Class
End Namespace
