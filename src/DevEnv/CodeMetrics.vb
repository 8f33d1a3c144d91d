' Computes size and complexity figures for one Visual Basic procedure by running regular
' expressions over its source text. A caller either passes a whole class and a procedure name, so
' that GetProcedureText cuts the procedure out first, or passes the procedure text directly. The
' text overload of GetProcedireMetrics fills a Metrics record. It hands the continuation-line
' count to GetCountLogicalLines and the decision count to GetCyclomaticComplexity. Every member is
' Shared and keeps no state, and each builds its own FindReplace over the text it receives.
Imports SysaLix.Common.Logger.FixIt
Imports SysaLix.Common.DevEnv.Helper
Imports SysaLix.Common.RegexExp


Namespace DevEnv
''' <summary>
''' Holds only constants and Shared functions, so no instance is ever needed.
''' </summary>
Public Class CodeMetrics
    ''' <summary>
    ''' Result record. The line counts are Int16 and the complexity is a Byte, so each value must
    ''' fit that range when it is assigned.
    ''' </summary>
    Public Structure Metrics
        Public procedureName As String              ' Имя процедуры
        Public totalLinesProcedure As Int16         ' Всего строки в этой процедуре
        Public commnentsLine As Int16               ' Строки с комментариями
        Public emptyLinesCount As Int16             ' Пустые строки 
        Public linesOfCode As Int16                 ' Строк кода(totalLinesProcedure - commnentsLine - logicalLines - emptyLinesCount)
        ''' <summary>
        ''' Filled from the Integer result of GetCyclomaticComplexity, which must stay within 0 to
        ''' 255 to fit this Byte.
        ''' </summary>
        Public cyclomaticComplexity As Byte         ' НА какой циклометрической сложности находится данная процедура (от 255)
        Public logicalLines As Int16                ' Логические строки (кол-во строк заканчивающихся символом "_" )
    End Structure

    ' Начала процедуры
    Public Const BeginProcedure As String = "(Public|Private|Protected|Friend|Protected\sFriend)\s(Overloads\s|Overrides\s|Overridable\s|NotOverridable\s|MustOverride\s|Shadows\s|Shared\s|)(Function\s|Sub\s)"
    ' Конец процедуры
    Public Const EndProcedure As String = "\(.*?\s\s\s\sEnd\s(Function|Sub|Module)"
    ''' <summary>
    ''' Matches a line that ends in a whitespace character and an underscore just before a carriage
    ''' return, so continuation lines are found only in text with CR line endings.
    ''' </summary>
    Public Const RegexLogicalLines As String = ".*\s_\r"                                    ' Регулярное выражение для поиска в конце строки символа подчеркивания - _
    ' Выражения которые считают за точки принятия решения процедуры
    Public Const RegexIf As String = "^\s+?[^']\s{2,}?If\s"
    ''' <summary>
    ''' Each decision pattern needs leading whitespace, one character that is not an apostrophe,
    ''' then at least two whitespace characters before the keyword. An ordinarily indented statement
    ''' therefore needs four or more leading blanks, and a line whose first non-blank character is
    ''' an apostrophe never matches.
    ''' </summary>
    Public Const RegexElseIf As String = "^\s+?[^']\s{2,}?ElseIf\s"
    Public Const RegexCase As String = "^\s+?[^']\s{2,}?Case\s"
    Public Const RegexDo As String = "^\s+?[^']\s{2,}?Do\s"
    Public Const RegexFor As String = "^\s+?[^']\s{2,}?For\s"
    ''' <summary>
    ''' Получить метрики для данной процедуры.
    ''' </summary>
    ''' <param name="classText">Класс в котором находится процедура.</param>
    ''' <param name="procName">Имя процедуры.</param>
    ''' <returns>Метрики процедуры.</returns>
    Public Shared Function GetProcedireMetrics(ByVal classText As String, ByVal procName As String) As Metrics
        ' The pattern is BeginProcedure, procName, EndProcedure, and only the first match is kept.
        ' It reads an access modifier, at most one extra modifier, Function or Sub, the name and
        ' an opening parenthesis, then the shortest run up to four whitespace characters followed
        ' by End Function, End Sub or End Module. procName goes into the pattern as is, so regex
        ' metacharacters in it change what matches.
        Dim procText As String = GetProcedureText(classText, procName)
        Dim result As Metrics
        ' When no procedure is found, the default Metrics is returned instead of an error: all
        ' counts are zero and the name is Nothing.
        If procText Is Nothing OrElse procText = "" Then
            Return result
        Else
            Return GetProcedireMetrics(procText)
        End If
    End Function
    ''' <summary>
    ''' Получить метрики для данной процедуры.
    ''' </summary>
    ''' <param name="procedureText">Текст процедуры.</param>
    ''' <returns>Метрики процедуры.</returns>
    Public Shared Function GetProcedireMetrics(ByVal procedureText As String) As Metrics
        ' --------------------------------------------
        Try
            ' --------------------------------------------
            Dim objFR As New FindReplace(procedureText)

            ' --------------------------------------------
            Dim metrics As New Metrics
            ' The name is read from the procedure text itself, so both overloads derive it in the
            ' same way.
            metrics.procedureName = GetProcedureName(procedureText, "")

            ' --------------------------------------------
            metrics.totalLinesProcedure = objFR.GetMatchArrayList("^.*$", False, FindReplace.regexExpOptions.CMWC, False).Count
            ' A comment line must start with at least one whitespace character before the
            ' apostrophe, so an unindented comment line is not counted.
            metrics.commnentsLine = objFR.GetMatchArrayList("^\s+'.*?$", False, FindReplace.regexExpOptions.CMWC, False).Count
            If metrics.commnentsLine = -1 Then metrics.commnentsLine = 0
            ' Counts lines that begin with a carriage return, that is, lines with nothing before
            ' the line break. A line holding only spaces does not match.
            metrics.emptyLinesCount = objFR.GetMatchArrayList("^\r", False, FindReplace.regexExpOptions.CMWC, False).Count
            If metrics.emptyLinesCount = -1 Then metrics.emptyLinesCount = 0
            metrics.logicalLines = GetCountLogicalLines(procedureText)
            ' For example, 20 total lines, 3 comment lines, 2 continuation lines and 4 empty lines
            ' give 20 - 3 - 2 - 4 = 11 lines of code.
            metrics.linesOfCode = metrics.totalLinesProcedure - metrics.commnentsLine - metrics.logicalLines - metrics.emptyLinesCount
            metrics.cyclomaticComplexity = GetCyclomaticComplexity(procedureText)
            ' --------------------------------------------
            objFR = Nothing

            ' --------------------------------------------
            Return metrics
            ' --------------------------------------------

            ' --------------------------------------------
        Catch ex As Exception
            ' The new exception's message carries the procedure text and the text from
            ' ErrorDetails, so the caller can see which input failed.
            Throw New Exception("Ошибка в CodeMetrics.ProcedireMetrics (Построение метрик для процедуры)" & vbCrLf & _
                                "данные в момент ошибки" & vbCrLf & _
                                "procedureText(Текст процедуры) = " & procedureText.ToString & vbCrLf & vbCrLf & _
                                ErrorDetails(ex))
        Finally
            ' --------------------------------------------
        End Try
    End Function
    ''' <summary>
    ''' Получить текст процедуры.
    ''' </summary>
    ''' <param name="classText">Класс в котором находится процедура.</param>
    ''' <param name="procName">Имя процедуры.</param>
    ''' <returns>Текст процедуры.</returns>
    Public Shared Function GetProcedureText(ByVal classText As String, ByVal procName As String) As String
        ' --------------------------------------------
        Dim objFR As New FindReplace(classText)
        ' --------------------------------------------
        Return objFR.GetOneMatchByNumber(BeginProcedure & procName & EndProcedure, FindReplace.numberMatch.First, FindReplace.regexExpOptions.CMSWC)
    End Function
    ''' <summary>
    ''' Получить кол-во строк заканчивающихся символом подчеркивания - _.
    ''' </summary>
    ''' <param name="procedureText">Процедура для анализа.</param>
    ''' <returns>Кол-во строк заканчивающихся символом подчеркивания - _</returns>
    Public Shared Function GetCountLogicalLines(ByVal procedureText As String) As Integer
        ' --------------------------------------------
        Try
            ' --------------------------------------------
            Dim objFR As New FindReplace(procedureText)
            ' Each match is one line that is joined onto the next.
            Dim arrListLogicalLines As ArrayList = objFR.GetMatchArrayList(RegexLogicalLines, False, FindReplace.regexExpOptions.CMWC, False)
            ' --------------------------------------------
            Return arrListLogicalLines.Count
            ' --------------------------------------------

            ' --------------------------------------------
        Catch ex As Exception
            Throw New Exception("Ошибка в CodeMetrics.GetCountLogicalLines (Получить кол-во строк заканчивающихся символом подчеркивания - _)" & vbCrLf & _
                                "данные в момент ошибки" & vbCrLf & _
                                "procedureText(Текст процедуры) = " & procedureText.ToString & vbCrLf & vbCrLf & _
                                ErrorDetails(ex))
        End Try
    End Function
    ''' <summary>
    ''' Получить кол-во в которых принимается решение.
    ''' </summary>
    ''' <param name="procedureText">Процедура для анализа.</param>
    ''' <returns>Кол-во в которых принимается решение.</returns>
    Public Shared Function GetCyclomaticComplexity(ByVal procedureText As String) As Integer
        ' --------------------------------------------
        Try
            ' --------------------------------------------
            Dim countDesitions As Integer
            Dim arrListDesitions As ArrayList
            ' --------------------------------------------
            Dim objFR As New FindReplace(procedureText)
            ' --------------------------------------------
            arrListDesitions = objFR.GetMatchArrayList(RegexIf, False, FindReplace.regexExpOptions.CMWC, False)
            countDesitions = arrListDesitions.Count

            arrListDesitions = objFR.GetMatchArrayList(RegexElseIf, False, FindReplace.regexExpOptions.CMWC, False)
            countDesitions = countDesitions + arrListDesitions.Count

            ' With the usual indentation, a Case Else line matches as well and counts as one
            ' decision.
            arrListDesitions = objFR.GetMatchArrayList(RegexCase, False, FindReplace.regexExpOptions.CMWC, False)
            countDesitions = countDesitions + arrListDesitions.Count

            arrListDesitions = objFR.GetMatchArrayList(RegexDo, False, FindReplace.regexExpOptions.CMWC, False)
            countDesitions = countDesitions + arrListDesitions.Count

            arrListDesitions = objFR.GetMatchArrayList(RegexFor, False, FindReplace.regexExpOptions.CMWC, False)
            ' The extra 1 is the base path of the procedure, added once in this last step. For
            ' example, 2 If, 1 ElseIf, 3 Case, no Do and 1 For lines give 2 + 1 + 3 + 0 + (1 + 1)
            ' = 8.
            countDesitions = countDesitions + (arrListDesitions.Count + 1)
            ' --------------------------------------------
            Return (countDesitions)
            ' --------------------------------------------

            ' --------------------------------------------
        Catch ex As Exception
            ' Failures are wrapped as in the other functions, with the procedure text in the
            ' message.
            Throw New Exception("Ошибка в CodeMetrics.GetCyclomaticComplexity (Получить кол-во в которых принимается решение )" & vbCrLf & _
                                "данные в момент ошибки" & vbCrLf & _
                                "procedureText(Текст процедуры) = " & procedureText.ToString & vbCrLf & vbCrLf & _
                                ErrorDetails(ex))
        End Try
    End Function
End Class
End Namespace
