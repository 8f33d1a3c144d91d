' Shared string, array and conversion helpers, with no fields, so no state carries between calls.
' The recursive Split and Trim pair is the core: GetArrayReplacements turns "a=b,c=d" text into a
' two-column table through Split, ReplaceUserInputByTableValue applies that table to a line, and
' StringToArray and CountSubstringInString are built on Split as well. Other members convert
' between String arrays, ArrayList, Hashtable and delimited strings, fill ComboBoxes from
' delimited lists or appSettings keys, and convert bytes, code-page shifts, Cyrillic
' transliteration, HTML escaping, date stamps and hex text. Most failures are rethrown as a new
' Exception carrying the inputs and FixIt.ErrorDetails(ex), with no InnerException set.
Imports System.Text
Imports SysaLix.Common.RegexExp
Imports SysaLix.Common.XML
Imports SysaLix.Common.IO
Imports SysaLix.Common.Logger
Imports System.IO


Namespace Helper
''' <summary>
''' Every member is Shared, so callers use Strings.Method directly and never need an instance.
''' </summary>
Public Class Strings


    ''' Строка пар соответствий
    ''' v1="1",v2="2"
    Public Structure arrayListPair
        ''' <summary>
        ''' One key and value pair. HashTableToArrayList fills these from Hashtable entries when the
        ''' caller asks for pairs, and each Add boxes a copy, so reusing one variable for every
        ''' entry is fine.
        ''' </summary>
        Dim key As String
        Dim value As String
    End Structure


    ''' Строка пар соответствий вида v1=1,v2=2  ---> [][] {{v1,1},{v2,2},...}
    '''
    Public Shared Function GetArrayReplacements(replacement As String, _
                                                Optional listSplitter As String = ",", _
                                                Optional listEqual As String = "=") As String(,)
        ' Seeded with one empty slot because Split starts its counter at -1 and its first ReDim
        ' Preserve writes index 0, replacing the seed.
        Dim arrSplit As String() = {""}
        Dim j As Integer
        Dim arrReplacement As String(,)
        Try
            ' Splits on listSplitter and strips spaces from both ends of each piece through Trim,
            ' so "v1=1, v2=2" gives "v1=1" and "v2=2". Split uses substring search, so a
            ' multi-character listSplitter works.
            Split(replacement, listSplitter, arrSplit, -1, " ")
            ' One row per piece. Column 0 receives the key and column 1 the value.
            ReDim arrReplacement(arrSplit.GetUpperBound(0), 1)
            For j = 0 To arrSplit.GetUpperBound(0)
                ' The key is the text before the first listEqual. A piece with no listEqual makes
                ' IndexOf return -1, so Substring(0, -1) throws and the Catch rewraps it.
                arrReplacement(j, 0) = arrSplit(j).Substring(0, arrSplit(j).IndexOf(listEqual))
                ' The +1 skips one character, so the value starts right after a one-character
                ' listEqual. For example, "v1=+10" gives key "v1" and value "+10", and "a=b=c"
                ' gives key "a" and value "b=c".
                arrReplacement(j, 1) = arrSplit(j).Substring(arrSplit(j).IndexOf(listEqual) + 1)
            Next
            Return arrReplacement
        Catch ex As Exception
            ' Rewraps the error with the replacement text for diagnosis. The original exception
            ' survives only through the text appended by FixIt.ErrorDetails.
            Throw New Exception("Ошибка в getArrayReplacements (замен преобразую в  массив замен вида 0,0 на 0,1 1,0 на 1,1 2,0 на 2,1)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "replacement(Строка пар замен вида а=b, c=d, qr=y  и  т.д.) = " & replacement.ToString & vbNewLine & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' Меняем в строке заготовки на конкретные значения из списка
    ''' строка>!v1!строка!v2!строка   plus    v1=+10 ,v2=-20  ---> строка>+10строка-20
    ''' 
    Public Shared Function ReplaceUserInputByTableValue(line As String, _
                                                        replacement As String, _
                                                        Optional splitter As String = ",", _
                                                        Optional equal As String = "=") As String

        ' An empty or Nothing replacement, or one with no splitter at all, returns line unchanged.
        ' So a single pair such as "v1=5", with no comma, is never applied.
        If replacement = "" OrElse replacement.IndexOf(splitter) = -1 Then Return line

        Dim arrReplacement As String(,)
        Dim j As Integer
        Try
            ' Builds the key and value table with the same separators, so spaces around each pair
            ' are already gone.
            arrReplacement = GetArrayReplacements(replacement, splitter, equal)
            For j = 0 To arrReplacement.GetUpperBound(0)
                ' Keys are replaced verbatim and in list order, and each pass sees the output of
                ' the earlier ones. With "v1=a,v10=b", the line "v10" becomes "a0", because "v1"
                ' is replaced first. Put any marker characters the template uses into the keys
                ' themselves.
                line = line.Replace(arrReplacement(j, 0), arrReplacement(j, 1))
            Next
            Return line
        Catch ex As Exception
            Throw New Exception("Ошибка в replaceUserInputByTableValue (Замена в строке значений из списка.)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "line(Строка в которой надо сделать замены) = " & line.ToString & vbNewLine & _
                                "replacement(Список пар замен) = " & replacement.ToString & vbNewLine & _
                                "splitter(Разделитель пар замен) = " & splitter.ToString & vbNewLine & _
                                "equal(Разделитель в паре, что на что менять) = " & equal.ToString & vbNewLine & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function


    ' в В6 не могут писать в сокет напрямую строку надо в массив чаров!
    ' преобразуем строку в массив байт
    ' buffer - строка
    Public Shared Function StringToBytes(buffer As String) As Byte()
        ' In Visual Basic, comparing a String to Nothing with = treats Nothing as "", so both
        ' empty and Nothing input return Nothing rather than an empty array.
        If buffer = Nothing OrElse buffer.Length = 0 Then Return Nothing
        ' Exactly one byte per character, so the result length equals buffer.Length.
        Dim bytes(buffer.Length - 1) As Byte
        Dim i As Integer
        Try
            For i = 0 To buffer.Length - 1
                ' Asc gives the character's code in the system ANSI code page. A code that does
                ' not fit in a Byte raises an overflow, which lands in the Catch.
                bytes(i) = Asc(buffer(i))
            Next
            Return bytes
        Catch ex As Exception
            Throw New Exception("Ошибка в StringToBytes (преобразую в массив байт.)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "buffer(Строка для преобразования) = " & buffer.ToString & vbNewLine & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' Опаратор   AddNumber(v1,-,v2)---> вычитает из v1 v2  (при v2 отрицательном втыкает минус)
    ''' Операторы +,-  Провероки на формат чисел, знаки всякие, и разные запитые делаем тут.
    ''' замена, увеличение на величину (делает замену V=V+45) 
    ''' 
    ''' (20.02.2009)
    ''' При необходимоти вычитания числа из числа надо ставить AddNumber(value,-,-15...)  
    ''' т.е. value = value - (-15) = value + 15 
    ''' 
    ''' 
    Public Shared Function AddNumber(ByRef value As String, operation As String, operand As String) As String
        Try
            ' value and operand are ByRef and ByVal, and both get "." swapped for the separator
            ' FilesAndDir.GetCurrentCultureInfo returns, before CDec parses them under the current
            ' culture. The caller's value variable is changed even when the operation is unknown
            ' or parsing fails.
            value = value.Replace(".", FilesAndDir.GetCurrentCultureInfo("CurrencyDecimalSeparator"))
            operand = operand.Replace(".", FilesAndDir.GetCurrentCultureInfo("CurrencyDecimalSeparator"))
            Select Case operation
                Case "+"
                    ' Decimal arithmetic, so there is no binary rounding. Under a culture with a
                    ' comma separator, "1.5" + "2" gives "3,5".
                    value = (CDec(value) + CDec(operand)).ToString
                Case "-"
                    ' A negative operand adds: "10" - "-15" gives "25", which is how callers
                    ' increase a value through the "-" operator.
                    value = (CDec(value) - CDec(operand)).ToString
                Case Else
                    ' An unknown operation is not an exception. It returns a message that starts
                    ' with "False", and the ByRef value is left in its separator-replaced form, so
                    ' callers must check the text.
                    Return "False, не могу выполнить операцию " & operation & " над " & value & " и " & operand
            End Select
            Return value.ToString
        Catch ex As Exception
            ' Non-numeric text fails in CDec and arrives here. Only FixIt.ErrorDetails(ex) is
            ' kept, without the input values.
            Throw New Exception(FixIt.ErrorDetails(ex))
        End Try
    End Function


#Region "Работа с файлами конфигурации"

    ''    объявление в файле 1=один, 2=два      Вытаскиваем в массив по ключу. по умолчпное разделитель "|"     1,2
    ''   Из файла appConfigFile через XMLAppSettings возвращаем по ключу key массив строк который разделен separator (стандартный "|")
    Public Shared Function FillArrayByKey(ByRef appConfigFile As String, key As String, Optional ByVal separator As String = "|") As String()
        ' The settings object is created before the Try, so a failure in its constructor reaches
        ' the caller unwrapped. The appConfigFile argument is not modified here despite being
        ' ByRef.
        Dim objConfig As New XML.AppSettings(appConfigFile, "appSettings")
        Try
            Dim value As String = objConfig.GetValue(key)
            ' Splits the raw setting on separator. With the default "|", a stored "1=one|2=two"
            ' gives two elements, and no trimming is done.
            Return value.Split(separator)
        Catch ex As Exception
            ' Only the message is kept, so the stack trace of the original error is lost.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''  Заполняем комбо готовым списком из файла конфигурации
    '' по умолчанию "|" разделитель
    ''Из файла appConfigFile по ключу key заполняем combo по разделителю лист
    Public Shared Function FillComboByKey(ByRef combo As ComboBox, ByRef appConfigFile As String, key As String, Optional separator As String = "|") As Boolean
        Dim objConfig As New XML.AppSettings(appConfigFile, "appSettings")
        Try
            ' All parsing and selection is delegated to FillCombo, whose True or False result is
            ' returned as is.
            Return FillCombo(combo, objConfig.GetValue(key), separator)
        Catch ex As Exception
            ' On failure, the error text is written back into the caller's appConfigFile variable,
            ' and the function falls through to its default return value, False.
            appConfigFile = FixIt.ErrorDetails(ex)
        End Try
    End Function

#End Region


    ''  Заполняем кобо по разделенной строке
    ''   Заполняем combo списком строк list которые разделены разделителем separator(стандартный "|")
    Public Shared Function FillCombo(ByRef combo As ComboBox, ByRef list As String, Optional separator As String = "|") As Boolean
        Dim i As Int16
        Dim arrSplit() As String
        ' Nothing or an empty list returns False before the combo is touched, so its old items
        ' stay.
        If list Is Nothing OrElse list = "" Then Return False
        Try
            ' Existing items are cleared first, so a failure later leaves the combo partly filled.
            combo.Items.Clear()
            arrSplit = list.Split(separator)
            ' The loop stops before the last element, which is not added as an item. Only the
            ' elements before it become items, each trimmed.
            For i = 0 To arrSplit.GetUpperBound(0) - 1
                combo.Items.Add(arrSplit(i).Trim)
            Next
            ' After the loop, i is the last index, so the last element is converted to a number
            ' and used as the selected index. "Red|Green|Blue|1" adds three items and selects
            ' "Green". A non-numeric or empty last element throws and lands in the Catch.
            combo.SelectedIndex = arrSplit(i)
            ' The ByRef list receives the selected item's text, "Green" in the example above, so
            ' the caller's string is replaced by the selection.
            list = combo.SelectedItem
            Return True
        Catch ex As Exception
            ' On failure, list still receives whatever is selected, possibly Nothing, and the
            ' function returns its default, False.
            list = combo.SelectedItem
        End Try
    End Function

    ''   Преобразуем строковый массив в Хеш таблицу, в которой Ключ это русское описание,
    ''   значение - ссответствующая ему команда
    ''   AddListToComboField= fatt fselect|ClDocDic OpenDictionary OpenTable
    ''   array - массив строк (out list) для выделения ключа и значения
    ''   hashTable = Хеш таблица заполняется парами
    ''   separator - делитель пары (по умолчанию |)
    ''   isSeparatorDelete - удалять ли делитель вместе с ключом (по умолчанию нет)
    ''   isToLowerOr = "tolower/toupper"
    Public Shared Function ArrayToHashTable(array() As String, _
                                            ByRef hashTable As Hashtable, _
                                            Optional separator As String = "|", _
                                            Optional isSeparatorDelete As Boolean = False, _
                                            Optional isToLowerOr As String = "") As Hashtable
        ' A Nothing table is replaced by a new one, which the ByRef parameter hands back to the
        ' caller. The same object is also the return value, so entries accumulate across calls
        ' that pass the same table.
        If hashTable Is Nothing Then hashTable = New Hashtable 'Значение по умолчанию
        ' i and posOfSepar are Int16, so arrays past 32767 elements, or separators beyond that
        ' position, overflow into the Catch.
        Dim i, posOfSepar As Int16
        Dim arrKey As String = String.Empty
        Dim arrValue As String = String.Empty
        Try
            For i = 0 To array.GetUpperBound(0)
                ' Nothing and empty elements are skipped and add no entry.
                If array(i) Is Nothing OrElse array(i) = "" Then Continue For 'Защита от пустых строк
                ' posOfSepar > 0 requires at least one character before the separator. A line that
                ' starts with the separator, or has none, takes the whole-line branch below.
                posOfSepar = array(i).IndexOf(separator, 0)
                If posOfSepar > 0 Then
                    ' Only "", "tolower" and "toupper" are matched, and the case change applies to
                    ' the key, never to the value.
                    Select Case isToLowerOr
                        Case Is = "" : arrKey = array(i).Substring(0, posOfSepar)
                        Case Is = "tolower" : arrKey = array(i).Substring(0, posOfSepar).ToLower
                        Case Is = "toupper" : arrKey = array(i).Substring(0, posOfSepar).ToUpper
                    End Select
                    ' Trim on the quote character strips quotes only at the very ends.
                    ' "Open|"Tab"" gives value Tab when isSeparatorDelete is True. When it is
                    ' False, the value starts with "|", so only the trailing quote goes and the
                    ' value is |"Tab.
                    If isSeparatorDelete Then : arrValue = array(i).Substring(posOfSepar + 1).Trim(""""c)
                    Else : arrValue = array(i).Substring(posOfSepar).Trim(""""c)
                    End If
                    ' The first line with a given key wins. Later duplicates are ignored silently
                    ' instead of raising the exception that Add would throw.
                    If Not hashTable.ContainsKey(arrKey) Then
                        hashTable.Add(arrKey, arrValue)
                    End If
                Else
                    Select Case isToLowerOr
                        Case Is = "" : arrKey = array(i)
                        Case Is = "tolower" : arrKey = array(i).ToLower
                        Case Is = "toupper" : arrKey = array(i).ToUpper
                    End Select
                    ' Without a separator, the key is the whole line and the value is the same
                    ' line with surrounding quotes removed.
                    arrValue = array(i).Trim(""""c)
                    If Not hashTable.ContainsKey(arrKey) Then
                        hashTable.Add(arrKey, arrValue)
                    End If
                End If
            Next
            Return hashTable
        Catch ex As Exception
            Throw New Exception(FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' <summary>
    ''' ArrayList overload: the same split, but with no case folding and no quote trimming. The
    ''' value always keeps its leading separator, and a line without a separator maps to itself.
    ''' </summary>
    Public Shared Function ArrayToHashTable(array As ArrayList, _
                                            ByRef hashTable As Hashtable, _
                                            Optional separator As String = "|") As Hashtable
        If hashTable Is Nothing Then hashTable = New Hashtable
        Dim i As Int32
        Dim posOfSepar As Short
        Dim arrKey As String
        Dim arrValue As String = ""
        Try
            For i = 0 To array.Count - 1
                If array(i) Is Nothing OrElse array(i) = "" Then Continue For
                posOfSepar = array(i).IndexOf(separator, 0)
                If posOfSepar > 0 Then
                    arrKey = array(i).Substring(0, posOfSepar)

                    ' The value keeps the separator: "a|b" gives key "a" and value "|b".
                    ' HashTableToArray with an empty separator turns this back into "a|b".
                    arrValue = array(i).Substring(posOfSepar)
                    If Not hashTable.ContainsKey(arrKey) Then
                        hashTable.Add(arrKey, arrValue)
                    End If
                Else
                    arrKey = array(i)
                    If Not hashTable.ContainsKey(arrKey) Then
                        ' Lines with no usable separator become self-mapped entries, so lookups by
                        ' the description return the description itself.
                        hashTable.Add(arrKey, arrKey)
                    End If
                End If
            Next
            Return hashTable
        Catch ex As Exception
            Throw New Exception(FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' массив строк преобразуем в массив строк
    Public Shared Function ArrayListToArray(arrList As ArrayList) As String()
        ' An empty list returns Nothing, not an empty array. Count is read before the Try, so a
        ' Nothing list fails unwrapped.
        If arrList.Count < 1 Then Return Nothing
        Dim arrString(arrList.Count - 1) As String
        Dim i As Int16
        Try
            For i = 0 To arrList.Count - 1
                ' Each element's ToString is stored. A Nothing element throws and lands in the
                ' Catch, and the Int16 index limits the list to 32767 items.
                arrString(i) = arrList(i).ToString
            Next
            Return arrString
        Catch ex As Exception
            Throw New Exception("Ошибка в Strings.ArrayListToArray (ArrayList преобразую в матрицу строк)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "arrList(Взодной ArrayList) = " & arrList.ToString & vbNewLine & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' удаляем все пустые и Nothing строки
    ''' isSort - возвращать ли отсортированый массив (отсортированые настройки нужны для правильного форматирования)
    Public Shared Function RemoveEmptyLinesFromArray(arrItems As String(), isSort As Boolean) As String()
        ' Nothing or empty input returns Nothing.
        If arrItems Is Nothing OrElse arrItems.Length = 0 Then Return Nothing
        ' Starts with one slot, so when every element is empty, the result is a one-element array
        ' holding Nothing rather than Nothing itself.
        Dim arrNewList(0) As String
        Dim i, j As Int16
        j = -1 'так как надо начинать с 0 и увеличение при первом попадании будет идти на 1, то начинаем с j=-1 
        Try
            For i = 0 To arrItems.GetUpperBound(0)
                If arrItems(i) IsNot Nothing AndAlso arrItems(i) <> "" Then
                    j = j + 1
                    ' The array grows by one kept slot for each non-empty element. The original
                    ' order is kept unless isSort is set.
                    ReDim Preserve arrNewList(j)
                    arrNewList(j) = arrItems(i)
                End If
            Next
            ' Array.Sort uses the default culture-sensitive string comparer and sorts the new
            ' array, not arrItems.
            If isSort Then Array.Sort(arrNewList)
            Return arrNewList
        Catch ex As Exception
            Throw New Exception("Ошибка в Strings.RemoveEmptyLinesFromArray (масива удаляем все пустые и Nothing строки)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "arrItems()( Массив строк )  isSort( При TRUE возвращаем отсортированный массив ) = " & isSort.ToString & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''   hashTable - хеш таблицу преобразуем в строковый массив (при разделителе "?" - только ключи)
    Public Shared Function HashTableToArray(hashTable As Hashtable, Optional separator As String = "") As String()
        ' Sized from Count before the Try, so a Nothing table fails unwrapped.
        Dim arrStrings(hashTable.Count - 1) As String
        Dim i As Int16 = 0
        ' Entries come out in the Hashtable's internal order, not the order in which they were
        ' added.
        Dim vEnum As IDictionaryEnumerator = hashTable.GetEnumerator()
        Try
            While vEnum.MoveNext
                ' "?" is a flag meaning keys only. Any other separator, including the default "",
                ' is placed between key and value.
                If separator = "?" Then
                    arrStrings(i) = vEnum.Key
                Else
                    ' Late-bound + on the key and value objects concatenates when both are
                    ' strings. Key "a" with value "|b" and the default separator gives "a|b".
                    arrStrings(i) = vEnum.Key + separator + vEnum.Value
                End If
                i = i + 1
            End While
            Return arrStrings
        Catch ex As Exception
            Throw New Exception(FixIt.ErrorDetails(ex))
        End Try
    End Function


    '   hashTable - хеш таблицу преобразуем в массив строк arrayListPair
    '   представляющих собой пару key - value
    '   isValuePresent - при True - формируем пару (если же только ключи, то 
    '   при отладки и тестировании результирующей формы проверяем только ключи) 
    '    ArrayList с описанием-командой в паре, или только с описанием.
    '
    Public Shared Function HashTableToArrayList(hashTable As Hashtable, Optional isValuePresent As Boolean = False) As ArrayList
        Dim alHashTable As New ArrayList
        ' A single structure variable is reused, and each Add stores a boxed copy, so earlier
        ' entries keep their own key and value.
        Dim vPair As arrayListPair
        Dim vEnum As IDictionaryEnumerator = hashTable.GetEnumerator()
        Try
            While vEnum.MoveNext
                ' Entries whose key text is empty are left out of the list.
                If vEnum.Key.ToString = "" Then Continue While
                vPair.key = vEnum.Key
                vPair.value = vEnum.Value
                ' isValuePresent selects whether arrayListPair structures or bare keys are stored.
                ' Callers must cast the items back to the matching type.
                If isValuePresent Then
                    alHashTable.Add(vPair) 'Если в паре
                Else
                    alHashTable.Add(vEnum.Key) 'Если только ключ
                End If
            End While
            Return alHashTable
        Catch ex As Exception
            Throw New Exception("Ошибка в Strings.HashTableToArrayList (hashTable преобразуем в массив строк.)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "hashTable(HashTable) = " & hashTable.ToString & vbNewLine & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' <param name="arrList"></param>
    ''' <param name="list">sales,store,inventory, сб=Продажи,руб=ден_доход,</param>
    ''' <param name="addString"></param>
    ''' <returns></returns>
    ''' <remarks>Сортируем массив в порядке, указаном в list</remarks>
    Public Shared Function SortByList(arrList() As String, _
                                      list() As String, _
                                      Optional addString As String = "|") As Boolean
        Dim i, j As Int16
        Dim temp As String
        Try
            ' A selection pass: position i receives the first element from i onward that contains
            ' list(i) followed by addString. The array is reordered in place, so the caller sees
            ' the new order.
            For i = 0 To list.GetUpperBound(0)
                ' Starting at i keeps elements already placed. With arrList {"store|x","sales|y"}
                ' and list {"sales","store"}, step 0 swaps in "sales|y", and step 1 finds
                ' "store|x" already at 1.
                For j = i To arrList.GetUpperBound(0)
                    ' The match is a substring test, so "sales|" also matches "presales|". A name
                    ' with no match leaves position i as it is.
                    If arrList(j).IndexOf(list(i) & addString) >= 0 Then
                        temp = arrList(i)
                        arrList(i) = arrList(j)
                        arrList(j) = temp
                        Exit For
                    End If
                Next
            Next
            Return True
        Catch
            ' Any failure, such as a Nothing element, returns False and keeps the swaps already
            ' made.
            Return False
        End Try
    End Function


#Region "Функции работы с Датами для XML"


    ''' возвращаем дату в формате 2005-12-31  т.е. yyy.MM.dd   разделен разделителем separator (стандартный=".")
    Public Shared Function DateYYYYMMDD(Optional separator As String = ".", Optional longFormat As Boolean = False) As String
        Dim strCurrentDate As String
        ' Day and month are padded to two digits, so the date part reads year, separator, MM,
        ' separator, dd.
        Dim day As String = DateTime.Now.Day.ToString
        If day.Length = 1 Then day = "0" & day
        Dim month As String = DateTime.Now.Month.ToString
        If month.Length = 1 Then month = "0" & month
        strCurrentDate = DateTime.Now.Year.ToString & separator & month & separator & day
        ' The time part uses the culture's long time format with colons turned into dashes, so the
        ' stamp can appear in file names.
        strCurrentDate &= "_" & DateTime.Now.ToLongTimeString.Replace(":", "-")
        If longFormat Then
            ' Milliseconds are added unpadded, so they take one to three digits.
            strCurrentDate &= "-" & DateTime.Now.Millisecond
        End If
        Return strCurrentDate
    End Function

#End Region

    ''   Возвращаем путь (после \\ (или в случае сетевой папки после \\)) e.g. myfolder\subfolder
    ''   path( String - полный путь к проверяемонму файлу, начиная с драйва или сетевой папки) 
    Public Shared Function GetPathWithoutDrive(path As String) As String
        ' In Visual Basic, "\\" is two backslashes. Position 0 means the path starts with a
        ' network prefix and has no later double backslash.
        Dim doubleSlashPos As Int16 = path.LastIndexOf("\\")
        Dim itsLocalFolder As Int16 = path.LastIndexOf(":\")
        Try
            ' "\\host\dir\f.txt" returns "host\dir\f.txt".
            If doubleSlashPos = 0 Then
                Return path.Substring(2)
            ElseIf itsLocalFolder = 1 Then
                Return path.Substring(3)
            End If
            ' Any other form, such as a relative path, returns "", not the input.
            Return ""
        Catch ex As Exception
            Throw New Exception("Ошибка в GetPathWithoutDrive (Возвращаю путь без драйва и сети)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "path(Путь к файлу) = " & path.ToString & vbNewLine & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    '''  Переводим текст из Utf8 в windows-1251 
    Public Shared Function UTF8CyrToWinCyr(buffer As String, Optional ByRef errorString As String = "") As String
        Dim s As String = ""
        Dim sTmp As String = ""
        Dim bytes As Byte()
        Dim i As Int16
        ' The string is re-encoded as UTF-8 so that its multi-byte sequences can be matched byte
        ' by byte against the table below.
        Dim u As UTF8Encoding = New UTF8Encoding()
        bytes = u.GetBytes(buffer)
        ' Returns the text unchanged unless UTF-8 adds at least two bytes over the character
        ' count. "ab" gives 2 bytes, upper bound 1, and so returns here.
        If buffer.Length >= bytes.GetUpperBound(0) Then Return buffer
        ReDim Preserve bytes(bytes.Length) 'a zero byte after the end, for the look-ahead below
        'коды возможных входных байт
        Try
            ' The bound stops before the padding byte. i is Int16 and is advanced inside the body
            ' when a sequence is consumed.
            For i = 0 To bytes.GetUpperBound(0) - 1 Step 1
                ' Each Case handles one lead byte and compares the bytes after it with fixed
                ' values. On a match, sTmp gets the replacement character, and i moves past the
                ' consumed bytes so they are not emitted again.
                Select Case bytes(i)
                    Case 194
                        ' Проверка и перевод для кода 194
                        If bytes(i + 1) = 152 Then : sTmp = "Ш" : i = i + 1 'Ш captial
                        End If
                        If bytes(i + 1) = 160 Then : sTmp = "а" : i = i + 1 'а small
                        End If
                        If bytes(i + 1) = 164 Then : sTmp = "д" : i = i + 1 'д small
                        End If
                        If bytes(i + 1) = 166 Then : sTmp = "ж" : i = i + 1 'ж small
                        End If
                        If bytes(i + 1) = 167 Then : sTmp = "з" : i = i + 1 'з small
                        End If
                        If bytes(i + 1) = 169 Then : sTmp = "й" : i = i + 1 'й small
                        End If
                        If bytes(i + 1) = 171 Then : sTmp = "л" : i = i + 1 'л small
                        End If
                        If bytes(i + 1) = 172 Then : sTmp = "м" : i = i + 1 'м small
                        End If
                        If bytes(i + 1) = 173 Then : sTmp = "н" : i = i + 1 'н small
                        End If
                        If bytes(i + 1) = 174 Then : sTmp = "о" : i = i + 1 'о small
                        End If
                    Case 208
                        ' Проверка и перевод для кода 208
                        If bytes(i + 1) = 130 Then : sTmp = "А" : i = i + 1 'А captial
                        End If
                        If bytes(i + 1) = 131 Then : sTmp = "Б" : i = i + 1 'Б captial
                        End If
                        If bytes(i + 1) = 137 Then : sTmp = "К" : i = i + 1 'К captial
                        End If
                        If bytes(i + 1) = 138 Then : sTmp = "М" : i = i + 1 'М captial
                        End If
                        If bytes(i + 1) = 140 Then : sTmp = "Н" : i = i + 1 'Н captial
                        End If
                        If bytes(i + 1) = 139 Then : sTmp = "О" : i = i + 1 'О captial
                        End If
                        If bytes(i + 1) = 143 Then : sTmp = "П" : i = i + 1 'П captial
                        End If
                        If bytes(i + 1) = 142 Then : sTmp = "б" : i = i + 1 'б small
                        End If
                        If bytes(i + 1) = 136 Then : sTmp = "г" : i = i + 1 'г small
                        End If
                        If bytes(i + 1) = 129 Then : sTmp = "и" : i = i + 1 'и small
                        End If
                        If bytes(i + 1) = 132 Then : sTmp = "к" : i = i + 1 'к small
                        End If
                        If bytes(i + 1) = 135 Then : sTmp = "п" : i = i + 1 'п small
                        End If
                        If bytes(i + 1) = 176 Then : sTmp = "р" : i = i + 1 'р small
                        End If
                        If bytes(i + 1) = 177 Then : sTmp = "с" : i = i + 1 'с small
                        End If
                        If bytes(i + 1) = 177 Then : sTmp = "с" : i = i + 1 'с small
                        End If
                        If bytes(i + 1) = 178 Then : sTmp = "т" : i = i + 1 'т small
                        End If
                        If bytes(i + 1) = 179 Then : sTmp = "у" : i = i + 1 'у small
                        End If
                        If bytes(i + 1) = 180 Then : sTmp = "ф" : i = i + 1 'ф small
                        End If
                        If bytes(i + 1) = 181 Then : sTmp = "х" : i = i + 1 'х small
                        End If
                        If bytes(i + 1) = 182 Then : sTmp = "ц" : i = i + 1 'ц small
                        End If
                        If bytes(i + 1) = 183 Then : sTmp = "ч" : i = i + 1 'ч small
                        End If
                        If bytes(i + 1) = 184 Then : sTmp = "ш" : i = i + 1 'ш small
                        End If
                        If bytes(i + 1) = 185 Then : sTmp = "щ" : i = i + 1 'щ small
                        End If
                        If bytes(i + 1) = 186 Then : sTmp = "ъ" : i = i + 1 'ъ small
                        End If
                        If bytes(i + 1) = 187 Then : sTmp = "ы" : i = i + 1 'ы small
                        End If
                        If bytes(i + 1) = 188 Then : sTmp = "ь" : i = i + 1 'ь small
                        End If
                        If bytes(i + 1) = 189 Then : sTmp = "э" : i = i + 1 'э small
                        End If
                        If bytes(i + 1) = 190 Then : sTmp = "ю" : i = i + 1 'ю small
                        End If
                        If bytes(i + 1) = 191 Then : sTmp = "я" : i = i + 1 'я small
                        End If
                    Case 209
                        ' Проверка и перевод для кода 209
                        If bytes(i + 1) = 147 Then : sTmp = "Г" : i = i + 1 'Г captial
                        End If
                        If bytes(i + 1) = 146 Then : sTmp = "Р" : i = i + 1 'Р captial
                        End If
                        If bytes(i + 1) = 153 Then : sTmp = "Ъ" : i = i + 1 'Ъ captial
                        End If
                        If bytes(i + 1) = 154 Then : sTmp = "Ь" : i = i + 1 'Ь captial
                        End If
                        If bytes(i + 1) = 156 Then : sTmp = "Э" : i = i + 1 'Э captial
                        End If
                        If bytes(i + 1) = 155 Then : sTmp = "Ю" : i = i + 1 'Ю captial
                        End If
                        If bytes(i + 1) = 159 Then : sTmp = "Я" : i = i + 1 'Я captial
                        End If
                        If bytes(i + 1) = 158 Then : sTmp = "в" : i = i + 1 'в small
                        End If
                    Case 210
                        ' Проверка и перевод для кода 210
                        If bytes(i + 1) = 144 Then : sTmp = "е" : i = i + 1 'е small
                        End If
                    ' This lead byte takes three-byte sequences and moves i by 2. AndAlso skips
                    ' the bytes(i + 2) read unless bytes(i + 1) matched, so the single padding
                    ' byte is enough.
                    Case 226
                        ' Проверка и перевод для кода 226
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 154 Then
                            : sTmp = "В" : i = i + 2 'В captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 158 Then
                            : sTmp = "Д" : i = i + 2 'Д captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 166 Then
                            : sTmp = "Е" : i = i + 2 'Е captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 160 Then
                            : sTmp = "Ж" : i = i + 2 'Ж captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 161 Then
                            : sTmp = "З" : i = i + 2 'З captial
                        End If
                        If bytes(i + 1) = 130 AndAlso bytes(i + 2) = 172 Then
                            : sTmp = "И" : i = i + 2 'И captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 176 Then
                            : sTmp = "Й" : i = i + 2 'Й captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 185 Then
                            : sTmp = "Л" : i = i + 2 'Л captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 152 Then
                            : sTmp = "С" : i = i + 2 'С captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 153 Then
                            : sTmp = "Т" : i = i + 2 'Т captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 156 Then
                            : sTmp = "У" : i = i + 2 'У captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 157 Then
                            : sTmp = "Ф" : i = i + 2 'Ф captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 162 Then
                            : sTmp = "Х" : i = i + 2 'Х captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 147 Then
                            : sTmp = "Ц" : i = i + 2 'Ц captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 148 Then
                            : sTmp = "Ч" : i = i + 2 'Ч captial
                        End If
                        If bytes(i + 1) = 132 AndAlso bytes(i + 2) = 162 Then
                            : sTmp = "Щ" : i = i + 2 'Щ captial
                        End If
                        If bytes(i + 1) = 128 AndAlso bytes(i + 2) = 186 Then
                            : sTmp = "Ы" : i = i + 2 'Ы captial
                        End If
                End Select
                ' A matched sequence adds its one mapped character. Any other byte, including an
                ' unmatched lead byte, is added on its own through Chr in the ANSI code page.
                If sTmp <> "" Then s = s & sTmp Else s = s & Chr(bytes(i))
                sTmp = ""
            Next
            Return s
        Catch ex As Exception
            ' Any exception returns "" and leaves the details in errorString.
            errorString = FixIt.ErrorDetails(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Escapes text for HTML and, when isHeader is True, wraps it in a complete page with a
    ''' windows-1251 charset meta tag and a fixed style block.
    ''' </summary>
    Public Shared Function TextToHtml(input As String, Optional isHeader As Boolean = True) As String
        Try
            ' The ampersand must be escaped first. Otherwise the & in the &nbsp;, &lt;, &gt; and
            ' &quot; entities added next would become &amp;.
            input = Replace(input, "&", "&amp;")
            ' Only runs of two spaces become non-breaking, which keeps indentation visible. Single
            ' spaces stay as they are, and three spaces give "&nbsp;&nbsp; ".
            input = Replace(input, "  ", "&nbsp;&nbsp;")
            ' Angle brackets and double quotes are escaped after the ampersand, so their entities
            ' stay intact.
            input = Replace(input, "<", "&lt;")
            input = Replace(input, ">", "&gt;")
            input = Replace(input, """", "&quot;")
            ' CRLF is replaced before lone CR and LF, so a Windows line break gives one <br>
            ' instead of two.
            input = Replace(input, vbCrLf, "<br>")
            input = Replace(input, vbCr, "<br>")
            input = Replace(input, vbLf, "<br>")
            ' With isHeader False, only the escaped fragment is returned, ready to embed in
            ' another page.
            If Not isHeader Then Return input
            ' The escaped text goes between fixed head, style and body markup, and the title is
            ' always NewTitle.
            Return "<html><head>" & vbNewLine & _
                "<meta http-equiv='Content-Type' content='text/html; charset=windows-1251'>" & _
                "<title>NewTitle</title></head>" & _
                "<style>" & _
                ".csharpcode, .csharpcode pre" & _
                "{" & _
                ControlChars.Tab & "font-size: small;" & _
                ControlChars.Tab & "color: black;" & _
                ControlChars.Tab & "font-family: Consolas, ""Courier New"", Courier, Monospace;" & _
                ControlChars.Tab & "background-color: #ffffff;" & _
                ControlChars.Tab & "/*white-space: pre;*/" & _
                "}" & ".csharpcode pre { margin: 0em; }" & _
                ".csharpcode .rem { color: #008000; }" & ".csharpcode .kwrd { color: #0000" & _
                "ff; }" & ".csharpcode .str { color: #006080; }" & ".csharpcode .op" & _
                " { color: #0000c0; }" & ".csharpcode .preproc { color: #cc6633; }" & _
                ".csharpcode .asp { background-color: #ffff00; }" & ".csharpcode .html" & _
                " { color: #800000; }" & ".csharpcode .attr { color: #ff0000; }" & _
                ".csharpcode .alt {" & ControlChars.Tab & "background-color: #f4f4f4;" & _
                ControlChars.Tab & "width: 100%;" & ControlChars.Tab & "margin: 0em;" & "}" & _
                ".csharpcode .lnum" & _
                " { color: #606060; }" & _
                "</style><body>" & vbNewLine & input & _
                vbNewLine & "</body></html>"
        Catch ex As Exception
            ' Only the message is rethrown, so the original exception type and stack are lost.
            Throw New Exception(ex.Message)
        End Try
    End Function


    '''  Проверяем что первый тег из списка разрешенных  "<font bold=""true"" ..>
    '''  input(Проверяемая строка)  tagsList()(Список разрешенных тегов в виде <tag1>, <tag2> ...)  firstLast()(Проверяем либо первый либо последний тег)
    '''  В input возвращаем найденный тег (или "", если его нет в списке разрешенных),
    '''  результат - строка без этого тега
    Public Shared Function ValidateTag(ByRef input As String, tagsList As String, Optional firstLast As Boolean = True) As String
        ' Names for the two values of firstLast. Any Boolean is one of them, so exactly one branch
        ' runs.
        Const FIRST As Boolean = True
        Const LAST As Boolean = False
        ' A FindReplace instance is built over the original input before the Try. Both branches
        ' query it with the lazy pattern <.*?>, which matches from a "<" to the nearest ">".
        Dim regex As New FindReplace(input)
        Try
            Dim tag As String = ""
            Dim result As String = input
            If firstLast = LAST Then
                tag = regex.GetOneMatchByNumber("<.*?>", FindReplace.numberMatch.Last, FindReplace.regexExpOptions.CMWC)
                ' tagsList is searched as plain text, so a tag passes if its exact text,
                ' attributes included, appears anywhere in the list. With "<b>,<i>", "<b>" passes
                ' and "<u>" does not.
                If tagsList.IndexOf(tag) >= 0 Then
                    ' Everything from the last occurrence of the tag onward is cut: "text<b>"
                    ' gives "text".
                    result = input.Substring(0, input.LastIndexOf(tag))
                Else
                    tag = ""
                End If
            Else
                If firstLast = FIRST Then
                    tag = regex.GetOneMatchByNumber("<.*?>", FindReplace.numberMatch.First, FindReplace.regexExpOptions.CMWC)
                    If tagsList.IndexOf(tag) >= 0 Then
                        ' Everything up to and including the first occurrence is cut: "<b>text"
                        ' gives "text".
                        result = input.Substring(input.IndexOf(tag) + tag.Length)
                    Else
                        tag = ""
                    End If
                End If
            End If
            ' The ByRef input is overwritten with the accepted tag, or "", so the caller keeps the
            ' rest of the string only through the return value.
            input = tag
            Return result
        Catch ex As Exception
            Throw New Exception("Ошибка в Strings.ValidateTag (Проверяем, что первый тег из списка разрешенных)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "input(Проверяемая строка) = " & input.ToString & vbNewLine & _
                                "tagsList()(Список разрешенных тегов в виде <tag1>, <tag2>) = " & tagsList.ToString & vbNewLine & _
                                "firstLast()(Проверяем либо первый либо последний тег) = " & firstLast.ToString & vbNewLine & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        Finally
            ' Drops the reference to the FindReplace instance on every path, including the
            ' rethrow.
            regex = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Shifts each character whose code page code is 192 or higher down by a fixed step, in place,
    ''' and leaves lower codes alone.
    ''' </summary>
    Public Shared Function GetRusShift(input As String) As String
        Dim number As Byte
        Try
            For Counter As Int16 = 0 To input.Length - 1
                ' Asc of the substring reads only its first character, in the ANSI code page. A
                ' code above 255 does not fit number and overflows into the Catch.
                number = Asc(input.Substring(Counter))
                ' Codes below 192, including all ASCII, pass through unchanged.
                If number >= 192 Then
                    If number >= 240 Then 'p
                        ' Codes 240 and above move down by 16, and codes 192 to 239 move down by
                        ' 64. For example, code 200 becomes 136. Only the character at Counter
                        ' changes.
                        Mid(input, Counter + 1, 1) = Chr(number - 16)
                    Else
                        Mid(input, Counter + 1, 1) = Chr(number - 64)
                    End If
                End If
            Next
            Return input
        Catch ex As Exception
            Throw New Exception("Ошибка в Function GetRusShift" + vbNewLine + _
                                "Данные в момент возникновения ошибки" + vbNewLine + _
                                "input(Входная строка) = " + input.ToString + vbNewLine + vbNewLine + _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' text(Строка, в которой происходит поиск)  subString(Подстрока, которая вхождения которой ищется в text)
    Public Shared Function CountSubstringInString(text As String, subString As String) As Integer
        ' Nothing arguments, or a text shorter than subString, leave the function with the
        ' default 0.
        If text Is Nothing OrElse subString Is Nothing OrElse text.Length < subString.Length Then Exit Function
        ' An empty subString counts as 0, which also keeps Split from being called with an empty
        ' splitter.
        If subString = "" Then Return 0
        Dim arr() As String = {""} 'Массив в котором надо проверить наличие подстроки
        Try
            ' The result is the upper bound of the pieces Split collects. For example, "a;b;c"
            ' with ";" gives 2. Split drops an empty last piece, so when the pieces joined again
            ' fall short of text, it ended with subString and that piece is counted back.
            Split(text, subString, arr, -1)
            ' "a;b;" splits into "a" and "b", which rejoin as "a;b" and so give 1 + 1 = 2. Matches
            ' are found left to right without overlap, so "aaa" with "aa" gives 1.
            If String.Join(subString, arr) <> text Then Return arr.GetUpperBound(0) + 1
            Return arr.GetUpperBound(0)
        Catch ex As Exception
            Throw New Exception("Ошибка в CountstringInString (Подсчет количества вхождений подстроки в строке)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "text(Строка, в которой происходит поиск) = " & text.ToString & vbNewLine & _
                                "subString(Подстрока, которая вхождения которой ищется в text) = " & subString.ToString & vbNewLine & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' <param name="input">Входная строка</param>
    ''' <param name="splitter">Подстрока по которой надо разделить input</param>
    ''' <param name="arrSplit">Массив в которой накапливаются выделяемые подстроки</param>
    ''' <param name="count">Счетчик подстрок, во время первого вызова д.б. равен -1</param>
    ''' <returns></returns>
    ''' <remarks>Рекурсивная функция</remarks>
    Public Shared Function Split(input As String, _
                                 splitter As String, _
                                 ByRef arrSplit As String(), _
                                 ByRef count As Short, _
                                 Optional trimString As String = "") As String()
        Try
            ' The recursion ends when no splitter is left. A non-empty remainder becomes the last
            ' piece, trimmed, while an empty remainder adds nothing, so "a,b," gives two pieces.
            If input.IndexOf(splitter) < 0 Then
                If input.Length > 0 Then
                    count = count + 1
                    ReDim Preserve arrSplit(count)
                    arrSplit(count) = Trim(input, trimString)
                End If
                ' Inner calls, and a top-level input with no splitter, return Nothing. The callers
                ' in this class read the ByRef arrSplit instead of the return value.
                Return Nothing
            Else
                ' count is ByRef and shared by every level, so each piece lands in the next slot.
                ' It must start at -1 so that the first piece overwrites the seed at index 0.
                count = count + 1
                ReDim Preserve arrSplit(count)
                ' The piece before the first splitter may be empty: "a,,b" gives "a", "", "b".
                arrSplit(count) = input.Substring(0, input.IndexOf(splitter))
                ' Inner pieces are trimmed only when they are non-empty and a trimString is given.
                ' Empty pieces are kept as "".
                If trimString <> "" AndAlso arrSplit(count) <> "" AndAlso arrSplit(count) IsNot Nothing Then
                    arrSplit(count) = Trim(arrSplit(count), trimString)
                End If
                ' Moves past the whole splitter, so multi-character splitters work. The recursion
                ' depth grows with the number of splitters.
                input = input.Substring(input.IndexOf(splitter) + splitter.Length)
                ' An empty splitter is found at 0 every time and leaves input unchanged, so this
                ' recursion never ends for it.
                Split(input, splitter, arrSplit, count, trimString)
            End If
            Return arrSplit
        Catch ex As Exception
            Throw New Exception("Ошибка в Function Split" + vbNewLine + _
                                "Данные в момент возникновения ошибки" + vbNewLine + _
                                "input(Входная строка) = " + input.ToString + vbNewLine + _
                                "splitter(Подстрока по которой надо разделить input) = " + splitter.ToString + vbNewLine + _
                                "arrSplit(Vfnhbwf в которой накапливаются выделяемые подстроки) = " + arrSplit.ToString + vbNewLine + _
                                "count(Счетчик подстрок, во время первого вызова д.б. равен -1) = " + count.ToString + vbNewLine + vbNewLine + _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function


    ''' <param name="input">Входная строка</param>
    ''' <param name="trimString">Строка, которую надо отрезать</param>
    ''' <returns></returns>
    ''' <remarks>Рекурсивная функция для обслуживания вызывается из Split</remarks>
    Public Shared Function Trim(ByRef input As String, trimString As String) As String
        ' Nothing, empty input, empty trimString, or input shorter than trimString return the
        ' input as given.
        If input Is Nothing OrElse input = "" OrElse trimString Is Nothing OrElse trimString = "" _
        OrElse input.Length < trimString.Length Then Return input
        Try
            ' Returns early when trimString is at neither end. The second IndexOf starts at Length
            ' - trimString.Length, so it can only match at the very end.
            If (input.IndexOf(trimString) <> 0 AndAlso _
            input.IndexOf(trimString, input.Length - trimString.Length) <> input.Length - trimString.Length) Then
                Return input
            End If
            ' Strips one leading occurrence. input is ByRef, so the caller's variable is updated
            ' too.
            If input.IndexOf(trimString) = 0 Then input = input.Substring(trimString.Length)
            If input.Length >= 1 AndAlso input.IndexOf(trimString, input.Length - trimString.Length) = input.Length - trimString.Length Then
                input = input.Substring(0, input.Length - trimString.Length)
            End If
            ' The recursive call strips further repeats through the same ByRef variable, so
            ' "--a--" with "-" becomes "-a-" and then "a".
            Trim(input, trimString)
            Return input
        Catch ex As Exception
            Throw New Exception("Ошибка в Function Trim" + vbNewLine + _
                                "Данные в момент возникновения ошибки" + vbNewLine + _
                                "input(Входная строка) = " + input.ToString + vbNewLine + _
                                "trimString(Строка, которую надо отрезать) = " + trimString.ToString + vbNewLine + vbNewLine + _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' полученную строку делаем безопасной(т.е. убираем все недопустимые символы) 
    Public Shared Function SafeFileName(fileName As String) As String
        Dim separator As String
        Dim counter As Int32
        Dim arrSeparator() As String
        Try
            ' The characters to remove are listed comma-separated and split on ",", which is why
            ' the comma itself cannot be in this list.
            separator = ">,<,&,/,\,:,|,?,*,"""
            arrSeparator = separator.Split(","c)
            For counter = 0 To arrSeparator.GetUpperBound(0)
                fileName = fileName.Replace(arrSeparator(counter), "")
            Next
            ' The comma is removed separately. "a:b,c?.txt" becomes "abc.txt".
            Return Replace(fileName, ",", "")
        Catch ex As Exception
            Throw New Exception("SafeFileName - неправильные данные  - " & vbNewLine & _
                                "Ваши данные в формате ИМЯ=ЗНАЧЕНИЕ или еще что-то" & vbNewLine & _
                                "Точные данные об ошибке находятся ниже" & vbNewLine & FixIt.ErrorDetails(ex))
        End Try
    End Function


    ''' Строку input преобразуем в массив с разделителями separator? после разделения обрезаем заданные строки trimString
    Public Shared Function StringToArray(input As String, Optional separator As String = vbNewLine, Optional trimString As String = "") As String()
        ' Nothing or empty input returns Nothing, not an empty array.
        If input Is Nothing OrElse input = "" Then Return Nothing
        Try
            ' CRLF is collapsed to CR and CR becomes the splitter, so "a" CRLF "b" gives two
            ' pieces. A lone LF stays inside its piece.
            If separator = vbNewLine Then
                input = input.Replace(vbNewLine, vbCr)
                separator = vbCr
            End If
            Dim arrTemp() As String = {""}
            Split(input, separator, arrTemp, -1, trimString)
            For j As Int32 = 0 To arrTemp.Length - 1
                ' Each Chr(31) in a piece is turned into a line feed after splitting, so it can
                ' carry a line break inside one element without splitting it.
                arrTemp(j) = arrTemp(j).Replace(Chr(31), ControlChars.Lf)
            Next
            Return arrTemp
        Catch ex As Exception
            Throw New Exception("Ошибка в Strings.StringToArray (Строку преобразую в массив)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "input(Строка для разделения) = " & input.ToString & vbNewLine & _
                                "separator(разделитель в строке) = " & separator.ToString & vbNewLine & _
                                "trimString(Строка , по котторой обрезать, каждый элемент) = " & trimString.ToString & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' массив строк input преобразуем в строку, и между элементами разделитель separator    
    Public Shared Function ArrayToString(input() As String, Optional separator As String = "") As String
        Dim arrResult As String = ""
        Dim i As Int16
        Try
            ' The separator is added after every element, the last included: {"a","b"} with ","
            ' gives "a,b,". The Int16 index limits the input to 32767 elements.
            For i = 0 To input.GetUpperBound(0)
                arrResult &= input(i) & separator
            Next
            Return arrResult
        Catch ex As Exception
            Throw New Exception("Ошибка в Strings.ArrayToLine (Массив строк преобразую в строку.)" & vbNewLine & _
                         "данные в момент ошибки" & vbNewLine & _
                         "input(Массив строк) = " & input.ToString & vbNewLine & _
                         "separator(Через какой разделитель соединять строки) = " & separator.ToString & vbNewLine & vbNewLine & vbNewLine & _
                         FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' Преобразуем массив байт в строку:
    ''' ANSI (wide = False) - каждый байт через Chr
    ''' UNICODE (wide = True) - каждый байт через ChrW
    Public Shared Function BytesToString(bytes() As Byte, _
                                         Optional wide As Boolean = False) As String
        Dim strBuilder As New System.Text.StringBuilder
        Dim i As Int32
        Try
            For i = 0 To bytes.GetUpperBound(0)
                If wide Then
                    ' ChrW maps each byte to the Unicode code point of the same number, 0 to 255,
                    ' with no code page.
                    strBuilder = strBuilder.Append(ChrW(bytes(i)))
                Else
                    ' Chr reads each byte through the ANSI code page, so bytes from 128 upward
                    ' depend on system settings.
                    strBuilder = strBuilder.Append(Chr(bytes(i)))
                End If
            Next
            Return strBuilder.ToString
        Catch ex As Exception
            Throw New Exception("Ошибка в Strings.BytesToString (Массив байт преобразую в строку)" & vbNewLine & _
                         "данные в момент ошибки" & vbNewLine & _
                         "bytes()( Массив байт )  " & vbNewLine & vbNewLine & vbNewLine & _
                         FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''' Преобразуем массив байт в строку 
    ''' если параметр isFilter(фильтер) равен True то строка будет состоять только из печатных символов
    ''' 
    Public Shared Function BytesToString1(bytes() As Byte, _
                                          Optional isFilter As Boolean = False) As String
        ' Nothing input returns "" rather than throwing.
        If bytes Is Nothing Then Return ""
        Dim result As String = ""
        Dim i As Integer
        Dim methodName As String
        Try
            For i = LBound(bytes) To UBound(bytes)
                ' With isFilter, bytes below 32 are dropped and all others are kept. {72, 10, 105}
                ' gives "Hi".
                If isFilter Then
                    If isFilter = True Then
                        If bytes(i) < 32 Then
                            Continue For
                        Else
                            result += Chr(bytes(i))
                        End If
                    Else
                        Continue For
                    End If
                Else
                    result += Chr(bytes(i))
                End If
            Next
            Return result
        Catch ex As Exception
            ' The method name is read through reflection only to build the error text from the
            ' Errors and Stringss members.
            methodName = System.Reflection.MethodBase.GetCurrentMethod.Name
            Throw New Exception("bytes(Массив байт) = " & bytes.ToString & vbNewLine & _
                                Errors.BytesToString1_1 & _
                                Stringss.ErrorIn & methodName & " " & _
                                Stringss.TTBytesToString1 & vbNewLine & _
                                Stringss.ErrorDetails & _
                                "bytes(Массив байт) = " & bytes.ToString & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

#Region "Функция преобразования русского текста в латинский"

    ''' Замена в буфере русских символов на латнские типа Колбаса = Kolbasa
    ''' rusString( на входе получаю буфер из русских слов )  rusString(слово на транслите = результат)
    ''' 
    Public Shared Function RusToLat(rusString As String, _
                                    Optional isSlash As Boolean = False) As String
        Try
            ' Letters are replaced one at a time, capitals first, by fixed Latin strings. Several
            ' map to two letters, the hard and soft signs map to "", and pairs such as Ш and Щ
            ' share an output, so the result cannot be reversed. Characters not listed pass
            ' through.
            rusString = Replace(rusString, "А", "A")
            rusString = Replace(rusString, "Б", "B")
            rusString = Replace(rusString, "В", "V")
            rusString = Replace(rusString, "Г", "G")
            rusString = Replace(rusString, "Д", "D")
            rusString = Replace(rusString, "Е", "E")
            rusString = Replace(rusString, "Ж", "J")
            rusString = Replace(rusString, "З", "Z")
            rusString = Replace(rusString, "И", "I")
            rusString = Replace(rusString, "Й", "I")
            rusString = Replace(rusString, "К", "K")
            rusString = Replace(rusString, "Л", "L")
            rusString = Replace(rusString, "М", "M")
            rusString = Replace(rusString, "Н", "N")
            rusString = Replace(rusString, "О", "O")
            rusString = Replace(rusString, "П", "P")
            rusString = Replace(rusString, "Р", "R")
            rusString = Replace(rusString, "С", "S")
            rusString = Replace(rusString, "Т", "T")
            rusString = Replace(rusString, "У", "U")
            rusString = Replace(rusString, "Ф", "F")
            rusString = Replace(rusString, "Х", "H")
            rusString = Replace(rusString, "Ц", "TC")
            rusString = Replace(rusString, "Ч", "CH")
            rusString = Replace(rusString, "Ш", "SH")
            rusString = Replace(rusString, "Щ", "SH")
            rusString = Replace(rusString, "Ъ", "")
            rusString = Replace(rusString, "Ы", "Y")
            rusString = Replace(rusString, "Ь", "")
            rusString = Replace(rusString, "Э", "E")
            rusString = Replace(rusString, "Ю", "U")
            rusString = Replace(rusString, "Я", "AI")
            rusString = Replace(rusString, "а", "a")
            rusString = Replace(rusString, "б", "b")
            rusString = Replace(rusString, "в", "v")
            rusString = Replace(rusString, "г", "g")
            rusString = Replace(rusString, "д", "d")
            rusString = Replace(rusString, "е", "e")
            rusString = Replace(rusString, "ж", "j")
            rusString = Replace(rusString, "з", "z")
            rusString = Replace(rusString, "и", "i")
            rusString = Replace(rusString, "й", "i")
            rusString = Replace(rusString, "к", "k")
            rusString = Replace(rusString, "л", "l")
            rusString = Replace(rusString, "м", "m")
            rusString = Replace(rusString, "н", "n")
            rusString = Replace(rusString, "о", "o")
            rusString = Replace(rusString, "п", "p")
            rusString = Replace(rusString, "р", "r")
            rusString = Replace(rusString, "с", "s")
            rusString = Replace(rusString, "т", "t")
            rusString = Replace(rusString, "у", "u")
            rusString = Replace(rusString, "ф", "f")
            rusString = Replace(rusString, "х", "h")
            rusString = Replace(rusString, "ц", "tc")
            rusString = Replace(rusString, "ч", "ch")
            rusString = Replace(rusString, "ш", "sh")
            rusString = Replace(rusString, "щ", "sh")
            rusString = Replace(rusString, "ъ", "")
            rusString = Replace(rusString, "ы", "y")
            rusString = Replace(rusString, "ь", "")
            rusString = Replace(rusString, "э", "e")
            rusString = Replace(rusString, "ю", "u")
            rusString = Replace(rusString, "я", "ai")
            'Заменяем служебные символы
            rusString = Replace(rusString, ":", "")
            rusString = Replace(rusString, "&", "and")
            rusString = Replace(rusString, "#", "N")
            ' Backslashes become spaces unless isSlash is True, which keeps path separators.
            If Not isSlash Then rusString = Replace(rusString, "\", " ")
            Return rusString
        Catch ex As Exception
            Throw New Exception("Ошибка в Strings.RusToLat (замена в буфере русских символов на латнские типа Колбаса = Kolbasa)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "rusString( на входе получаю буфер из русских слов ) = " & rusString.ToString & vbNewLine & vbNewLine & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

#End Region


    ''Перекодировка 1251 в 8859 или наооборот
    ''   isToFrom (T - из 1251 в 8859;  F - из 8859 в 1251)
    Public Shared Function Convert1251To8859(input As String, _
                                             Optional isToFrom As Boolean = True) As String
        ' Nothing or empty input returns "".
        If input Is Nothing OrElse input = "" Then Return ""
        Dim charR() As Char
        Dim i As Integer
        Dim methodName As String
        Try
            charR = input.ToCharArray
            input = ""
            If isToFrom Then
                For i = 0 To charR.Length - 1
                    ' The forward direction moves codes 192 to 255 down by 16 into 176 to 239, so
                    ' code 200 becomes 184. Codes are read through Asc in the ANSI code page.
                    If Asc(charR(i)) >= 192 AndAlso Asc(charR(i)) <= 255 Then charR(i) = Chr(Asc(charR(i)) - 16)
                Next
            Else
                For i = 0 To charR.Length - 1
                    ' The reverse direction moves codes 176 to 239 up by 16, so 184 becomes 200
                    ' again.
                    If Asc(charR(i)) >= 176 AndAlso Asc(charR(i)) <= 239 Then charR(i) = Chr(Asc(charR(i)) + 16)
                Next
            End If
            ' Rebuilds the string from the changed characters. input was emptied before the loops,
            ' so an error message built from it shows only this partial text.
            For i = 0 To charR.Length - 1
                input &= charR(i)
            Next
            Return input
        Catch ex As Exception
            methodName = System.Reflection.MethodBase.GetCurrentMethod.Name
            Throw New Exception(Stringss.ErrorIn & methodName & " " & _
                                Stringss.TTConvert1251To8859 & vbNewLine & _
                                Stringss.ErrorDetails & _
                                "input( Входная строка ) = " & input.ToString & vbNewLine & _
                                "isToFrom(При True из 1251 в 8859 ) = " & isToFrom.ToString & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function

#Region "Строки перевести в шестнадцетиричеую систему из десятичной."

    '' ndecimal- Десятичное число
    Public Shared Function DecToHex(ndecimal As Double) As String
        Dim nhex As String = ""
        Dim c As Double

        Try
            ' Zero returns "00" directly. The loop below would give "0", and Hex(0) would give "0"
            ' as well.
            If ndecimal = 0 Then
                nhex = "00"
                Return nhex
            End If

            ' Below 2^31, VB Hex is used, and it works on the rounded whole value.
            If ndecimal < (2 ^ 31) Then
                nhex = Hex(ndecimal)
            Else
                ' Larger values are converted digit by digit: each pass takes the remainder by 16
                ' as the next digit and prepends it. 2^32 gives "100000000".
                Do
                    c = CDec(ndecimal - 16 * Int(ndecimal / 16))
                    nhex = Mid$("0123456789ABCDEF", c + 1, 1) & nhex
                    ndecimal = Int(ndecimal / 16)
                Loop While ndecimal > 0
            End If

            ' Odd-length results get a leading zero so they read as whole bytes: 10 gives "0A",
            ' and 2^32 gives "0100000000".
            If Len(nhex) Mod 2 <> 0 Then nhex = "0" & nhex

        Catch ex As Exception
            Throw New Exception("Ошибка в Strings.DecToHex (Преобразование десятичного значения в шестнадцетеричное)" & vbNewLine & _
                                "данные в момент ошибки" & vbNewLine & _
                                "ndecimal( Десятичное число ) = " & ndecimal.ToString & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try

        Return nhex
    End Function

#End Region


    ''  Объединение двух массивов в один
    ''  arr1()( Массив строк )   arr2()( Массив строк )   Out: arr1()( Массив строк )  
    Public Shared Function AddArray(arr1() As String, arr2() As String) As String()
        Dim count, i As Integer
        Dim methodName As String
        ' When either side is empty, the other array is returned as is, so a Nothing arr1 with a
        ' Nothing arr2 returns Nothing.
        If arr1 Is Nothing OrElse arr1.Length = 0 Then Return arr2
        If arr2 Is Nothing OrElse arr2.Length = 0 Then Return arr1
        Try
            ' count is arr1's old upper bound, so arr2 is copied into count + 1 onward.
            count = arr1.Length - 1
            ' ReDim Preserve allocates a new array for the ByVal local, so the caller's arr1 keeps
            ' its old length. Only the returned array holds both: {"a","b"} plus {"c"} gives
            ' {"a","b","c"}.
            ReDim Preserve arr1(count + arr2.Length)
            For i = 1 To arr2.Length
                arr1(count + i) = arr2(i - 1)
            Next
            Return arr1
        Catch ex As Exception
            methodName = System.Reflection.MethodBase.GetCurrentMethod.Name
            Throw New Exception(Stringss.ErrorIn & methodName & " " & _
                                Stringss.TTAddArray & vbNewLine & _
                                Stringss.ErrorDetails & _
                                "arr1()( Массив строк ) " & vbNewLine & _
                                "arr2()( Массив строк ) = " & FixIt.ErrorDetails(ex))
        End Try
    End Function

    ''   padFile     Portable Application Description полный путь файла
    Public Shared Function GetVersionFromPAD(padFile As String) As Int32
        If padFile Is Nothing Then Return CInt("")
        Dim regExpr As FindReplace
        Dim version As String
        Dim methodName As String
        Try
            If Not File.Exists(padFile) Then Return CInt("")
            ' The whole file is read as UTF-8 text and handed to a FindReplace instance for
            ' searching.
            regExpr = New FindReplace(IO.FilesAndDir.FileToString(padFile, Encoding.UTF8))
            ' The lazy pattern runs from the opening tag to the next ">", which is the end of the
            ' closing tag, so both tags are part of the match.
            version = regExpr.GetOneMatch("<Program_Version>.*?>", False, FindReplace.regexExpOptions.CMSWC)
            ' The tags and every dot are removed, so "1.2.3" becomes "123", and "1.10" and "11.0"
            ' both become "110".
            version = version.Replace("<Program_Version>", "").Replace("</Program_Version>", "").Replace(".", "")
            ' Text that is not a whole number makes CInt throw, and the Catch rewraps it with the
            ' file path.
            Return CInt(version)
        Catch ex As Exception
            methodName = System.Reflection.MethodBase.GetCurrentMethod.Name
            Throw New Exception(Stringss.ErrorIn & methodName & " " & _
                                Stringss.TTGetVersionFromPAD & vbNewLine & _
                                Stringss.ErrorDetails & _
                                "padFile( Portable Application Description полный путь файла ) = " & padFile.ToString() & vbNewLine & _
                                FixIt.ErrorDetails(ex))
        End Try
    End Function


End Class
End Namespace
