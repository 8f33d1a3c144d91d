#Region "Imports"
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Reflection
Imports SysaLix.Common.Helper.Strings
#End Region

Namespace DevEnv
    ''' <summary>
    ''' Shared helpers that treat VB source as plain text, using RegexExp.FindReplace lookups,
    ''' string templates and whole-file rewrites. Most methods rethrow failures as a new Exception
    ''' carrying their inputs.
    ''' </summary>
    Public Class Helper

#Region "Properties"

''' <summary> Создать Общий комментарий к программе </summary>
Public Const CommentHeader As String = "''' -----------------------------------------------------------------------*"
''' <summary> Создать комментарий Summary</summary>
Public Const CommentSummary As String = "''' <summary> Summary_missing </summary>"

'''<summary> Создать комментарий Summary для Enum</summary>
Public Const CommentSummaryEnum As String = "''' <summary> Summary_Enum </summary>" & vbCrLf & _
                                            "''' <summary> Для_каждого_элемента_Enum,_точно_над_ним </summary>"

''' <summary> Создать комментарий Param</summary>
Public Const CommentParam As String = "''' <param name='</PARAM/>'> Description_missing </param>"

''' <summary> Создать комментарий Return</summary>
Public Const CommentReturn As String = "''' <returns> </returns>"

''' <summary> Создать комментарий Remarks</summary>
Public Const CommentRemarks As String = "''' <remarks> </remarks>"

''' <summary> Cоздать комментарий Developer</summary>
Public Const CommentDeveloper As String = "''' <devdoc> Cool_internal_stuff!</devdoc>"

''' <summary> Cоздать входной комментарий в файл VB.NET</summary>
Public Const CommentFile As String = "''' <copyright file='fileName.vb' company='Domain'>" & vbCrLf & _
                                "''' Copyright (c) Domain Corporation. All rights reserved." & vbCrLf & _
                                "''' </copyright>"

''' <summary> Cоздать комментарий Remarks для класса</summary>
Public Const CommentRemarksClass As String = "''' <remarks>" & vbCrLf & _
                                            "''' <para>Author: developer@company.example</para>" & vbCrLf & _
                                            "''' </remarks>"

''' <summary> Создать комментарий History </summary>
Public Const CommentHistory As String = "''' <history></HISTORY/></history>"

''' <summary> Получить класс </summary>
Public Const ClassName As String = "^.*?(?:Public|Private|Protected|Friend|Protected\sFriend)\s(?:|Shadows.|MustInherit.|NotInheritable.)Class\s(.*)|^.*?(Public|Friend)\sModule\s.*"
''' <summary>
''' Members travel as strings. GetProcedureName hands back CStr of a member through its ByRef type
''' argument, and GetProcedureComments and ProcedureInfo.ProcedureType compare or hold that string,
''' so renumbering a member changes what callers see.
''' </summary>
Private Enum LanguageType
    ltFunction = 0
    ltProperty = 1
    ltVariable = 2
    ltEnum = 3
    ltClass = 4
    ltNameSpace = 5
End Enum
''' <summary> Получить Namespace </summary>
Public Const ClassNameSpace As String = "^namespace\s(.*?)$"

''' <summary> Получить имя процедуры </summary>
Public Const ProcedureName As String = "(Public|Private|Protected|Friend|Protected\sFriend)\s.*?(Function\s|Sub\s)([^(]*)|Sub\sNew.*?"

''' <summary> Поиск начала Процедуры </summary>
Public Const BeginProcedure As String = "(Public|Private|Protected|Friend|Protected\sFriend)\s(Overloads\s|Overrides\s|Overridable\s|NotOverridable\s|MustOverride\s|Shadows\s|Shared\s|)(Function\s|Sub\s)"

''' <summary> Получить имя свойства </summary>
Public Const PropertyName As String = "\sProperty\s.[^(]*"

''' <summary> Получить комментарий всех описаний </summary>
Public Const Remarks As String = "<remarks.*?/remarks>.*?"

''' <summary> Получить комментарий Summary </summary>
Public Const Summary As String = "<summary>.*?</summary>"

''' <summary> Получить комментарий Region </summary>
Public Const Region As String = "#Region ProcedureName (_)" & vbCrLf & _
        "        ''' -------------------------------------------------------------------"

''' <summary> Получить Enum </summary>
Public Const Enums As String = "\s(Public|Private|Protected|Friend|Protected\sFriend)\s\w*Enum.*$"

''' <summary> Поиск параметров </summary>
Public Const Params As String = "'.*?='(.*?)'>(.*?)</param>"

''' <summary> Текст самой функции </summary>
Public Const ProcedureComment As String = "<summary>.*?\s(Function\s.*?(As\s.*?|)\).As\s.*?[^_]\r|Sub\s.*?\))"

#End Region

#Region "Methods"


      ''' <summary>
        ''' Получить список процудур с тестами для выделенного файла Vb.NET
        ''' </summary>
        ''' <returns>Возвращает коллекцию процедура-тест или Nothing если тесты не заполнены</returns>
        Public Shared Function GetTestsProcedures(ByVal input As String, _
                                                  Optional ByVal setUp As String = "#Region ""Инициализация теста. Поместите код здесь чтобы инициализировать""" & vbCrLf & _
                                                                             "    '' тестируемые объекты для всех методов" & vbCrLf & _
                                                                             "    <SetUp()> Public Sub SetUpTest()" & vbCrLf & _
                                                                             "        'Инициализация вашего объекта, то то что необходимо тестировать" & vbCrLf & _
                                                                             "        chm = New SoftHelp.HtmlHelp.HelpWare(projectPath, projectName, defaultTopic, _" & vbCrLf & _
                                                                             "               defaultTopic, title, langId, filter, startPages)" & vbCrLf & _
                                                                             "        Console.WriteLine(vbCrLf & ""SetUp() старт начало процедуры, инициализация объекта"")" & vbCrLf & _
                                                                             "    End Sub" & vbCrLf & _
                                                                             "#End Region", _
                                                  Optional ByVal tearDown As String = "#Region ""TearDown """ & vbCrLf & _
                                                                             "    ''' Деинициализация теста. Поместите код здесь чтобы деинициализировать" & vbCrLf & _
                                                                             "    ''' тестируемые объекты для всех методов." & vbCrLf & _
                                                                             "    <TearDown()> Public Sub TearDownTest()" & vbCrLf & _
                                                                             "        chm = Nothing" & vbCrLf & _
                                                                             "        Console.WriteLine(""TearDown() завершение процедуры, освобождение ресурсов"" & vbCrLf)" & vbCrLf & _
                                                                             "        Console.WriteLine(""-----------------------------------------------------"" & vbCrLf)" & vbCrLf & _
                                                                             "    End Sub" & vbCrLf & _
                                                                             "#End Region") As ArrayList
            Dim arrTests As New ArrayList
            ' testMethods is a Structure, so each Add boxes a copy. Reusing this one variable and
            ' overwriting its fields for the next entry leaves the entries already in the list
            ' unchanged.
            Dim testMethod As New testMethods
            Dim foundName As String
            Dim myObjectName As String

            Dim r As New RegexExp.FindReplace(input) ' Объявляю класс регулярных выражений
            Try
                Dim arrSelectionText As ArrayList
                Dim varSelectionTextVar As String
                Dim varSelectionTextClassName As String
                Dim lngSelectionText As Short
                Dim result As Exception 'ссылка на возможное исключение
                Try
                    ' "\w*" stops at the first dot, so "Namespace App.Tools" yields only "App".
                    myObjectName = r.GetOneMatch("^Namespace\s\w*", False, RegexExp.FindReplace.regexExpOptions.CMSWC)
                    myObjectName = myObjectName.Replace("Namespace", "").Trim
                    ' The class declaration must be indented and follow a line break; a "Public
                    ' Class" at column 0 is not found.
                    varSelectionTextClassName = r.GetOneMatch("\n\s+Public\sClass\s\w*", False, RegexExp.FindReplace.regexExpOptions.CMSWC)
                    varSelectionTextClassName = varSelectionTextClassName.Replace("Public ", "").Trim
                    varSelectionTextClassName = varSelectionTextClassName.Replace("Class ", "").Trim
                    ' With namespace "App" and class "Helper" this gives "myObject = New
                    ' App.Helper".
                    myObjectName = "myObject = New " & myObjectName & "." & varSelectionTextClassName

                    testMethod.methodName = "SetUp"
                    ' Only a caller-supplied setUp that contains the token "classNameSpace"
                    ' receives the constructor line. The default text has no such token and passes
                    ' through unchanged.
                    testMethod.methodTest = setUp.Replace("classNameSpace", myObjectName)
                    ' The list always starts with SetUp, then TearDown. Their names plus "Test"
                    ' match SetUpTest and TearDownTest, which is how GetMissingTests recognises
                    ' them.
                    arrTests.Add(testMethod)
                    testMethod.methodName = "TearDown"
                    testMethod.methodTest = tearDown
                    arrTests.Add(testMethod)

                    arrSelectionText = r.GetMatchArrayList(ProcedureComment, False, RegexExp.FindReplace.regexExpOptions.CMSWC, False)
                    ' The Short counter limits the loop to 32767 matches.
                    For lngSelectionText = 0 To arrSelectionText.Count - 1
                        varSelectionTextVar = arrSelectionText(lngSelectionText)
                        foundName = GetProcedureName(varSelectionTextVar)
                        ' Constructors and matches with no recognisable name get no test.
                        If foundName = "New" OrElse foundName = "" Then Continue For
                        testMethod.methodName = foundName
                        testMethod.methodTest = CreateProcedureTest(arrSelectionText(lngSelectionText))
                        ' The leftmost match starts at the text's first "<summary>", which can lie
                        ' before the procedure itself. Keeping only the last "''' <summary>" line
                        ' and up to three lines above it trims the first entry to its own block.
                        If lngSelectionText = 0 Then testMethod.methodTest = GetLastSubstring(testMethod.methodTest, "''' <summary>", vbCrLf, 3)
                        ' Doc-comment markers become single apostrophes. The indented form is
                        ' collapsed first so those lines do not end up with two apostrophes.
                        testMethod.methodTest = testMethod.methodTest.Replace("'''         '", "'")
                        testMethod.methodTest = testMethod.methodTest.Replace("'''", "'")
                        arrTests.Add(testMethod)
                    Next
                    arrSelectionText = Nothing
                    Return arrTests
                Catch result
                    Throw New Exception( _
                            "Ошибка в CreateTests.GetProcedure (Получаю текст программы, для которого необходимо построить тесты.)" & vbCrLf & _
                            "данные в момент ошибки" & vbCrLf & _
                            "input(Исходный текст программы на VB.NET) = " + input.ToString() + vbCrLf & vbCrLf + _
                            Common.Logger.FixIt.ErrorDetails(result) _
                    )
                End Try
            Finally

            End Try
        End Function
        ''' <summary>
        ''' Создать блок тестирования процедуры
        ''' </summary>
        ''' <param name='input'> Исходный текст процедуры VB.NET  </param>
        ''' <returns>Возвращает текст блока тестирования процедуры</returns>
        Public Shared Function CreateProcedureTest(ByVal input As String) As String

            ' GetVariables below takes input ByRef and overwrites it with commented Dim lines. The
            ' original procedure text is kept here for the test name and for the commented copy
            ' placed above the test.
            Dim inputBack As String = input 'Сохраняю исходный текст процедуры

            Try
                Dim sCountMax As Short 'счетчик
                Dim arrComments() As String 'массив для разбития строки
                Dim arrCommentsSub() As String 'массив 
                Dim strVariables As String 'переменные
                Dim varTitle As String ' Заголовок процедуры
                Dim varProcedureSub As String 'текст самой тестируемой процедуры
                Dim varTest As String 'зашитый код для тестера
                Dim variables As ArrayList 'Массив переменных
                Dim result As Exception 'ссылка на возможное исключение
                Try
                    varTitle = GetProcedureDescription(input)
                    arrCommentsSub = varTitle.Split(ControlChars.Cr)
                    varTitle = arrCommentsSub(0) 'Получаю первую строку комментария <Summary</summary>

                    ' For "Function Add(ByVal a As Integer, ByVal b As Integer)", strVariables
                    ' becomes "a, b". input becomes "'Dim a As Integer = Nothing" and "'Dim b As
                    ' Integer = Nothing", one per line.
                    strVariables = GetVariables(input, variables)
                    ' By this point input holds only the commented Dim lines from GetVariables, so
                    ' the test body declares the parameters instead of repeating the procedure.
                    varProcedureSub = input

                    Dim testName As String = GetProcedureName(inputBack)
                    ' Every line of the stub is commented out, so the generated file compiles
                    ' until the tester removes the apostrophes. The closing "#End Region" pairs
                    ' with the "#Region" prepended at the end of this method.
                    varTest = "'<Test()> Public Sub " & testName & "Test()" & vbCrLf & _
                            "'Console.WriteLine(vbTab & """ & testName & "Test - Начало - " & varTitle & """)" & vbCrLf & _
                             varProcedureSub + vbNewLine + _
                            "'Assert.AreEqual(" & testName & "(" & strVariables & "), Ваш Объект)" & vbCrLf & _
                            "    'Console.WriteLine(vbTab & """ & testName & " - 1 точка пройдена"")" & Environment.NewLine & _
                            "    'Console.WriteLine(vbTab & """ & testName & " - 2 точка пройдена"")" & Environment.NewLine & _
                            "    'Console.WriteLine(vbTab & """ & testName & " - 3 точка пройдена"")" & Environment.NewLine & _
                            "    'Console.WriteLine(vbTab & """ & testName & " - Конец "")" & vbCrLf & _
                            "'End Sub" & vbNewLine & _
                            "#End Region"

                    arrComments = StringToArray(inputBack, vbCrLf, "")
                    inputBack = ""
                    For sCountMax = 0 To arrComments.GetUpperBound(0)
                        ' Any line without "'''" gets a "''' " prefix, so the procedure source
                        ' sits above the test as comment text. Lines that already hold "'''"
                        ' anywhere are left alone.
                        If arrComments(sCountMax).IndexOf("'''") = -1 Then arrComments(sCountMax) = "''' " & arrComments(sCountMax)
                        inputBack = inputBack & arrComments(sCountMax) & vbCrLf
                    Next sCountMax

                    Debug.WriteLine("#Region """ & testName & "Test " & GetProcedureDescription(inputBack) & """" & vbCrLf & inputBack + varTest)
                    ' The region title is the test name plus the summary read back from the
                    ' commented copy, for example "AddTest Adds two numbers".
                    inputBack = "#Region """ & testName & "Test " & GetProcedureDescription(inputBack) & """" & vbCrLf & inputBack + varTest
                Catch result
                    Throw New Exception( _
                            "Ошибка в CreateProcedureTest (По входному тексту процедуры строю процедуру тестирования)" & vbCrLf & _
                            "данные в момент ошибки" & vbCrLf & _
                            "input(Строка описания процедуры и объявление самой процедуры) = " + input.ToString() + vbCrLf + vbCrLf + vbCrLf + _
                            Common.Logger.FixIt.ErrorDetails(result) _
                    )
                End Try
            Finally

            End Try
            Return inputBack
        End Function

        ''' <summary>
        ''' Получить список переменных из описания процедуры 
        ''' и обрашаю текст возвращая закомментированное описание переменных
        ''' </summary>
        ''' <param name='input'> Исходный текст процедуры VB.NET  </param>
        ''' <param name='variables'> Переменные передаваемые если необходимо Optional  </param>
        ''' <returns>Возвращает строку переменных через запятую</returns>
        Public Shared Function GetVariables(ByRef input As String, Optional ByRef variables As ArrayList = Nothing) As String

            ' With no "(" in input, such as a field, enum or class line, there are no parameters:
            ' input is cleared and "" returned, as for an empty list below.
            Dim findBegin As Integer = input.IndexOf("(") 'Обрезаем ,только переменные
            If findBegin < 0 Then input = "" : Return ""
            input = input.Substring(findBegin)

            Dim r As New RegexExp.FindReplace(input)
            Dim result As Exception 'ссылка на возможное исключение
            Try
                Dim sp As ArrayList
                Dim s As Short
                Dim outputTrim As String
                Dim outputTrimShow As String
                Dim output() As String
                Try
                    Dim varOutput As String
                    ' A parameter starts at ByVal, ByRef, the opening parenthesis or a lone "e".
                    ' It ends at the first comma, line-continuation underscore or closing
                    ' parenthesis after "As".
                    varOutput = "(ByVal|ByRef|\(|\se\s).*?As\s.*?(,|_|\))"
                    sp = r.GetMatchArrayList(varOutput, False, RegexExp.FindReplace.regexExpOptions.CMWC, False)
                    ' With no parameters, input is cleared and variables is left as the caller
                    ' passed it, so a caller that passed Nothing still has Nothing.
                    If sp.Count = 0 Then
                        input = ""
                        Return ""
                    End If
                    outputTrim = ""
                    outputTrimShow = ""
                    For s = 0 To sp.Count - 1
                        ' A match that spans a line break is kept unchanged in the list and goes
                        ' into neither the Dim lines nor the returned names.
                        If CType(sp(s), String).IndexOf(Environment.NewLine) <> -1 Then
                            ''Nothing
                        Else
                            sp(s) = Regex.Replace(sp(s).Trim(" "c).Trim("("), "\b(Optional|ParamArray)\s", "").Replace("ByVal ", "").Replace("ByRef ", "").Trim(")")
                            ' After Optional, ParamArray, ByVal and ByRef are removed, the text must
                            ' read "name As Type"; "(ByVal a As Integer," becomes "a As Integer".
                            ' Fewer than three space-separated parts make output(2) throw, and the
                            ' error is wrapped below.
                            output = CType(sp(s), String).Split(" "c)
                            sp(s) = output(0) & " " & output(1) & " " & output(2).Trim(","c)
                            outputTrim = outputTrim & "'Dim " & sp(s) & " = Nothing" & ControlChars.CrLf
                            outputTrimShow = outputTrimShow & ", " & output(0)
                            ' The list entry is reduced to the bare name so callers can compare it
                            ' with names taken from param comments.
                            sp(s) = output(0)
                        End If

                    Next s
                    ' The ByRef input is overwritten here with the commented Dim lines, so callers
                    ' that still need the original text must copy it first.
                    input = outputTrim
                    variables = sp

                    ' Substring(2) drops the leading ", ". If every match spanned a line break the
                    ' string is empty, this throws, and the error is wrapped below.
                    Return outputTrimShow.Substring(2)
                Catch result
                    Throw New Exception( _
                            "Ошибка в CreateTests.GetVariables (Получить переменные из описания процедуры.)" & vbCrLf & _
                            "данные в момент ошибки" & vbCrLf & _
                            "input(Описание процедуры) = " + input.ToString() + vbCrLf & vbCrLf + vbCrLf + _
                            Common.Logger.FixIt.ErrorDetails(result) _
                    )
                End Try
            Finally
                r = Nothing
            End Try
        End Function


        ''' <summary>
        ''' Получить Имя Процедуры
        ''' </summary>
        ''' <param name='selectionText'>Текст для определения имени процедуры</param>
        ''' <param name='type'> 0 -is Function; 1 - is Property; 2 - var as; 3 - Enum type; 4 - Class Type; 5 - Namespace Type.</param>
        ''' <returns>Возвращает строку - имя процедуры</returns>
        ''' <remarks>
        ''' <para>Кстати есть манипуляции со строками, дефис, точки и высчитывается позиция. затем берется подстрока чтобы найти название функции.</para>
        ''' </remarks>
        Public Shared Function GetProcedureName(ByVal selectionText As String, Optional ByRef type As String = "") As String
            Dim splitFuncName() As String 'Важна короткий код. его и делим
            Dim varName As String

            Dim r As New RegexExp.FindReplace(selectionText)
            Dim result As Exception 'ссылка на возможное исключение
            ' The checks run in a fixed order: procedure, property, enum, variable, class,
            ' namespace. "\w*\sAs\s" also matches parameters and property declarations, so moving
            ' the variable check earlier would report functions and properties as variables.
            Try
                varName = r.GetOneMatch(ProcedureName, False, RegexExp.FindReplace.regexExpOptions.CMWC)
                If varName <> "" Then
                    splitFuncName = varName.Split(" "c) 'Разбиваю на составные части
                    ' type is set to the enum value as a string, "0" to "5". GetProcedureComments
                    ' compares against the same CStr values, so both sides must keep this form.
                    type = CStr(LanguageType.ltFunction)
                    ' The last space-separated token is the name, so "Public Shared Function Add"
                    ' gives "Add". The "Sub New" alternative yields "New", which
                    ' GetTestsProcedures skips.
                    Return splitFuncName(splitFuncName.GetUpperBound(0)).Trim 'Последний пробел
                Else
                End If
                varName = r.GetOneMatch(PropertyName, False, RegexExp.FindReplace.regexExpOptions.CMWC)
                If varName <> "" Then
                    splitFuncName = varName.Split(" "c) 'Разбиваю на составные части
                    type = CStr(LanguageType.ltProperty)
                    ' The match starts with whitespace, so " Property Count" splits into "",
                    ' "Property" and "Count", and the name is at index 2.
                    Return splitFuncName(2).Trim() 'Последний пробел
                Else
                End If

                varName = r.GetOneMatchByNumber(Enums, RegexExp.FindReplace.numberMatch.First, RegexExp.FindReplace.regexExpOptions.CMWC)
                If varName <> "" Then
                    splitFuncName = varName.Split(" "c) 'Разбиваю на составные части
                    type = CStr(LanguageType.ltEnum)
                    ' Enums also begins with one whitespace character. " Private Enum
                    ' LanguageType" splits into "", "Private", "Enum" and "LanguageType", so the
                    ' name is at index 3.
                    Return splitFuncName(3).Trim() 'Последний пробел
                Else
                End If
                varName = r.GetOneMatch("\w*\sAs\s", False, RegexExp.FindReplace.regexExpOptions.CMWC)
                If varName <> "" Then
                    splitFuncName = varName.Split(" "c) 'Разбиваю на составные части
                    type = CStr(LanguageType.ltVariable)
                    ' For "count As " the first token, "count", is the name.
                    Return splitFuncName(0).Trim() 'Последний пробел
                Else
                End If
                varName = r.GetOneMatch(ClassName, False, RegexExp.FindReplace.regexExpOptions.CMWC)
                If varName <> "" Then
                    splitFuncName = varName.Split(" "c) 'Разбиваю на составные части
                    type = CStr(LanguageType.ltClass)
                    Return splitFuncName(splitFuncName.GetUpperBound(0)).Trim 'Последний пробел
                Else
                End If

                varName = r.GetOneMatch(ClassNameSpace, False, RegexExp.FindReplace.regexExpOptions.CMWC)
                If varName <> "" Then
                    splitFuncName = varName.Split(" "c) 'Разбиваю на составные части
                    type = CStr(LanguageType.ltNameSpace)
                    Return splitFuncName(splitFuncName.GetUpperBound(0)).Trim 'Последний пробел
                Else
                End If

                ' When nothing matched, type keeps whatever value the caller passed in.
                Return varName 'Если в тексте не найдена функция вернуть исходную строку
            Catch result
                Throw New Exception( _
                        "Ошибка в CreateTests.GetProcedureName (Получить имя процедуры из переданного текста)" & vbCrLf & _
                        "данные в момент ошибки" & vbCrLf & _
                        "selectionText(Текст в котором ищем имя процедуры ) = " + selectionText.ToString() + vbCrLf & vbCrLf + vbCrLf + _
                        Common.Logger.FixIt.ErrorDetails(result) _
                )
            Finally
                r = Nothing
            End Try
        End Function


        ''' <summary>
        ''' Получить Описание и Summary
        ''' </summary>
        ''' <param name='input'>Блок описания процедуры</param>
        ''' <returns>Возвращает строку - только комментарий процедуры без тегов summary</returns>
        Public Shared Function GetProcedureDescription(ByVal input As String) As String
            Dim desription() As String
            Dim r As RegexExp.FindReplace
            Dim result As Exception 'ссылка на возможное исключение

            Try
                desription = StringToArray(input, vbCrLf, "")
                input = ArrayToString(desription, "")
                r = New RegexExp.FindReplace(input)
                GetProcedureDescription = r.GetOneMatch(Summary, False, RegexExp.FindReplace.regexExpOptions.CMSWC)
                GetProcedureDescription = GetProcedureDescription.Replace("<summary>", "").Replace("</summary>", "").Replace("'''", "").Trim
                r = Nothing
            Catch result
                Throw New Exception( _
                        "Ошибка в CreateTests.GetProcedureName (Получить описание процедуры из блока комментария к процедуре)" & vbCrLf & _
                        "данные в момент ошибки" & vbCrLf & _
                        "input(Блок описания процедуры) = " + input.ToString() + vbCrLf + vbCrLf + _
                        Common.Logger.FixIt.ErrorDetails(result) _
                )
            Finally

            End Try

        End Function

        ''' <summary>
        ''' Вернуть отсутствующие тесты.
        ''' </summary>
        ''' <param name='input'>Блок описания процедуры теста</param>
        ''' <returns>Возвращает блок отустствующих тестов.</returns>
        Public Shared Function GetMissingTests(ByVal input As String, ByVal arrTests As ArrayList) As String
            Dim lngInput As Short    'счетчик
            Dim varInput As String   'вхождение в массив
            Dim arrInput As ArrayList 'входные данные
            Dim bolIsFound As Boolean
            Dim lngTest As Short    'счетчик
            Dim varReturnedValue As String
            Dim r As New RegexExp.FindReplace(input)
            Dim result As Exception 'ссылка на возможное исключение
            Try
                ' This collects test headers such as "<Test()> Public Sub AddTest()", plus the
                ' SetUp and TearDown attribute lines up to their carriage return.
                arrInput = r.GetMatchArrayList("<Test\(\).*?Public\sSub\s.*?\)|<SetUp..>.*?\r|<TearDown..>.*?\r", False, RegexExp.FindReplace.regexExpOptions.CMSWC, False)
                For lngInput = 0 To arrInput.Count - 1
                    varInput = arrInput(lngInput)
                    ' Each header is reduced to its procedure name, such as "AddTest" or
                    ' "SetUpTest", for comparison with methodName & "Test".
                    arrInput(lngInput) = GetProcedureName(varInput)
                Next lngInput
                varReturnedValue = ""
                For lngTest = 0 To arrTests.Count - 1
                    bolIsFound = False
                    'ищу название процедуры в массиве
                    For lngInput = 0 To arrInput.Count - 1
                        ' arrTests items are read through late binding, so they must expose
                        ' methodName and methodTest, as the list from GetTestsProcedures does.
                        If arrTests(lngTest).methodName & "Test" = arrInput(lngInput) Then
                            bolIsFound = True
                            Exit For
                        End If
                    Next lngInput
                    ' Вхождения процедуры не найдены ее имя есть, значит сохраняю текст процедуры
                    If bolIsFound = False Then
                        ' Missing blocks come out in arrTests order, each followed by a blank
                        ' line. An empty string means every test is present.
                        varReturnedValue = varReturnedValue & arrTests(lngTest).methodTest & vbCrLf & vbCrLf
                    End If
                Next
                Return varReturnedValue
            Catch result
                Throw New Exception( _
                        "Ошибка в CreateTests.GetMissingTests (Получаю текст тестовой программы, для которой необходимо вставить отсутсвующие тесты.)" & vbCrLf & _
                        "данные в момент ошибки" & vbCrLf & _
                        "input(Исходный текст тестовой программы на VB.NET) = " + input.ToString() + vbCrLf & vbCrLf + vbCrLf + _
                        Common.Logger.FixIt.ErrorDetails(result) _
                )
            End Try
        End Function


        ''' <summary>
        ''' Начиная от указанного find до конца строки, причем этот find последний из всез возможный find в строке.
        ''' </summary>
        ''' <param name='input'> Строка для выделения подстроки </param>
        ''' <param name='find'> Что ищем </param>
        ''' <param name="separator"> разделитель строк</param>
        ''' <param name="countToUp"> сколько строк выше (в пределах функции) включать </param>
        ''' <returns>Возвращает подстроку минимально возможных размеров</returns>
        ''' <remarks>
        ''' <para> если строка не найдена возвращает - Nothing </para>
        ''' </remarks>
        Public Shared Function GetLastSubstring(ByVal input As String, ByVal find As String, Optional ByVal separator As String = ControlChars.CrLf, Optional ByVal countToUp As Short = 0) As String
            Dim arrComments() As String 'массив для разбития строки
            Dim sCount As Short 'счетчик
            Dim i As Short
            Dim varInput As String
            ' The method returns Nothing, not "", when find cannot occur, so callers must check
            ' the result before calling string methods on it.
            If input.Length < find.Length Then Return Nothing
            If input.IndexOf(find) = -1 Then Return Nothing

            varInput = ""
            arrComments = StringToArray(input, separator, "")
            Try
                ' Walking backwards means the first line found holding find is the last such line
                ' in the text. With lines A, S, B, S, C, find S and countToUp 1, the result is B,
                ' S and C, each followed by vbCrLf.
                For sCount = arrComments.GetUpperBound(0) To 0 Step -1 'идем с конца в начало
                    If arrComments(sCount).IndexOf(find) = -1 Then
                        ' Lines are rejoined with vbCrLf whatever separator was used to split
                        ' them, and the result ends with vbCrLf.
                        varInput = arrComments(sCount) & vbCrLf & varInput
                    Else
                        varInput = arrComments(sCount) & vbCrLf + varInput  'найдена последняя строка с искомым выражением

                        For i = 1 To countToUp
                            ' The walk stops at the first line of the text when fewer than
                            ' countToUp lines lie above the match.
                            If (i > sCount) Then Exit For
                            varInput = arrComments(sCount - i) & vbCrLf & varInput
                        Next i
                        Exit For
                    End If
                Next sCount
            Catch result As Exception
                Throw New Exception( _
                          "Ошибка в CreateTests.GetMinSubstring (Из строки выделяю подстроку, начиная от указанного find до конца строки, причем этот find последний из всез возможный find в строке.)" & vbCrLf & _
                          "данные в момент ошибки" & vbCrLf & _
                          "input(Строка для выделения подстроки) = " + input.ToString() + vbCrLf & _
                          "find(Что ищем) = " + find.ToString() + vbCrLf & vbCrLf + vbCrLf + _
                          Common.Logger.FixIt.ErrorDetails(result) _
                      )
            End Try

            Return varInput
        End Function
        ''' <summary>
        ''' Возвращаем строку комментариев процедуры (ProcedureComment)
        ''' </summary>
        ''' <param name="selectedText"> Текст уже со всеми переменным </param>
        ''' <returns>Возвращает строку комментариев, которые нужно вставлять на файл</returns>
        ''' <remarks>
        ''' <para>Развединим только комментарии к процедурам</para>
        ''' </remarks>
        Public Shared Function GetProcedureComments(ByVal selectedText As String) As String
            ' The list is created up front because GetVariables leaves it untouched when it finds
            ' no parameters. An empty list then gives a comment block with no param lines.
            Dim arrProperties As New ArrayList
            Dim varType As String = ""
            Dim varProcedureComment As String = ""
            Dim varProcedureName As String
            ' This is a Byte counter, so more than 256 parameters overflow; the Catch below wraps
            ' the OverflowException.
            Dim i As Byte

            Try
                'Я Получаю имя процедуры и по нему выделяю тип процедуры
                varProcedureName = GetProcedureName(selectedText, varType)
                Select Case varType
                        '-------------------------------------------------------------------------------
                    Case CStr(LanguageType.ltFunction) 'if is Function: %Function_name% (
                        'Получить аргументы из Текста или процедуры!!
                        GetVariables(selectedText, arrProperties)
                        varProcedureComment = varProcedureComment & "#Region  "" " & varProcedureName & " (_)"""
                        varProcedureComment = varProcedureComment & Environment.NewLine & CommentHeader & Environment.NewLine '***
                        varProcedureComment = varProcedureComment & CommentSummary & Environment.NewLine
                        If arrProperties.Count <> 0 Then
                            For i = 0 To arrProperties.Count - 1
                                ' Each parameter fills the placeholder, so "a" gives "''' <param
                                ' name='a'> Description_missing </param>".
                                varProcedureComment = varProcedureComment & CommentParam.Replace("</PARAM/>", arrProperties(i)) & Environment.NewLine
                            Next
                        End If
                        varProcedureComment = varProcedureComment & CommentReturn & Environment.NewLine
                        varProcedureComment = varProcedureComment & CommentRemarks & Environment.NewLine
                        varProcedureComment = varProcedureComment & CommentDeveloper & Environment.NewLine
                        ' The history entry is stamped with the current Windows user name and the
                        ' local date and time, so two runs never produce the same text.
                        varProcedureComment = varProcedureComment & _
                            CommentHistory.Replace("</HISTORY/>", "[" & Environment.UserName & "] " & Date.Now.ToLongDateString & " " & Date.Now.ToLongTimeString) & Environment.NewLine
                        varProcedureComment = varProcedureComment & CommentHeader
                        '-----------------------------------------------------------------------
                    Case CStr(LanguageType.ltProperty) 'if is Property:   %Property_name% As
                        ' Properties and variables get a single summary line, with no params or
                        ' history.
                        varProcedureComment = CommentSummary
                        '-----------------------------------------------------------------------
                    Case CStr(LanguageType.ltVariable) 'if is Variable:  Dim 
                        varProcedureComment = CommentSummary
                        '-----------------------------------------------------------------------
                    Case CStr(LanguageType.ltEnum) 'if is Enum:     %Enum_name%
                        varProcedureComment = CommentSummaryEnum
                        '-----------------------------------------------------------------------
                    Case CStr(LanguageType.ltClass) 'if is class:     %Class Name%
                        varProcedureComment = varProcedureComment & CommentSummary & Environment.NewLine
                        varProcedureComment = varProcedureComment & CommentRemarksClass & Environment.NewLine
                        varProcedureComment = varProcedureComment & CommentDeveloper & Environment.NewLine
                        varProcedureComment = varProcedureComment & _
                                CommentHistory.Replace("</HISTORY/>", "[" & Environment.UserName & "] " & Date.Now.ToLongDateString & " " & Date.Now.ToLongTimeString)
                        '-----------------------------------------------------------------------
                    Case CStr(LanguageType.ltNameSpace)
                        ' A namespace gets the file header, remarks and devdoc lines, followed by
                        ' a blank line.
                        varProcedureComment = varProcedureComment & CommentFile & Environment.NewLine
                        varProcedureComment = varProcedureComment & CommentRemarks & Environment.NewLine
                        varProcedureComment = varProcedureComment & CommentDeveloper & Environment.NewLine & Environment.NewLine
                        '-----------------------------------------------------------------------
                    Case Nothing
                        varProcedureComment = CommentSummary
                End Select
            Catch result As Exception
                Throw New Exception( _
                        "Ошибка в CreateTests.GetProcedureComments (Построение блока комментариев к выбранной процедуре.)" & vbCrLf & _
                        "данные в момент ошибки" & vbCrLf & _
                        "selectedText(Текст включающий процедуру с переменными) = " + selectedText.ToString() + vbCrLf & vbCrLf + vbCrLf + _
                        Common.Logger.FixIt.ErrorDetails(result) _
                )
            End Try
            Return varProcedureComment
        End Function



        ''' <summary>
        ''' Структура Параметров о процедуре для работы с ней
        ''' </summary>
        Public Structure ProcedureInfo
            'Начало Поля имя процедуры и ее блока   
            ''' <summary> Основное namespace </summary>
            Public RootNameSpace As String
            ''' <summary> ЧАСТЬ Namespace </summary>
            Public ClassNameSpace As String
            ''' <summary> Имя класса в котором содержится процедура </summary>
            Public ClassName As String
            ''' <summary> Имя объединенного namespace и класса </summary>
            Public ClassNameSpaceFull As String
            ''' <summary> Текст имени процедуры </summary>
            Public ProcedureName As String
            ''' <summary> Переменные процедуры </summary>
            Public VariablesList As String
            ''' <summary> Переменные процедуры </summary>
            Public VariablesList1 As String
            ''' <summary> Массив параметров которые есть в комментариях и в программе </summary>
            Public VariablesArray As ArrayList
            ''' <summary> Поле блок комментариев Summary  </summary>
            Public Summary As String
            ''' <summary> Поле блок комментариев Summary первая строка  </summary>
            Public SummaryFirstLine As String
            ''' <summary> Поле блок комментариев Remarks  </summary>
            Public Remarks As String
            ''' <summary> у переменной или процедуры отсутствует блок комментария! </summary>
            Public ProcedureComment As String
            ''' <summary> Поле блок комментариев Region Имя процедуры  </summary>
            Public ProcedureRegion As String
            ''' <summary> Тип процедуры 0 - функция; 1- свойство </summary>
            Public ProcedureType As String
            ''' <summary> Образец комментария diffrent</summary>
            Public IsCommentValid As Boolean
            ''' <summary> Короткое имя контрола </summary>
            Public ShortName As String
            ''' <summary> Действие над контролом </summary>
            Public ActionName As String
            ''' <summary> Короткое имя контрола </summary>
            Public ControlName As String

        End Structure

        ''' <summary>
        ''' Получить данные о выбранной процедуре
        ''' </summary>
        ''' <param name='selectedText'> Выделенный текст процедуры </param>
        ''' <param name='fileName'> Файл в котором содержится выбраный текст </param>
        ''' <param name='projectFile'> файл проекта в котором содержится выбранный файл </param>
        ''' <returns>Структура Helper.ProcedureInfo</returns>
        ''' <remarks>
        ''' <para>Добавил namespace для разглашение цельности</para>
        ''' </remarks>
        Public Shared Function GetAllProcedureInfo(ByVal selectedText As String, ByVal fileName As String, ByVal projectFile As String) As ProcedureInfo
            ' Fields not set below keep their defaults. VariablesArray stays Nothing when the
            ' procedure has no parameters, and IsCommentValid stays False unless the check at the
            ' end proves the comment matches.
            Dim info As New ProcedureInfo
            'Начало Поля имя процедуры и ее блока 

            'Beginning posture and name blocks of that procedure
            Dim r As New RegexExp.FindReplace(Common.IO.FilesAndDir.FileToString(projectFile, "", ""))
            Try
#Region ":::Найти NameSpace из файла проекта (находим общий namespace Корневой)"
                info.RootNameSpace = r.GetOneMatchByNumber("<RootNamespace>.*?</RootNamespace>", RegexExp.FindReplace.numberMatch.First, RegexExp.FindReplace.regexExpOptions.CMSWC)
                ' "<RootNamespace>App</RootNamespace>" loses both "RootNamespace>" parts, leaving
                ' "<App</". Removing the spaces, "<" and "/" then gives "App".
                info.RootNameSpace = info.RootNameSpace.Replace("RootNamespace>", "").Replace(" ", "").Replace("<", "").Replace("/", "").Replace(vbCrLf, "")
#End Region


#Region ":::Найти NameSpace из файла класса  (ищем только namespace класса)"
                r.TextToParse = Common.IO.FilesAndDir.FileToString(fileName, "", "")
                info.ClassNameSpace = r.GetOneMatchByNumber(ClassNameSpace, RegexExp.FindReplace.numberMatch.First, RegexExp.FindReplace.regexExpOptions.CMSWC)
                If info.ClassNameSpace <> "" Then
                    Dim output() As String = info.ClassNameSpace.Trim.Split(" "c)
                    info.ClassNameSpace = output(1).Trim
                End If

                ' Root "App" and class namespace "Tools.Text" give "App.Tools.Text". With a root
                ' namespace but no namespace in the class file, the result is "App." with a
                ' trailing dot.
                If info.RootNameSpace.Length = 0 Then
                    info.ClassNameSpaceFull = info.ClassNameSpace
                Else
                    info.ClassNameSpaceFull = info.RootNameSpace & "." & info.ClassNameSpace
                End If
#End Region


#Region ":::Найти Class файл class.vb (ищем только Класс)"

                info.ClassName = r.GetOneMatchByNumber(ClassName, RegexExp.FindReplace.numberMatch.First, RegexExp.FindReplace.regexExpOptions.CMWC)
                Dim outputClass() As String = info.ClassName.Split(" "c)
                info.ClassName = outputClass(outputClass.GetUpperBound(0)).Replace(ControlChars.Cr, "").Replace(ChrW(19), "")


#End Region

#Region ":::Получить имя процедуры "
                info.ProcedureName = GetProcedureName(selectedText, info.ProcedureType)
                ' Event handler names yield the control name, so "btnOk_Click" gives "btnOk".
                ' Names containing "_Load" are skipped, and IndexOf > 0 ignores a name that begins
                ' with an underscore.
                If info.ProcedureName.IndexOf("_") > 0 AndAlso info.ProcedureName.IndexOf("_Load") = -1 Then
                    info.ControlName = info.ProcedureName.Substring(0, info.ProcedureName.IndexOf("_"))
                End If
                ' The prefix is read from the whole procedure name, so "btnOk_Click" gives "btn"
                ' and then the button action text.
                info.ShortName = GetControlShortName(info.ProcedureName)
                info.ActionName = GetActionName(info.ShortName)
#End Region

#Region ":::Получить Переменные процедуры "
                ' This reset must come before the Summary and Remarks lookups, which read r.
                r.TextToParse = selectedText
                ' This copy is made first because GetVariables overwrites its ByRef argument.
                ' After the call VariablesList holds the returned names, such as "a, b", and
                ' selectedText is unchanged.
                info.VariablesList = selectedText
                info.VariablesList = GetVariables(info.VariablesList, info.VariablesArray)
#End Region


#Region ":::Получить Смысл комментария блок Summary (самом процедуры) "
                info.Summary = r.GetOneMatchByNumber(Summary, RegexExp.FindReplace.numberMatch.First, RegexExp.FindReplace.regexExpOptions.CMSWC)
                info.Summary = info.Summary.Replace("<summary>", "")
                info.Summary = info.Summary.Replace("</summary>", "")
                info.Summary = info.Summary.Trim

                Dim outputSummary() As String = info.Summary.Split(ControlChars.Cr)
                ' Only the text up to the first carriage return is kept, so a multi-line summary
                ' contributes just its first line.
                info.SummaryFirstLine = outputSummary(0)
#End Region

#Region ":::Получить Смысл комментария блок Remarks (самом процедуры)"
                info.Remarks = r.GetOneMatchByNumber(Remarks, RegexExp.FindReplace.numberMatch.First, RegexExp.FindReplace.regexExpOptions.CMSWC)
                info.Remarks = info.Remarks.Replace("</remarks>", "")
                ' Carriage returns are dropped and line feeds become spaces, turning the block
                ' into one line. The opening tag is then replaced by the "</remarks/>" marker.
                info.Remarks = info.Remarks.Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, " ")
                info.Remarks = info.Remarks.Replace("<remarks>", "</remarks/>").Trim
#End Region

#Region ":::Получить Смысл комментария в любом месте любая фраза "
                ' Without a summary, a fresh comment template is built. With one, the parameter
                ' names in the param tags are checked against the signature.
                If selectedText.IndexOf("<summary>") < 0 Then
                    info.ProcedureComment = GetProcedureComments(selectedText)
                Else
                    Dim arrVariables As New ArrayList
                    info.VariablesList1 = GetVariablesFromComments(selectedText, arrVariables)

                    arrVariables.Sort()
                    If Not (info.VariablesArray Is Nothing) Then
                        info.VariablesArray.Sort()

                        ' IsCommentValid ends True only when both sorted lists have the same count
                        ' and every pair matches. A different count, or a signature with no
                        ' parameters, leaves it False.
                        If arrVariables.Count = info.VariablesArray.Count Then
                            Dim i As Short
                            For i = 0 To arrVariables.Count - 1
                                ' Items are compared as Object through late binding, which works
                                ' because both lists hold strings.
                                If arrVariables(i) <> info.VariablesArray(i) Then
                                    info.IsCommentValid = False
                                    Exit For
                                Else
                                    info.IsCommentValid = True
                                End If
                            Next
                        End If
                    End If

                End If
#End Region
                info.ProcedureRegion = Helper.Region
                Return info
            Catch result As Exception
                Throw New Exception( _
                        "Ошибка в Helper.GetAllProcedureInfo (Получить структуру параметров о выбранной процедуре)" & vbCrLf & _
                        "данные в момент ошибки" & vbCrLf & _
                        "selectedText(Выбранный текст) = " + selectedText.ToString() + vbCrLf & _
                        "fileName(Файл  в котором содержится выбраный текст) = " + fileName.ToString() + vbCrLf & _
                        "projectFile(Файл проекта в котором содержится fileName) = " + projectFile.ToString() + vbCrLf & vbCrLf + vbCrLf + _
                        Common.Logger.FixIt.ErrorDetails(result) _
                )
            End Try
        End Function

        ''' <summary>
        ''' Получить список переменных из блока комментария процедуры
        ''' </summary>
        ''' <param name='selectedText'> Блок комментариев процедуры </param>
        ''' <returns>Список переменных через запятую</returns>
        ''' <remarks>
        ''' <para>Разбираем входной текст процедуры Не комментарий но! весь текст с комментарием. тоесть не достаточно входного указания TextToParse свойства регулярного выражения менять необходимо</para>
        ''' </remarks>
        Public Shared Function GetVariablesFromComments(ByVal selectedText As String, ByRef arrVariables As ArrayList) As String

            arrVariables = New ArrayList 'Инициализирую массив
            Dim outputComment As String = ""
            Try
                Dim r As New RegexExp.FindReplace(selectedText)
                ' Params reads only single-quoted names such as name='a'. Param tags written with
                ' double quotes are not matched and are missing from the list.
                Dim m As Match = r.GetMatchObject(Params, False, RegexExp.FindReplace.regexExpOptions.CMSWC)
                Dim i As Short = 0  'int16 = System.Int16
                Dim output() As String
                ' The only way out of both loops is Exit Try, taken when GetMatchGroups gives
                ' Nothing. If the inner loop reaches its limit, the outer loop resets i and starts
                ' again from index 0.
                Do While i >= 0
                    i = 1
                    Do
                        output = r.GetMatchGroups(m, i - 1)
                        If output Is Nothing Then Exit Try
                        If output(0) Is Nothing Then Exit Try

                        ' The event-handler parameters "sender" and "e" are left out of both the
                        ' list and the text.
                        If output(0) <> "sender" And output(0) <> "e" Then
                            arrVariables.Add(output(0))
                            ' For name "a" and description "first value" this builds the line
                            ' "a(first value) = " + a.ToString + vbcrlf + _, the form used in this
                            ' class's error messages.
                            outputComment = outputComment & """" & output(0) & "(" & output(1) & ") = "" + " & output(0) & ".ToString + vbcrlf + _" & vbCrLf
                            Debug.WriteLine(outputComment)
                        End If
                        i = i + 1
                    Loop While i <= 32576
                Loop
            Catch result As Exception
                Throw New Exception( _
                        "Ошибка в Helper.GetVariablesFromComments (Получить список переменых из блока комментария)" & vbCrLf & _
                        "данные в момент ошибки" & vbCrLf & _
                        "selectedText(Текс с боком комментария) = " + selectedText.ToString() + vbCrLf & _
                        "arrVariables(Возвращаю массив переменных процедуры ) = " + arrVariables.ToString() + vbCrLf & vbCrLf + vbCrLf + _
                        Common.Logger.FixIt.ErrorDetails(result) _
                )
            End Try
            Return outputComment
        End Function

        ''' <summary>
        ''' Получить префикс контрола Short Name
        ''' </summary>
        ''' <param name="line"> строка </param>
        ''' <returns>Возвращает строку Префикс контрола </returns>
        Public Shared Function GetControlShortName(ByVal line As String) As String
            Dim control As Boolean = False
            Dim returnValue As String = ""
            ' Three-letter prefixes are tried first, so "btnOk_Click" gives "btn".
            If line.Length >= 3 Then
                returnValue = line.Substring(0, 3)
                Select Case returnValue
                    Case "btn", "cmd", "Btn", "Mnu", "mnu"
                        control = True
                    Case "cmb"
                        control = True
                    Case "lst"
                        control = True
                    Case "chk"
                        control = True
                    Case "txt"
                        control = True
                    Case "grp"
                        control = True
                    Case "spl"
                        control = True
                    Case "lbl"
                        control = True
                    Case "pnl"
                        control = True
                    Case "dtp"
                        control = True
                    Case Else
                        returnValue = ""
                End Select
            End If
            ' Two-letter prefixes are tried only when no three-letter prefix matched, so "lvItems"
            ' gives "lv". Anything else gives "".
            If control = False And line.Length >= 2 Then
                returnValue = line.Substring(0, 2)
                Select Case returnValue
                    Case "lv", "lw", "tv", "tp", "TT", "pb"
                    Case Else
                        returnValue = ""
                End Select
            End If
            Return returnValue
        End Function
        ''' <summary>
        ''' Получить действие над контролом по его префиксу
        ''' </summary>
        ''' <param name="shortName"> строка </param>
        ''' <returns>Возвращает Действие над контролом </returns>
        Public Shared Function GetActionName(ByVal shortName As String) As String

            ' Prefixes that GetControlShortName accepts but that have no case here, such as "Btn",
            ' "lbl" or "tv", give "".
            Select Case shortName
                Case "btn", "cmd" : Return "[Кнопка"
                Case "Mnu", "mnu" : Return "[Меню"
                Case "cmb" : Return "[Окно прокрутки"
                Case "lst" : Return "[Список выбора"
                Case "lv" : Return "[Таблица выбора"
                Case "tp" : Return "[Закладка"
                Case "chk" : Return "[Флаг"
                Case "txt" : Return "[Текстовое поле"
                Case "grp" : Return "[Групповой блок"
            End Select
            Return "" 'Не определенный тип контрола
        End Function

        ''' <summary>
        ''' Выполнить замену строки или файла с регулярным выражением
        ''' </summary>
        ''' <param name='fileName '>Имя файла</param>
        ''' <param name='regex'> Текст c регулярным выражением Function -это исходный текст для поиска.</param>
        ''' <param name='controlName '>Контрол </param>
        ''' <param name='controlText '>Смысл контрола (строковый идентификатор К примеру btnOk - КНОПКА_ДОБАВИТЬ)</param>
        ''' <returns>Возвращает True если файл записан</returns>
        Public Shared Function WriteToStrings(ByVal fileName As String, ByVal regex As String, ByVal controlName As String, ByVal controlText As String) As Boolean
            Dim outputText As String = ""
            Dim r As New RegexExp.FindReplace(Common.IO.FilesAndDir.FileToString(fileName, "", ""))
            ' An empty result means the control has no declaration yet, so one is added at the end
            ' of the file.
            Dim findValue As String = r.GetOneMatch(regex, False, RegexExp.FindReplace.regexExpOptions.CMWC)
            ' The members of a Module are shared already and cannot be declared Shared.
            Dim member As String = If(r.GetOneMatch("^\s*End\sModule\b", False, RegexExp.FindReplace.regexExpOptions.CMWC) = "", "    Friend Shared ", "    Friend ")
            If findValue = "" Then 'не нашел значит добавляю в конец
                If controlText Is Nothing Then
                    ' The new declaration takes the place of the closing "End Module" or "End
                    ' Class" line and is followed by the same closing line.
                    outputText = r.Replace("\bEnd\s(Module|Class).*", member & controlName & " As String = 'графическая кнопка или контрол без свойства Text" & vbCrLf & "End $1", False, RegexExp.FindReplace.regexExpOptions.CMWC)
                Else
                    outputText = r.Replace("\bEnd\s(Module|Class).*", member & controlName & " As String = """ & controlText & """" & vbCrLf & "End $1", False, RegexExp.FindReplace.regexExpOptions.CMWC)
                End If

                If outputText = "" Then
                    MsgBox("Ошибка при замене End\sModule.* на     Friend Shared " & controlName & " As String = """ & controlText & """" & vbCrLf & "End Class", MsgBoxStyle.Critical)
                    Return False 'the file is left as it was
                End If
                Common.IO.FilesAndDir.WriteFile(fileName, outputText, "") 'Самая последняя строка End Module меняю как нужно мне.
            Else
                If controlText Is Nothing Then
                Else
                    ' When controlText is Nothing, outputText stays "", so the length check below
                    ' throws and the file is not written.
                    outputText = r.Replace(regex, member & controlName & " As String = """ & controlText & """" & vbCrLf, False, RegexExp.FindReplace.regexExpOptions.CMWC)
                End If
                If outputText Is Nothing Then Return False
                ' A replaced text under 120 characters counts as a failed replacement, and the
                ' exception stops the write.
                If outputText.Length < 120 Then
                    Throw New Exception("Ошибка при замене " & controlName & " на     Friend Shared " & controlName & " = """ & controlText & """" & vbCrLf & "End Classв файле - " & fileName)
                End If
                Common.IO.FilesAndDir.WriteFile(fileName, outputText, "") 'Самая последняя строка End Module меняю как нужно мне.
            End If
            r = Nothing
            ' True is returned whenever execution gets this far; False is returned when the file
            ' has no closing line to add before, or the replacement result is Nothing.
            Return True
        End Function

        ''' <summary>
        ''' Вставляет код в процедуру PrepareHelp
        ''' </summary>
        ''' <param name='regexFind'> Что ищем в процедуре PrepareHelp </param>
        ''' <param name='regexReplace'> На что меняем </param>
        ''' <param name='textToParse'> Текст для замены </param>
        ''' <param name='fileName'> Файл куда сохранять результаты </param>
        ''' <returns>Возвращает Функция возращает введеный текст</returns>
        Public Shared Function WriteToPrepareHelp(ByVal regexFind As String, ByVal regexReplace As String, _
                                             ByVal textToParse As String, ByVal fileName As String) As String

            Try
                Dim r As New RegexExp.FindReplace(textToParse)
                ' An empty result is taken as no match. The fallback then inserts regexReplace
                ' above the "End Sub 'prepareHelp" line, with the four dots matching any four
                ' characters in front of it, such as the indentation.
                Dim outputText As String = r.Replace(regexFind, regexReplace, False, RegexExp.FindReplace.regexExpOptions.CMWC)
                If outputText.Length = 0 Then
                    outputText = r.Replace("....End.Sub.'prepareHelp", regexReplace & vbCrLf & "    End Sub 'prepareHelp", False, RegexExp.FindReplace.regexExpOptions.CMWC)
                End If
                ' When neither pattern matched, the file is left untouched and "" is returned.
                If outputText.Length = 0 Then
                    MsgBox("не могу найти ....End.Sub.'prepareHelp", MsgBoxStyle.Critical)
                    Return ""
                Else
                    Common.IO.FilesAndDir.WriteFile(fileName, outputText, "")
                End If
                Return outputText
            Catch result As Exception
                Throw New Exception( _
                        "Ошибка в Helper.WriteToPrepareHelp (Записать в процедуру PrepareHelp ToolTip, FlatStyle и свойство TEXT контрола)" & vbCrLf & _
                        "данные в момент ошибки" & vbCrLf & _
                        "find(Что ищем в процедуре PrepareHelp) = " + regexFind.ToString() + _
                        " replace(На что меняем в процедуре PrepareHelp) = " + regexReplace.ToString() + _
                        " textToParse(Текст для замены) = " + textToParse.ToString() + _
                        " fileName(Файл куда сохранять результаты) = " + fileName.ToString() + " " + vbCrLf + _
                        Common.Logger.FixIt.ErrorDetails(result) _
                )
            End Try
        End Function

        ''' <summary>
        ''' Вставляет код в блок  #Region ControlDescription инфо о контроле и его TT
        ''' </summary>
        ''' <param name='regexFind'> Что ищем </param>
        ''' <param name='regexReplace'> На что меняем </param>
        ''' <param name='textToParse'> Текст для замены </param>
        ''' <param name='fileName'> Файл куда сохранять результаты </param>
        ''' <returns>Результаты всех выполнений</returns>
        Public Shared Function WriteToControlDescription(ByVal regexFind As String, ByVal regexReplace As String, _
                                             ByVal textToParse As String, ByVal fileName As String) As String
            Try
                Dim r As New RegexExp.FindReplace(textToParse)
                ' The first pattern uses the CMSWC options, while the fallback that inserts above
                ' "#End Region 'ControlDescription" uses CMWC.
                Dim outputText As String = r.Replace(regexFind, regexReplace, False, RegexExp.FindReplace.regexExpOptions.CMSWC)
                If outputText.Length = 0 Then
                    outputText = r.Replace("\#End.Region.'ControlDescription", regexReplace & vbCrLf & "#End Region 'ControlDescription", False, RegexExp.FindReplace.regexExpOptions.CMWC)
                End If
                If outputText.Length = 0 Then
                    MsgBox("не могу найти #End Region 'ControlDescription", MsgBoxStyle.Critical)
                    Return ""
                Else
                    Common.IO.FilesAndDir.WriteFile(fileName, outputText, "")
                End If
                Return outputText
            Catch result As Exception
                Throw New Exception( _
                        "Ошибка в Helper.WriteToControlDescription (Записать в блок #Region ControlDescription инфо о контроле и его TT)" & vbCrLf & _
                        "данные в момент ошибки" & vbCrLf & _
                        "find(Что ищем) = " + regexFind.ToString() + _
                        " replace(На что меняем) = " + regexReplace.ToString() + _
                        " textToParse(Текст для замены) = " + textToParse.ToString() + _
                        " fileName(Файл куда сохранять результаты) = " + fileName.ToString() + " " + _
                        Common.Logger.FixIt.ErrorDetails(result) _
                )
            End Try
        End Function

        ''' <summary>
        ''' Получить результаты тестирования в виде Кол-ва неудачных тестов.
        ''' </summary>
        ''' <param name='fileName'> Имя Xml файла с результатами тестирвоания от nunit-console </param>
        ''' <returns>Такие случаи:    -1 - нет входного файла,   кол-во неудачных тестов.</returns>
        ''' <remarks>
        ''' <para> Найти в файле "FileName" строку вниде failures = "номер неуспешных теста"</para>
        ''' </remarks>
        Public Shared Function GetTestResults(ByVal fileName As String) As Integer
            ' The pattern stops right after the digits, so the match ends with the count.
            Const reg As String = "<test-results.*?failures=""(\d+)"
            ' -1 means there is no input file; any other value is the failures count.
            If fileName Is Nothing OrElse Not File.Exists(fileName) Then Return -1
            Try
                Dim results As String
                Dim failuresPositionCount As Integer
                Dim r As New RegexExp.FindReplace(Common.IO.FilesAndDir.FileToString(fileName, "", ""))
                results = r.GetOneMatchByNumber(reg, RegexExp.FindReplace.numberMatch.First, RegexExp.FindReplace.regexExpOptions.CMSWC)
                failuresPositionCount = results.IndexOf("failures=")
                ' "failures= " is 10 characters, which is the length of "failures=" plus the
                ' opening quote. The substring therefore starts at the first digit: a match ending
                ' in failures="3 yields "3", and CInt gives 3.
                Return CInt(results.Substring(failuresPositionCount + ("failures= ").Length))
            Catch result As Exception
                Throw New Exception( _
                        "Ошибка в Helper.GetTestResults (По входному файлу от nunit-console результатов тестирования получаю кол-во неуспешных тестов)" & vbCrLf & _
                        "данные в момент ошибки" & vbCrLf & _
                        "fileName( Имя Xml файла с результатами тестирвоания от nunit-console ) = " + fileName.ToString() + vbCrLf & _
                        Common.Logger.FixIt.ErrorDetails(result) _
                )
            End Try
        End Function
#End Region

        ''' <summary>
        ''' Holds a procedure name and its test text. GetMissingTests reads these two fields by name
        ''' through late binding.
        ''' </summary>
        Private Structure testMethods
            Public methodName As String
            Public methodTest As String
        End Structure
    End Class

End Namespace
