#Region " Imports "

Option Explicit On


Imports System
Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports System.ComponentModel
Imports System.Text.RegularExpressions

#End Region




Namespace RegexExp

    ''' <summary>
    ''' Holds one text in TextToParse and runs regex searches and replacements on it. The Parse*
    ''' methods run on a background thread and report through events; the other methods run on the
    ''' caller's thread. ReplaceMatchItSelf, RegexFolderReplacement and RegexsStringReplacement
    ''' overwrite TextToParse.
    ''' </summary>
    Public Class FindReplace


#Region " Regular Expressions "

        ''' <summary>
        ''' regexEnums tells these apart only by member: CMWC, CSWC, CWC and WC pick their option
        ''' sets, and CMSWC or any other value gets all five options.
        ''' </summary>
        Public Enum regexExpOptions
            CMSWC = 67
            CMWC = 63
            CSWC = 65
            CWC = 61
            WC = 60
        End Enum

#End Region


        'Instance fields
        Private m_NumberFound As Integer            'backing field for NumberFound prop
        Private m_TextToParse As String             'backing field for TextToParse prop
        Private m_CurrentExpression As String       'holds current expression
        Private m_NumberOfGroups As Integer         'holds # of groups in current expression
        Private m_Abort As Boolean                  'abort
        Private ClientThread As Thread              'to start the parse in a separate thread
        Private m_ThreadName As String              'name of client thread


        'Events
        Event ParseStarted() 'can be handled to take actions when the parse process starts
        Event MatchFound(ByVal items() As String) 'is raised as each match is found
        Event ParseFinished() 'can be handled to take actions when the parse process completes

        'Properties
        '---name of thread
        <DefaultValue(GetType(System.String), "ParseThread")> _
                            Property ThreadName() As String
            Get
                ' DefaultValue only informs the designer. The field starts as Nothing, so the
                ' thread is unnamed until this is set.
                Return m_ThreadName
            End Get
            Set(ByVal Value As String)
                m_ThreadName = Value
            End Set
        End Property

        '---text to parse
        <DefaultValue(GetType(System.String), "")> _
            Property TextToParse() As String
            Get
                Return m_TextToParse
            End Get
            Set(ByVal Value As String)
                m_TextToParse = Value
            End Set
        End Property

        '---number of matches found
        <DefaultValue(GetType(System.Int32), "0")> _
            ReadOnly Property NumberFound() As Integer
            Get
                ' Updated by the parse thread, so reading it during a parse gives the count so
                ' far.
                Return m_NumberFound
            End Get
        End Property

        '---установка Abort = True прерывает разбор текста
        <DefaultValue(GetType(System.Boolean), "False")> _
        Property Abort() As Boolean
            Get
                Return m_Abort
            End Get
            Set(ByVal Value As Boolean)
                ' Read by the parse thread once per match.
                m_Abort = Value
            End Set
        End Property

        ''' <summary>
        ''' GetOneMatchByNumber handles only these two values.
        ''' </summary>
        Public Enum numberMatch
            First = 0
            Last = -1
        End Enum

        ''' <summary>
        ''' TextToParse starts as Nothing; set it before calling the search or replace methods.
        ''' </summary>
        Sub New()

        End Sub

        Sub New(ByVal input As String)
            ' Empty text and text over 256 characters are taken as text to parse without a file
            ' check. Shorter text naming an existing file is replaced by that file's contents.
            If input Is Nothing OrElse input = "" OrElse input.Length > 256 Then
                Me.m_TextToParse = input
                Exit Sub
            End If

            If Not System.IO.File.Exists(input) Then 'Если это не имя существующего файла
                Me.m_TextToParse = input
                Exit Sub
            End If

            Me.m_TextToParse = Common.IO.FilesAndDir.FileToString(input, "", "")
            Exit Sub
        End Sub

#Region " Constants "

        Private Const HTMLEXP As String = "<[^>]*>"
        ''' <summary>
        ''' Group 1 is the href value and group 2 the link text. Link text containing a tag is not
        ''' matched because of [^&gt;]*, and a quoted href followed by more attributes does not
        ''' match either.
        ''' </summary>
        Private Const LinksEXP As String = "<a[^>]*?href\s*=\s*[""' ]?([^'"">]+?)[ '""]?>([^>]*)</A>"
        ''' <summary>
        ''' Same shape as LinksEXP, with the href required to start with mailto:.
        ''' </summary>
        Private Const MailsEXP As String = "<a[^>]*?href\s*=\s*[""' ]?(mailto:[^'"">]+?)[ '""]?>([^>]*)</A>"
        ''' <summary>
        ''' Group 1 is the src value. As with links, a quoted src followed by more attributes does
        ''' not match.
        ''' </summary>
        Private Const ImageEXP As String = "<img[^>]*?src\s*=\s*[""' ]?([^'"">]+?)[ '""]?>"

        ''' <summary>
        ''' These strings are Case labels in GetRegexOptionsNumber, so options can be written as
        ''' RegexOptions.Name or just Name.
        ''' </summary>
        Public Const IgnoreCase As String = "RegexOptions.IgnoreCase"
        Public Const Multiline As String = "RegexOptions.Multiline"
        Public Const Singleline As String = "RegexOptions.Singleline"
        Public Const ExplicitCapture As String = "RegexOptions.ExplicitCapture"
        Public Const RightToLeft As String = "RegexOptions.RightToLeft"
        Public Const IgnorePatternWhitespace As String = "RegexOptions.IgnorePatternWhitespace"
        Public Const Compiled As String = "RegexOptions.Compiled"

#End Region

#Region " TaskList Specific Methods "

        '---these methods set up various expressions and start the parse
        Public Sub ParseHTML()
            ' The counter and abort flag are reset before the thread starts because the thread
            ' reads them as it runs.
            m_NumberFound = 0
            m_Abort = False
            m_CurrentExpression = HTMLEXP
            ' HTMLEXP has no groups. GroupCollection returns an empty group for a missing number,
            ' so slot 1 is always an empty string.
            m_NumberOfGroups = 1
            StartThread()
        End Sub

        Public Sub ParseLinks()
            m_NumberFound = 0
            m_Abort = False
            m_CurrentExpression = LinksEXP
            ' Two groups: slot 1 gets the href value and slot 2 the link text.
            m_NumberOfGroups = 2
            StartThread()
        End Sub

        Public Sub ParseEmails()
            m_NumberFound = 0
            m_Abort = False
            m_CurrentExpression = MailsEXP
            m_NumberOfGroups = 2
            StartThread()
        End Sub

        Public Sub ParseImages()
            m_NumberFound = 0
            m_Abort = False
            m_CurrentExpression = ImageEXP
            m_NumberOfGroups = 1
            StartThread()
        End Sub

        '---used to start the parse process with a user specified expression
        Public Sub ParseCustom(ByVal regEXP As String, ByVal numOfGroups As Integer)
            m_NumberFound = 0
            m_Abort = False
            m_CurrentExpression = regEXP
            ' numOfGroups counts slots including the whole match. Passing 3 gives indexes 0..2:
            ' the whole match plus groups 1 and 2.
            m_NumberOfGroups = numOfGroups - 1
            StartThread()
        End Sub

        '---starts the parse thread
        Private Sub StartThread()
            ' Each parse gets a new thread, and ClientThread keeps only the latest. An earlier
            ' parse still running is not stopped and shares the same fields.
            ClientThread = New Thread(New ThreadStart(AddressOf DoParse))
            ClientThread.Name = m_ThreadName
            ClientThread.Start()
        End Sub

        '---does the actual parse, this is running on it's own thread
        Private Sub DoParse()
            Dim i As Integer
            ' All three events are raised on the parse thread, not on the thread that called
            ' Parse*. Windows Forms handlers must marshal to the UI thread before touching
            ' controls.
            RaiseEvent ParseStarted()
            ' Only IgnoreCase is applied here, which is what lets the "</A>" in the link patterns
            ' match lowercase closing tags.
            Dim expReg As New Regex(m_CurrentExpression, RegexOptions.IgnoreCase)
            Dim expMatch As Match = expReg.Match(m_TextToParse)
            ' One array is reused for every MatchFound event, so a handler that keeps the
            ' reference sees it overwritten by the next match; copy it to keep it. Slot 0 holds
            ' the whole match and slots 1..m_NumberOfGroups hold the groups.
            Dim values() As String = New String(m_NumberOfGroups) {}
            While expMatch.Success
                ' Abort is checked once per match, before the match is counted. Setting it stops
                ' further MatchFound events, but ParseFinished is still raised.
                If m_Abort Then Exit While
                m_NumberFound = m_NumberFound + 1
                For i = 0 To m_NumberOfGroups
                    values(i) = expMatch.Groups(i).ToString()
                Next
                RaiseEvent MatchFound(values)
                expMatch = expMatch.NextMatch()
            End While
            RaiseEvent ParseFinished()
        End Sub
#End Region

#Region " replace methods replace old string with the new one. "

        ''' <summary>Method replaces regexExp expression with replacement.
        ''' !!! need file contains data.
        ''' </summary>
        ''' <param name="regexExp">Expression for set of characters.</param>
        ''' <param name="replacement">The string to replace all matches with the regular expression.</param>
        ''' <param name="bError">If method fails<br>ErrorCode : String.Empty</br></param>
        ''' <param name="regexOption">
        '''     CMSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline + RegexOptions.Singleline
        '''     CMWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline
        '''     CSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Singleline
        '''     CWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace
        '''     WC = RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace
        ''' </param>
        ''' <returns>If no character match regexExp, return value is String.Empty<br>ErrorCode : String.Empty</br></returns>
        ''' <remarks>
        ''' </remarks>
        Public Function Replace(ByVal regexExp As String, ByVal replacement As String, Optional ByRef bError As Boolean = False, Optional ByVal regexOption As regexExpOptions = regexExpOptions.CMSWC) As String
            ' Empty text and no match both give an empty string. An empty or missing pattern, or a
            ' missing replacement, gives the text back unchanged.
            If (TextToParse Is Nothing Or TextToParse = "") Then Return ""
            If (regexExp Is Nothing) OrElse (regexExp = "") OrElse (replacement Is Nothing) Then
                Return TextToParse
            End If

            Try
                Dim regEx As Regex = regexEnums(regexExp, regexOption)
                Dim mt As Match = regEx.Match(Me.m_TextToParse)
                ' The Match check lets an unmatched pattern return an empty string, which
                ' RegexFolderReplacement and RegexsStringReplacement read as "nothing changed".
                ' Replace2 returns the text unchanged instead.
                If mt.Success Then Return regEx.Replace(Me.m_TextToParse, replacement) Else Return ""
            Catch exp As Exception
                Throw New Exception("Ошибка в FindReplace.Replace (Замена по образцу)" & vbNewLine & _
                "данные в момент ошибки" & vbNewLine & _
                "regexExp(Образец, который ищем - регулярное выражение) = " & regexExp.ToString & vbNewLine & _
                "replacement(На что меняем) = " & replacement.ToString & vbNewLine & _
                "regexOption(Опции Regex выражения) = " & regexOption.ToString & vbNewLine & _
                vbNewLine & _
                Logger.FixIt.ErrorDetails(exp))
            End Try
        End Function

        ''' <summary>Method replaces regexExp expression with replacement, in the file.
        ''' If expression don't match file, return input file.
        ''' !!! need file contains data.
        ''' </summary>
        ''' <param name="regexExp">Expression for set of characters.</param>
        ''' <param name="replacement">The string to replace all matches with the regular expression.</param>
        ''' <param name="regexOption">
        '''     CMSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline + RegexOptions.Singleline
        '''     CMWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline
        '''     CSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Singleline
        '''     CWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace
        '''     WC = RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace
        ''' </param>
        ''' <returns>If no character match regexExp, return value is input file.</returns>
        ''' <remarks>
        ''' </remarks>
        Public Function Replace2(ByVal regexExp As String, ByVal replacement As String, Optional ByVal regexOption As regexExpOptions = regexExpOptions.CMSWC) As String
            If (TextToParse Is Nothing Or TextToParse = "") Then Return ""
            If (regexExp Is Nothing) OrElse (regexExp = "") OrElse (replacement Is Nothing) Then
                Return TextToParse
            End If

            Try
                Dim regEx As Regex = regexEnums(regexExp, regexOption)
                Dim mt As Match = regEx.Match(Me.m_TextToParse)
                If mt.Success Then Return regEx.Replace(Me.m_TextToParse, replacement) Else Return TextToParse
            Catch exp As Exception
                Throw New Exception("Error in FindReplace.Replace2 " & vbNewLine & _
                "error detail: " & vbNewLine & _
                "regexExp = " & regexExp.ToString & vbNewLine & _
                "replacement = " & replacement.ToString & vbNewLine & _
                "regexOption = " & regexOption.ToString & vbNewLine & _
                vbNewLine & _
                Logger.FixIt.ErrorDetails(exp))
            End Try
        End Function

        ''' <summary>
        ''' Function replace regexEXP to findString in the file, consider findString is regular expression.
        '''
        ''' </summary>
        ''' <param name="regexExp">Образец - регулярное выражение, что меняем</param>
        ''' <param name="replacement"></param>
        ''' <param name="bError"></param>
        ''' <param name="regexOption"></param>
        ''' <returns>regexEXP to findString or input file if regexEXP missing</returns>
        ''' <remarks></remarks>
        Public Function ReplaceMatchItSelf(ByVal regexExp As String, ByVal replacement As String, Optional ByRef bError As Boolean = False, Optional ByVal regexOption As regexExpOptions = regexExpOptions.CMSWC) As String
            Try
                Dim fndArr() As String
                Dim uniqueMatches As Collections.Hashtable
                Dim i As Int16
                Try
                    Dim regEx As Regex = regexEnums(regexExp, regexOption)
                    Dim mt As Match = regEx.Match(Me.m_TextToParse)
                    fndArr = New String() {""}
                    i = -1
                    While mt.Success
                        ' Zero-length matches are skipped. Each kept value carries the "></\><"
                        ' marker that the hash table helper is given as its separator.
                        If mt.Value.Length > 0 Then
                            ' i is Int16, so more than 32767 non-empty matches overflow. That
                            ' exception lands in the Catch below and its message is returned.
                            i += 1
                            ReDim Preserve fndArr(i)
                            fndArr(i) = mt.Value & "></\><"
                        End If
                        mt = mt.NextMatch()
                    End While

                    If fndArr Is Nothing Then
                        Return m_TextToParse
                    End If

                    'создаем хэший для того чтобы искали один раз каждое совпадение
                    'совпадения могут быть различной длинны, и при использовании одного совпадения
                    'как поиск для другого мы каждый раз заменяем все совпадения одной строкой
                    'при использовании совпадения как REPLACER'а мы сравниваем строку на совпадение
                    'с ХЭШем по всее его длине (включая то что входило в grouping, если таковой имелся)
                    'и ответная строка не содержит выражений совпадающих с используемыми в ХЭШ
                    'получаем ХЭШ в котором будут только те совпадения, которые по образцу не содержатся
                    'в других совпадениях по образцу
                    uniqueMatches = Common.Helper.Strings.ArrayToHashTable(fndArr, Nothing, "></\><", False, "")
                    'заполняем массив данными ХЭШки
                    fndArr = Common.Helper.Strings.HashTableToArray(uniqueMatches, "?")

                    Dim sReplacement As String

                    For i = 0 To fndArr.GetUpperBound(0)
                        If fndArr(i) IsNot Nothing Then
                            ' Each occurrence of the token "></\str/\regex/\><" in replacement is
                            ' swapped for the found text, so the replacement can wrap or repeat
                            ' what was found.
                            sReplacement = replacement.Replace("></\str/\regex/\><", fndArr(i))
                            ' String.Replace is literal and covers the whole text, so every
                            ' occurrence of the found text is replaced, including ones the pattern
                            ' did not match. m_TextToParse is rewritten in place, so TextToParse
                            ' holds the result afterwards and each item is replaced in the output
                            ' of the previous one.
                            m_TextToParse = m_TextToParse.Replace(fndArr(i), sReplacement)
                        End If
                    Next
                    bError = False
                    Return m_TextToParse
                Catch exp As Exception
                    ' Failures are not thrown here. bError is set and the error text is returned
                    ' in place of the result.
                    bError = True
                    Return "Ошибка в Function ReplaceMatchItSelf" & vbNewLine & _
                        "Данные в момент возникновения ошибки" & vbNewLine & _
                        "regexExp(Образец - регулярное выражение) = " & regexExp.ToString & vbNewLine & _
                        "replacement(На что меняем) = " & replacement.ToString & vbNewLine & _
                        Logger.FixIt.ErrorDetails(exp)
                End Try
            Finally
            End Try
        End Function

#End Region

#Region " Match "

        'GetMatchObject ()
        '       Method returns a match object containing values of all character strings
        '       that occurs. If nothing in Input string match value of regEXP expression that
        '       method also returns an empty object.

        'GetMatchCollection()
        '       Method returns a match object containing population of all occurrences
        '       of a target pattern that one can iterate over and print.

        ''' <summary>Method GetMatch return first match of expression for line in array which do not begin with filter.</summary>
        ''' <param name="stringArray">Array of strings in which we search, tabulations at begin and at the end should be deleted.</param>
        ''' <param name="search">Expression for set of characters. It may contains </param>
        ''' <param name="first">Начальный номер в массиве, задаем первые символы для начальной строки</param>
        ''' <param name="last">Последний номер в массиве</param>
        ''' <param name="direction">order: True - From first to last; False - from last to first.</param>
        ''' <param name="filter">
        ''' если начальная строка начинается с filter<br>не возвращаем значение, так как совпадение по filter has higher priority</br>
        ''' </param>
        ''' <param name="regexOption">
        '''     CMSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline + RegexOptions.Singleline
        '''     CMWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline
        '''     CSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Singleline
        '''     CWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace
        '''     WC = RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace
        ''' </param>
        ''' <returns>Row index.<br>If search is fault return value is -1.</br></returns>
        ''' <remarks></remarks>
        Public Function GetMatchFromArrayLine(ByVal stringArray As String(), ByVal search As String, ByVal first As Int16, ByVal last As Int16, ByVal direction As Boolean, Optional ByVal filter As String = "", Optional ByVal regexOption As regexExpOptions = regexExpOptions.CMSWC) As Int16
            'первые символы в линии те что мы ищем, если линия не начинается эти символы выходим
            'передаем строку с символами разделенными ',', например T_PICTURE,T_DESCRIPTION
            Dim tmpFilter() As String = New String() {""}
            ' Empty entries from the split, such as one left by a trailing comma, act as no filter
            ' for their iteration.
            If filter.Length > 0 Then
                tmpFilter = filter.Split(","c)
            End If

            Dim i As Int16, k As Int16
            Dim retNumber As Int16 = -1
            Dim findParam As Int16 = 1
            Dim tmp As String
            ' A separate instance is used so this object's TextToParse is left untouched by the
            ' search.
            Dim FND As New FindReplace

            '   если задано true выставляем направление поиска сверху вниз
            If direction = True Then
            Else
                ' With direction False the bounds are swapped and the step is -1, so callers
                ' always pass first <= last: first = 2, last = 5 scans 5, 4, 3, 2. With direction
                ' True and first > last nothing is scanned and -1 is returned.
                findParam = -1
                'в этом случае меняем местами first и last
                'так как first и last используются для задания пределов поиска
                Dim tmpFL As Int16
                tmpFL = first
                first = last
                last = tmpFL
            End If

            Try
                For i = first To last Step findParam
                    ' first and last are not checked against the array. An index outside it raises
                    ' an exception that is rethrown with the arguments listed below.
                    tmp = stringArray(i)
                    If stringArray(i) IsNot Nothing Then
                        'проверяем на filter в начальной строки
                        For k = 0 To tmpFilter.GetUpperBound(0)
                            ' A line is tested against search only in iterations for filter
                            ' entries it does not start with; with an empty filter every line is
                            ' tested. IndexOf(String) compares using the current culture.
                            If tmpFilter(k).Length > 0 AndAlso tmp.IndexOf(tmpFilter(k)) = (0) Then
                            Else
                                'начальная строка должна соответствовать образцу, search
                                FND.TextToParse = tmp
                                ' GetOneMatch returns Nothing for an empty line, and Nothing <> ""
                                ' is False in VB, so empty lines never match. Exit Try leaves both
                                ' loops at the first hit.
                                If FND.GetOneMatch(search, False, regexOption) <> "" Then
                                    retNumber = i
                                    Exit Try
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                Throw New Exception("Ошибка в GetMatchFromArrayLine (Возвращает номер строки в которой содержится данный образец)" & vbNewLine & _
                "данные в момент ошибки" & vbNewLine & _
                "stringArray(Матрица строк в которой происходит поиск, пробелы вначале и в конце должны быть удалены) = " & stringArray.ToString & vbNewLine & _
                "search(Что ищем (regex выражение)) = " & search.ToString & vbNewLine & _
                "first(Начальный номер строки в матрице) = " & first.ToString & vbNewLine & _
                "last(Последний номер строки) = " & last.ToString & vbNewLine & _
                "direction(Направление поиска сверху=TRUE или снизу=False) = " & direction.ToString & vbNewLine & _
                "filter(Фильтр пропускаемых строк) = " & filter.ToString & vbNewLine & vbNewLine & vbNewLine & _
                Logger.FixIt.ErrorDetails(ex))
            Finally
            End Try
            Return retNumber
        End Function

        ''' <summary>Method GetMatch return all sequence occur for which a pattern of characters matching the expression occurs.</summary>
        ''' <param name="regexString">Expression for set of characters.</param>
        ''' <param name="isError">CompileError</param>
        ''' <param name="regexOption">
        '''     CMSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline + RegexOptions.Singleline
        '''     CMWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline
        '''     CSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Singleline
        '''     CWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace
        '''     WC = RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace
        ''' </param>
        ''' <returns>
        ''' <list type="bullet">
        ''' <item>if one of incoming parameters equal null, return null</item>
        ''' <item>if no character match regEXP, return empty arraylist</item>
        ''' <item>in the other case return arraylist filled by math</item>
        ''' </list>
        ''' </returns>
        ''' <remarks></remarks>
        Public Function GetMatchArrayList(ByVal regexString As String, Optional ByRef bError As Boolean = False, Optional ByVal regexOption As regexExpOptions = regexExpOptions.CMSWC, Optional ByVal sort As Boolean = False) As ArrayList
            ' Returns Nothing, not an empty list, when the text or pattern is empty.
            If TextToParse Is Nothing OrElse TextToParse = "" OrElse regexString Is Nothing OrElse regexString = "" Then Return Nothing

            Dim ArList As New ArrayList
            Try
                Dim myReg As Regex = regexEnums(regexString, regexOption)
                Dim matchText As Match = myReg.Match(m_TextToParse)
                While matchText.Success
                    ' Zero-length matches are dropped: a* over "bab" keeps only "a".
                    If matchText.Value.Length > 0 Then
                        ArList.Add(matchText.Value)
                    End If

                    matchText = matchText.NextMatch
                End While
                bError = False
                ' ArrayList.Sort uses the default comparer, so strings are ordered by the current
                ' culture.
                If sort Then ArList.Sort()
                Return ArList

            Catch ex As Exception
                ' On failure the list holds one error message instead of matches, so its items are
                ' only matches when bError comes back False.
                bError = True
                ArList.Add("В процедуре GetMatch - ошибка, sRegex=" & regexString)
                Return ArList
            Finally
            End Try
        End Function

        ''' <summary>
        ''' If expression in input stream character sequence or text string in string text 
        ''' match patterns described by expression, the call returns a Matches object, as did matches().
        ''' </summary>
        ''' <param name="RegexExp">Expression for set of characters.</param>
        ''' <param name="bError">
        ''' <list type="bullet">
        ''' <item>Match success: bError = False.</item>
        ''' <item>Catch exception if method fails: an exception with details is thrown.</item>
        ''' </list></param>
        ''' <returns>Match object of the first match</returns>
        ''' <param name="regexOption">Default value is FindReplace.regexExpOptions.CMSWC</param>
        ''' <remarks>
        '''
        ''' </remarks>
        Public Function GetMatchObject(ByVal RegexExp As String, Optional ByRef bError As Boolean = False, Optional ByVal regexOption As regexExpOptions = regexExpOptions.CMSWC) As Match
            Try
                Dim regEx As Regex = regexEnums(RegexExp, regexOption)
                ' A Match is returned even when nothing matches, so test Success and use NextMatch
                ' for later matches. Nothing text makes Regex.Match throw, which is rethrown with
                ' the pattern.
                Dim mt As Match = regEx.Match(m_TextToParse)
                bError = False
                Return mt
            Catch ex As Exception
                Throw New Exception("Ошибка в процедуре GetMatchGroups  - " & vbNewLine & _
                "Данные в момент аварийного завершения sRegex= " & RegexExp & " " & vbNewLine & _
                "Точные данные об ошибке находятся ниже" & vbNewLine & _
                Logger.FixIt.ErrorDetails(ex))
            Finally
            End Try
        End Function


        ''' <summary>If expression in input stream character sequence or text string in string text 
        ''' match patterns described by expression, the call returns a Matches object, as did matches().
        ''' This method allows getMatchCollection in file
        ''' </summary>
        ''' <param name="regexOption">
        '''     CMSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline + RegexOptions.Singleline
        '''     CMWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline
        '''     CSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Singleline
        '''     CWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace
        '''     WC = RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace
        ''' </param>
        ''' <returns> Provides searching within a text some text.</returns>
        ''' <remarks>
        ''' </remarks>
        Public Function GetMatchCollection(ByVal RegexExp As String, Optional ByVal regexOption As regexExpOptions = regexExpOptions.CMSWC) As MatchCollection
            Try
                Dim regEx As Regex = regexEnums(RegexExp, regexOption)
                ' A MatchCollection is filled as it is read, so exceptions raised while matching
                ' surface when the caller enumerates it, outside this Try.
                Return regEx.Matches(Me.m_TextToParse)

            Catch exp As Exception
                Throw New Exception("Ошибка в FindReplace.GetMatchCollection (Получить MatchCollection совпадших с образцом)" & vbNewLine & _
                "данные в момент ошибки" & vbNewLine & _
                "RegexExp(Образец - регулярное выражение) = " & RegexExp.ToString & vbNewLine & _
                "regexOption(Опции regex выражения) = " & regexOption.ToString & vbNewLine & vbNewLine & vbNewLine & _
                Logger.FixIt.ErrorDetails(exp))
            End Try
        End Function

        ''' <summary>Returns the groups matched by the Match object</summary>
        ''' <param name="myMatch">A match object, to return</param>
        ''' <param name="myMatchNumber">0-based index into the match object</param>
        ''' <returns>list of groups matched in the single match object
        ''' array of strings of the groups matched</returns>
        ''' <remarks>
        ''' First match number = 0
        '''</remarks>
        Public Function GetMatchGroups(ByVal myMatch As Match, ByVal myMatchNumber As Int16) As String()
            ' myMatchNumber counts from the Match passed in, not from the start of the text. If it
            ' runs past the last match, the one-element array comes back holding Nothing.
            Dim result(0) As String
            Dim i As Integer
            i = 0
            Dim j As Integer
            Try
                While myMatch.Success
                    i = i + 1
                    If i > (myMatchNumber + 1) Then
                        'current match number is greater then the requested match number
                        Return result
                    ElseIf i = (myMatchNumber + 1) Then
                        'matched the requested match number!!!
                        For j = 1 To myMatch.Groups.Count
                            Dim myGroup As System.Text.RegularExpressions.Group
                            myGroup = myMatch.Groups(j)
                            ' Group 0, the whole match, is skipped, so result(j - 1) holds group
                            ' j. An empty group leaves its slot as Nothing when a later group
                            ' grows the array: groups "a", "", "c" give {"a", Nothing, "c"}.
                            If myGroup.Value <> "" Then
                                ReDim Preserve result(j - 1)
                                result(j - 1) = myGroup.Value
                            End If
                        Next
                    End If
                    myMatch = myMatch.NextMatch
                End While
                Return result
            Catch ex As Exception
                Throw New Exception(Logger.FixIt.ErrorDetails(ex))
            End Try
        End Function


        ''' <summary>
        ''' Returns the non-empty values of the group with the given number from every match.
        ''' </summary>
        ''' <param name="myMatch"></param>
        ''' <param name="grouphNumber"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetGroupsByNumber(ByVal myMatch As Match, ByVal grouphNumber As Int16) As String()
            Dim result(0) As String
            Dim i As Integer
            i = 0
            Try
                While myMatch.Success
                    Dim myGroup As System.Text.RegularExpressions.Group

                    myGroup = myMatch.Groups(grouphNumber)

                    If myGroup.Value IsNot Nothing AndAlso myGroup.Value <> "" Then
                        ' result is kept one slot larger than the values found and trimmed after
                        ' the loop: values "x", "", "y" give {"x", "y"}.
                        result(i) = myGroup.Value
                        i = i + 1
                        ReDim Preserve result(i)
                    End If

                    myMatch = myMatch.NextMatch
                End While
                ' With no non-empty values i is 0, and ReDim to -1 leaves a zero-length array, not
                ' Nothing.
                ReDim Preserve result(i - 1)
                Return result
            Catch exp As Exception
                Throw New Exception("Ошибка в FindReplace.GetGroupsByNumber (Из объекта Match выделяю группы совпадений.)" & vbNewLine & _
                "данные в момент ошибки" & vbNewLine & _
                "myMatch(Объект match в котором производится поиск групп) = " & myMatch.ToString & vbNewLine & _
                "grouphNumber(Номер group, который извлекаются) = " & grouphNumber.ToString & vbNewLine & _
                vbNewLine & _
                Logger.FixIt.ErrorDetails(exp))
            End Try
        End Function

        ''' <summary>Method returns first match of regexExp expression if it found, or empty string.
        ''' </summary>
        ''' <param name="regexString"></param>
        ''' <returns></returns>
        ''' <param name="isError">CompileError</param>
        ''' <param name="regexOption">
        '''     CMSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline + RegexOptions.Singleline
        '''     CMWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline
        '''     CSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Singleline
        '''     CWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace
        '''     WC = RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace
        ''' </param>
        ''' <remarks></remarks>
        Public Function GetOneMatch(ByVal regexString As String, Optional ByRef isError As Boolean = False, Optional ByVal regexOption As regexExpOptions = regexExpOptions.CMSWC) As String
            ' Nothing means empty text, an empty pattern or a failure; an empty string means no
            ' match. The result is the first non-empty match, since GetMatchArrayList drops
            ' zero-length ones.
            If TextToParse Is Nothing OrElse TextToParse = "" OrElse regexString Is Nothing OrElse regexString = "" Then Return Nothing

            Try
                Dim ArList As ArrayList = GetMatchArrayList(regexString, isError, regexOption)
                ' On a bad pattern the list holds the error message, not a match.
                If isError Then Return Nothing
                If ArList Is Nothing Or ArList.Count = 0 Then
                    ' function returns an empty string if expression is false
                    Return ""
                End If

                Return ArList(0)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Метод FindReplace.GetOneMatchByNumber выделяет совпадение по его номеру number, из regexp выражения regex.
        ''' </summary>
        ''' <param name="regex">Образец-Строка(regexp выражение), по которому производится поиск.</param>
        ''' <param name="number">Номер совпадения, которое необходимо извлечь.</param>
        ''' <param name="regexOption">
        '''     CMSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline + RegexOptions.Singleline
        '''     CMWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline
        '''     CSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Singleline
        '''     CWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace
        '''     WC = RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace
        ''' </param>
        ''' <returns>Совпадение (match), выделенное по номеру</returns>
        ''' <remarks>
        ''' </remarks>
        Public Function GetOneMatchByNumber(ByVal regex As String, ByVal number As numberMatch, Optional ByVal regexOption As regexExpOptions = regexExpOptions.CMSWC) As String
            ' Unlike GetOneMatch, an empty pattern returns the whole text and empty text returns
            ' an empty string.
            If regex Is Nothing OrElse regex = "" Then Return TextToParse
            If TextToParse Is Nothing Or TextToParse = "" Then Return ""

            Dim ArList As ArrayList

            Try
                ' On a bad pattern the list holds the error message; it is thrown, not returned.
                Dim bError As Boolean
                ArList = GetMatchArrayList(regex, bError, regexOption)
                If bError Then Throw New ArgumentException(ArList(0))

                If ArList Is Nothing Or ArList.Count = 0 Then
                    Return ""
                End If

                ' First is the first non-empty match and Last the final one. Any other value gives
                ' an empty string.
                Select Case number
                    Case numberMatch.First
                        Return ArList(0)
                    Case numberMatch.Last
                        Return ArList(ArList.Count - 1)
                End Select
                Return ""
            Catch exp As Exception
                Throw New Exception("Ошибка в FindReplace.GetMatchByNumber (Возвращаю единственное совпадение с образцом)" & vbNewLine & _
                "данные в момент ошибки" & vbNewLine & _
                "regex(Образец - регулярное выражение) = " & regex.ToString & vbNewLine & _
                "number(Какое по номеру совпадение вернуть) = " & number.ToString & vbNewLine & _
                "regexOption(Description missing) = " & regexOption.ToString & vbNewLine & vbNewLine & vbNewLine & _
                Logger.FixIt.ErrorDetails(exp))
            Finally
                ArList = Nothing
            End Try
        End Function

#End Region

#Region " RegexReplacement "

        ''' <summary>Method performs regexps replacements in all files given as an parameter</summary>
        ''' <param name="fileList">list of files to replace regexps</param>
        ''' <param name="expressions">replacement expressions 
        ''' <list type="bullet">
        ''' <item>Due to common similarity in syntax of searching/replacing files and regex replacement there is slitt-ed symbol - used as separator. By default it is '#'</item>
        ''' <item>if separator doesn't cut expression to 3 words, functions ignores this expression AND REPLACEMENT HAVING AN SPECIAL MEANING SHOULDN'T CONTAIN '#' SIMBOL, because in this case fucntion can't separate expression array by separe after C# default splitted function</item>
        ''' <item>if expression contains '#' symbol then function IGNORES SOURCE EXPRESSION because split returns an array of 4 or more words arrays</item>
        ''' <item>expressions[][0]- regexp expression; expressions[][1]-options; expressions[][2]-replacer</item>
        ''' </list>
        ''' </param>
        ''' <param name="separator">Used as default replumentation replace in file using regex-data</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public Function RegexFolderReplacement(ByVal fileList() As String, ByVal expressions() As String, Optional ByVal separator As String = "#") As Boolean
            Dim allowReplacement As Boolean = False
            Dim fileChanged As Boolean
            Dim currentFileString As String = ""
            Dim iFiles As Int16
            Dim iExpress As Int16
            Dim tmpExpress() As String
            'Взвращает строку после замены или пустую строку если не было ни одного совпадения
            Dim tmpReplaceString As String

            Try
                'get file and perform replacements with given regexexpressions
                For iFiles = 0 To fileList.GetUpperBound(0)
                    fileChanged = False
                    currentFileString = Common.IO.FilesAndDir.FileToString(fileList(iFiles), "", "")
                    'perform with all expressions
                    For iExpress = 0 To expressions.GetUpperBound(0)
                        ' String.Split takes Char values here, so only the first character of
                        ' separator splits the entry. Parts are pattern, options and replacement,
                        ' in that order. An entry with fewer than three parts raises an exception
                        ' that stops the remaining files, and parts after the third are ignored.
                        tmpExpress = expressions(iExpress).Split(separator)

                        ' TextToParse is reset to the current file text for each expression, so
                        ' expressions apply in order, each to the output of the one before.
                        Me.TextToParse = currentFileString
                        'Useful checking. For example if you replace "’" or "'" symbol you can't specify it in the 0 element of expression [][0], that's why you can't specify in the 0 element of []expressions [][0] is vbCrLf - it contains irelevant symbols at the end of the string
                        If tmpExpress(0).Length > 0 And Not tmpExpress(0).IndexOf("#") = 0 Then

                            '---------( see help: replacement special symbols)
                            tmpExpress(2) = tmpExpress(2).Replace("\r", vbCr)
                            tmpExpress(2) = tmpExpress(2).Replace("\n", vbLf)
                            '---------( see help: replacement special symbols ends)
                            tmpReplaceString = Replace(tmpExpress(0), tmpExpress(2), False, tmpExpress(1))
                            ' tmpExpress(1) is converted implicitly to regexExpOptions, and values
                            ' other than the four named in regexEnums get all five options.
                            ' Replace returns an empty string when nothing matched, so only a
                            ' non-empty result counts as a change. A result that empties the whole
                            ' text is treated the same way.
                            If tmpReplaceString.Length > 0 Then
                                'Most need operator: we replace myy file data by using replacement of regexp expressions
                                currentFileString = tmpReplaceString
                                allowReplacement = True
                                fileChanged = True
                            End If
                        End If
                    Next
                    ' Only changed files are written, each as soon as its expressions are done.
                    ' Files before a failing one keep their changes.
                    If fileChanged Then IO.FilesAndDir.WriteFile(fileList(iFiles), currentFileString, "")
                Next iFiles
                ' True when at least one file changed.
                Return allowReplacement
            Catch ex As Exception
                Throw New Exception("Ошибка в FindReplace.RegexFolderReplacement (Получаю массив файлов, делаю в них замены согласно REGEX.)" & vbNewLine & _
                "данные в момент ошибки" & vbNewLine & _
                "fileList(Список файлов >=1) = " & fileList.ToString & vbNewLine & _
                "expressions(Массив пар Regex#regexOption#замена) = " & expressions.ToString & vbNewLine & _
                "separator(Разделитель значений в выражении expression) = " & separator.ToString & vbNewLine & _
                vbNewLine & _
                Logger.FixIt.ErrorDetails(ex))
            End Try
        End Function

        ''' <summary>Method performs regexps replacement in the aGiven string</summary>
        ''' <param name="expressions"> regexp's replacement expressions
        ''' <list type="bullet">
        ''' <item>regex symbol - used as separator. By default it is '#'</item>
        ''' <item>if separator doesn't cut expression to 3 words, IGNORE it AND REPLACEMENT HAVING AN SPECIAL MEANING SHOULDN'T CONTAIN '#' SIMBOL, because in this case fucntion can't separate expression array by separe after C# default splitted function</item>
        ''' <item>if expression contains '#' symbol then function IGNORES SOURCE EXPRESSION because split returns an array of 4 or more words arrays</item>
        ''' <item>expressions[][0]- regexp expression; expressions[][1]- regexp optopns; expressions[][2]-replacer; first member of expression[][0] MUSTN'T begin with separator symbol - if this - function IGNORES IT</item>
        ''' </list>
        ''' </param>
        ''' <param name="separator">Разделитель</param>
        ''' <param name="input">Входная строка в которой производятся замены</param>
        ''' <returns>Строка с последовательно произведенными замена </returns>
        ''' <remarks>
        ''' </remarks>
        Public Function RegexsStringReplacement(ByVal input As String, ByVal expressions() As String, Optional ByVal separator As String = "#") As String
            Dim i As Int16, tmpExpress() As String, tmpReplaceString As String
            Try
                'removes symbols left from prev. operaount
                For i = 0 To expressions.GetUpperBound(0)
                    tmpExpress = New String() {""}
                    ' Parts are read as pattern, options and replacement, the same order as
                    ' RegexFolderReplacement.
                    tmpExpress = Common.Helper.Strings.Split(expressions(i), separator, tmpExpress, -1, "")
                    'Useful checking. For example if you replace "’" or "'" symbol you can't specify it in the 0 element of expression [][0], that's why you can't specify in the 0 element of []expressions [][0] is vbCrLf - it contains irelevant symbols at the end of the string
                    If Not tmpExpress Is Nothing AndAlso (tmpExpress(0).Length > 0 AndAlso Not tmpExpress(0).IndexOf("#") = 0) Then
                        ' input is reset each pass so each expression works on the output of the
                        ' previous one.
                        Me.TextToParse = input
                        ' Unlike RegexFolderReplacement, \r and \n in the replacement are not
                        ' converted here.
                        tmpReplaceString = Replace(tmpExpress(0), tmpExpress(2), False, tmpExpress(1))
                        If tmpReplaceString.Length > 0 Then
                            'End result
                            input = tmpReplaceString
                        End If
                    End If
                Next
                Return input
            Catch ex As Exception
                Throw New Exception("Ошибка в FindReplace.RegexsStringReplacement (Получаю строку, делаю в ний замены согласно REGEX.)" & vbNewLine & _
                "данные в момент ошибки" & vbNewLine & _
                "input(Строка для замены, согласно regex выражению) = " & input.ToString & vbNewLine & _
                "expressions(Массив пар Regex#regexOption#замена) = " & expressions.ToString & vbNewLine & _
                "separator(Разделитель значений в выражении expression) = " & separator.ToString & vbNewLine & _
                vbNewLine & _
                Logger.FixIt.ErrorDetails(ex))
            End Try
        End Function

        ''' <summary>Performs search and replace, using regular expression mathing for the search part.</summary>
        ''' <param name="input">Source string to replace in</param>
        ''' <param name="arrRegex">An array of replacing patterns <list type="bullet">
        ''' <item>see FindReplace class methods lists </item>
        ''' <item></item> 
        ''' </list></param>
        ''' <param name="separator"></param>
        ''' <returns></returns>
        ''' <remarks>Used for consequent replacements with different options.
        '''Use RegexFolderReplacement() for large scale replacements</remarks>
        ''' <example><code>'This makes two replacements. But the second replacement is case
        ''' 'insensitive and its search is done in the result of the first replacement
        ''' '(using RegexOptions.Multiline, RegexOptions.Singleline):
        ''' str = FileToText("document.txt")
        ''' Dim s2() As String = { _
        ''' "\u20AC#Euro#IgnoreCase", _
        ''' "(?&lt;=Euro )(\d+)#$1 DM#Multiline,Singleline" _
        ''' }
        ''' str = RegexReplacement(str, s2)
        ''' TextToFile("document.txt", str)</code></example>
        Public Shared Function RegexReplacement(ByVal input As String, ByVal arrRegex() As String, Optional ByVal separator As String = "#") As String
            Dim handle As Regex = Nothing
            Try
                ' A Nothing array returns input unchanged.
                If Not arrRegex Is Nothing Then
                    Dim z As Int32
                    Dim tmpExpress As String()
                    For z = 0 To arrRegex.Length - 1
                        ' Only the first character of separator splits, so a separator such as
                        ' "#ENDTAG#" splits on # alone.
                        tmpExpress = arrRegex(z).Split(separator)

                        'for example if u need zamen imgtag by imgtagtexetag - separator #ENDTAG# shouldn't equle to repeatable pattern
                        If tmpExpress.Length = 3 AndAlso tmpExpress(0).Length >= 1 Then
                            ' The order here is pattern, replacement, options, unlike the instance
                            ' methods. An entry must split into exactly three parts or it is
                            ' skipped silently, so a # inside the pattern or replacement drops the
                            ' entry. The options are names for GetRegexOptionsNumber, not
                            ' regexExpOptions values.
                            handle = New Regex(tmpExpress(0), CType(GetRegexOptionsNumber(tmpExpress(2)), System.Text.RegularExpressions.RegexOptions))
                            ' Each entry works on the output of the one before.
                            input = handle.Replace(input, tmpExpress(1))
                        End If
                    Next
                End If
                Return input
            Catch ex As Exception
                Throw New Exception("Error in в FindReplace.RegexReplacement" & _
                    vbNewLine & "details :" & vbNewLine & _
                    "input = " & input.ToString() & vbNewLine & _
                    "arrRegex(" & vbNewLine & _
                    "separator = " & separator.ToString() & vbNewLine & vbNewLine & _
                    Logger.FixIt.ErrorDetails(ex))
            Finally
                If Not handle Is Nothing Then
                    handle = Nothing
                End If
            End Try
        End Function

#End Region

        ''' <summary>Separator between reg EXP and replaseovated string need to be equle key specified when you call delegate function Sure you need bye some options for replacement, by default you buy CMSWC,  choice you any of prepared options or create own.</summary>
        ''' <param name="regexExp">Expression for set of characters.</param>
        ''' <param name="regexOption">Regex expression options, </param>
        ''' <returns>return Regex object</returns>
        ''' <remarks>Methods returns options  
        ''' <code>CMSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline + RegexOptions.Singleline
        ''' CMWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline
        ''' CSWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Singleline
        ''' CWC = RegexOptions.Compiled + RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace
        ''' WC = RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace</code></remarks>
        Private Function regexEnums(ByVal regexExp As String, ByVal regexOption As regexExpOptions) As Regex
            ' IgnorePatternWhitespace is on in every option set below, so unescaped spaces in a
            ' pattern are dropped and an unescaped # starts a comment. A literal space needs "\ "
            ' or [ ], and a literal # needs \#. Every call also builds and compiles a new Regex,
            ' so repeated calls pay that cost each time.
            Try
                'Ignore Case (default) Pattern matches case-insensitively. using the IgnoreCase(?i) inline expression.
                'Multiline Change the meaning of ^ and $ so they match at the beginning and end of any 
                'line, and not just the beginning and end of the entire document, by using the Multiline option or
                'the (?m) inline expression. ^ matches line starts. $ matches line ends.
                'Compiled Specifies that the regular expression is compiled to an assembly. 
                'This yields faster execution but increases startup time.
                'Singleline Specifies single-line mode.Changes the meaning of the dot (.) 
                'so it matches every character (instead of every character except \n).
                'IgnorePatternWhitespace Eliminates nonescaped white space from the pattern and 
                'enables comments marked with #. Since Visual Basic interprets a space as a list 
                'separator, in Visual Basic code you must precede it with the escape character 
                'or place it within character class brackets.

                '===========================ENums
                Dim regexHandler As New Regex(regexExp, RegexOptions.IgnoreCase + RegexOptions.Multiline + RegexOptions.Compiled + RegexOptions.Singleline + RegexOptions.IgnorePatternWhitespace)
                ' The handler built just above carries all five options. Only CMWC, CSWC, CWC and
                ' WC replace it, so CMSWC and any other value passed in keep the full set.
                Select Case regexOption
                    Case regexExpOptions.CMWC
                        regexHandler = New Regex(regexExp, RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Multiline + RegexOptions.Compiled)
                    Case regexExpOptions.CSWC
                        regexHandler = New Regex(regexExp, RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Singleline + RegexOptions.Compiled)
                    Case regexExpOptions.CWC
                        regexHandler = New Regex(regexExp, RegexOptions.IgnoreCase + RegexOptions.IgnorePatternWhitespace + RegexOptions.Compiled)
                    Case regexExpOptions.WC
                        regexHandler = New Regex(regexExp, RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace)
                End Select

                Return regexHandler
            Catch exp As Exception
                Throw New Exception("Ошибка в regexEnums (Возвращаю объект REGEX  с опциями в зависимости от ENUM.)" & vbNewLine & _
                "данные в момент ошибки" & vbNewLine & _
                "regexExp(Образец для поиска) = " & regexExp.ToString & vbNewLine & _
                "regexOption(Опции Regex обработки = Enum) = " & regexOption.ToString & vbNewLine & vbNewLine & vbNewLine & _
                Logger.FixIt.ErrorDetails(exp))
            End Try
        End Function

        ''' <summary>
        ''' Converts a comma separated list of RegexOptions names to their combined value.
        ''' </summary>
        ''' <param name="input">String that contains one or more RegexOptions names,
        ''' written as RegexOptions.Name or as Name (case sensitive).
        ''' Multiple options values should be separated by comma.</param>
        ''' <returns>Combined value of the options</returns>
        Public Shared Function GetRegexOptionsNumber(ByVal input As String) As Integer
            ' Nothing or empty gives 0, which is RegexOptions.None.
            If input Is Nothing OrElse input = "" Then Return 0

            Dim tmpExpress As String() = input.Split(","c)
            Dim i As Integer
            Dim tmpRegexOptionsNumber As UInt16
            Dim regexOptionsNumber As UInt16
            Try
                For i = 0 To tmpExpress.Length - 1
                    ' Names are trimmed and compared case-sensitively. An unknown name leaves
                    ' tmpRegexOptionsNumber at the previous value, already ORed in, so it adds
                    ' nothing.
                    Select Case tmpExpress(i).Trim()
                        Case "RegexOptions.CultureInvariant", "CultureInvariant" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.CultureInvariant
                        Case "RegexOptions.ECMAScript", "ECMAScript" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.ECMAScript
                        Case ExplicitCapture, "ExplicitCapture" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.ExplicitCapture
                        Case IgnoreCase, "IgnoreCase" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.IgnoreCase
                        Case IgnorePatternWhitespace, "IgnorePatternWhitespace" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace
                        Case Multiline, "Multiline" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.Multiline
                        Case Singleline, "Singleline" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.Singleline
                        Case RightToLeft, "RightToLeft" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.RightToLeft
                        Case Compiled, "Compiled" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.Compiled
                        Case "RegexOptions.None", "None" : tmpRegexOptionsNumber = System.Text.RegularExpressions.RegexOptions.None
                    End Select
                    ' Options are ORed: "Multiline, Singleline" gives 2 Or 16 = 18. UInt16 is wide
                    ' enough because the largest listed option, CultureInvariant, is 512.
                    regexOptionsNumber = tmpRegexOptionsNumber Or regexOptionsNumber
                Next
                Return regexOptionsNumber
            Catch ex As Exception
                Dim methodBaseName As String
                methodBaseName = System.Reflection.MethodBase.GetCurrentMethod.Name
                Throw New Exception("Error In " & methodBaseName & " " & System.Environment.NewLine + _
                "ErrorDetails " + System.Environment.NewLine + _
                "input = " + input.ToString() + System.Environment.NewLine + _
                Logger.FixIt.ErrorDetails(ex))
            End Try
        End Function
    End Class
End Namespace
