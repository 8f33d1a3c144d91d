Imports System.Collections.Generic
Public Class Sort

    Public Shared Function SortByList(ByVal arrList() As String, ByVal list() As String, Optional ByVal separator As String = "|") As Boolean
        Try
            ' Int16 indexes limit both arrays to 32767 elements. An overflow ends up in the catch
            ' and returns False.
            Dim i, j As Int16 : Dim str As String
            For i = 0 To list.GetUpperBound(0)
                For j = 0 To arrList.GetUpperBound(0)
                    ' The match is on list(i) followed by the separator anywhere in the element,
                    ' not only at its start. For example, list {"b","a"} turns {"a|1","b|2"} into
                    ' {"b|2","a|1"}.
                    If arrList(j).IndexOf(list(i) & separator) >= 0 Then
                        str = arrList(i) : arrList(i) = arrList(j) : arrList(j) = str
                        Exit For
                    End If
                Next
            Next
            Return True
        Catch ex As Exception
            ' Swaps made before the failure stay in place, so on False arrList may be partly
            ' reordered. A list longer than arrList fails this way.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Преимущества перед подстановкой: метод не требует дополнительной памяти, а количество сравнений относительно невелико. чуть больше N. 
    ''' Недостатки: количество обменов в среднем пропорционально N2/4, что сужает его применение до массивов небольшого объема или же тех, значения в которых предварительно были упорядочены.
    ''' </summary>
    ''' <param name="a"></param>
    ''' <remarks></remarks>
    Public Shared Sub BinarySort(ByVal a As Integer())
        Dim temp As Integer
        Dim i As Integer = 0
        ' Before each step a(0..i) is sorted, and a(i+1) is then inserted into it. Arrays of
        ' length 0 or 1 skip the loop.
        While (i < (a.Length - 1))
            temp = BinarySearch(a(i + 1), a, 0, i)
            Insert(a(i + 1), a, temp, i)
            i += 1
        End While
    End Sub

    ' 
    '      * BinarySearch returns index where 
    '      * the element needs to go. 
    '      
    Private Shared Function BinarySearch(ByVal elem As Integer, ByVal array As Integer(), ByVal lowerBound As Integer, ByVal upperBound As Integer) As Integer
        ' "/" is floating division, and CType rounds halves to even. For example, (1+2)/2 = 1.5
        ' becomes 2 and (0+1)/2 = 0.5 becomes 0. mid stays between low and up.
        Dim mid As Integer = CType(((lowerBound + upperBound) / 2), Integer)
        Dim low As Integer = lowerBound
        Dim up As Integer = upperBound
        While (low <= up)
            mid = CType(((low + up) / 2), Integer)
            If (elem = array(mid)) Then
                Return mid
            ElseIf (elem < array(mid)) Then
                up = mid - 1
            ElseIf (elem > array(mid)) Then
                low = mid + 1
            End If
        End While
        ' If no equal value was found, mid is the last probed slot. A larger element goes just
        ' after it, so the result lies in lowerBound..upperBound+1.
        If elem > array(mid) Then
            mid += 1
        End If
        Return mid
    End Function

    ' Insert 
    Private Shared Sub Insert(ByVal elem As Integer, ByVal array As Integer(), ByVal index As Integer, ByVal upperBound As Integer)
        ' This shifts array(index..upperBound) one place right and overwrites slot upperBound+1.
        ' elem is passed by value, so the value that was there is not lost. It requires
        ' upperBound+1 < array.Length.
        Dim j As Integer = upperBound + 1
        While (j > index)
            array(j) = array(j - 1)
            j -= 1
        End While
        array(index) = elem
    End Sub
    ''' <summary>
    ''' Пузырьковая сортировка сравнивает каждую пару соседних элементов и меняет их местами, если первый элемент больше второго.
    ''' Преимущества: простота и небольшой объем требуемой памяти.
    ''' </summary>
    ''' <param name="a"></param>
    ''' <remarks></remarks>
    Public Shared Sub BubbleSort(ByVal a As String())
        BubbleSort(a, 0, a.Length - 1)
    End Sub

    ' Bubble sort implementation (2) 
    Public Shared Sub BubbleSort(ByVal a As String(), ByVal intLoIndex As Integer, ByVal intHiIndex As Integer)
        Dim flag As Boolean = True
        Dim j As Integer
        Dim numLength As Integer = (intHiIndex - intLoIndex) + 1
        Dim sortStep As Integer = 1
        ' Passes repeat until a pass makes no swap. Swap always returns True, so flag is set
        ' exactly when a swap happened.
        While flag
            flag = False
            For j = intLoIndex To intLoIndex + (numLength - sortStep) - 1
                ' String ">" follows the Option Compare setting in effect.
                If a(j) > a(j + 1) Then
                    flag = Swap(a(j), a(j + 1))
                End If
            Next
        End While
    End Sub

    ' Swap for bubble sort 
    Private Shared Function Swap(ByRef strOne As String, ByRef strTwo As String) As Boolean
        Dim temp As String = strOne
        strOne = strTwo
        strTwo = temp
        Return True
    End Function

    ' Bubble sort implementation (1) 
    Public Shared Sub BubbleSort(ByVal a As Integer())
        BubbleSort(a, 0, a.Length - 1)
    End Sub

    ' Bubble sort implementation (2) 
    Public Shared Sub BubbleSort(ByVal a As Integer(), ByVal intLoIndex As Integer, ByVal intHiIndex As Integer)
        Dim flag As Boolean = True
        Dim j As Integer
        Dim numLength As Integer = (intHiIndex - intLoIndex) + 1
        Dim sortStep As Integer = 1
        While flag
            flag = False
            For j = intLoIndex To intLoIndex + (numLength - sortStep) - 1
                If a(j) > a(j + 1) Then
                    flag = Swap(a(j), a(j + 1))
                End If
            Next
        End While
    End Sub

    ' Swap for bubble sort 
    Private Shared Function Swap(ByRef intOne As Integer, ByRef intTwo As Integer) As Boolean
        Dim temp As Integer = intOne
        intOne = intTwo
        intTwo = temp
        Return True
    End Function
    Public Shared Sub QuickSort(ByVal a As Integer())
        ' Don’t sort arrays of less than 2 elements 
        If a.Length < 2 Then
            Return
        End If
        Sorting(a, 0, a.Length - 1)
    End Sub

    ' recursive method called to sort the array 
    Private Shared Sub Sorting(ByVal a As Integer(), ByVal leftBound As Integer, ByVal rightBound As Integer)
        ' Check that we haven’t overlapped bounds 
        If leftBound >= rightBound Then
            Return
        End If
        ' Partition the list around the pivot 
        Dim pivot As Integer = a(rightBound)
        Dim leftPointer As Integer = leftBound
        Dim rightPointer As Integer = rightBound - 1
        While leftPointer < rightPointer
            ' And evaluates both sides. leftPointer never goes past rightBound here, so
            ' a(leftPointer) stays in range.
            While leftPointer <= rightPointer And a(leftPointer) <= pivot
                leftPointer += 1
            End While
            While rightPointer >= leftPointer AndAlso a(rightPointer) >= pivot
                rightPointer -= 1
            End While
            ' Once finished, we should have the left and right pointers 
            ' crossed
            ' Don’t swap if we’ve finished sorting 
            If leftPointer < rightPointer Then
                Dim temp As Integer = a(rightPointer)
                a(rightPointer) = a(leftPointer)
                a(leftPointer) = temp
            End If
        End While
        ' The left and right pointers entered the same index
        ' a[leftPointer] = pivot > a[i] for all i <= right
        ' a[leftPointer] = pivot < a[i] for all i >= left 
        ' Therefore we should swap so the pivot is right in the middle
        ' of all values less than it and all values greater
        If a(rightBound) < a(leftPointer) Then
            Dim temp As Integer = a(rightBound)
            a(rightBound) = a(leftPointer)
            a(leftPointer) = temp
        End If
        ' Recursively sort the partitioned arrays 
        Sorting(a, leftBound, leftPointer - 1)
        Sorting(a, leftPointer + 1, rightBound)
    End Sub

    ' NOTE: This method does NOT create a new array 
    Public Shared Sub MergeSort(ByVal a As Integer())
        ' Return if the array is sorted (of length 1); base case
        Dim length As Integer = a.Length
        If length <= 1 Then
            Return
        End If
        ' Otherwise continue recursing 
        Dim midpoint As Integer = Fix((length + 1) / 2) - 1
        Dim subLen2 As Integer = Fix(length / 2) - 1
        Dim subArray1(midpoint) As Integer
        Dim subArray2(subLen2) As Integer
        Dim i As Integer = 0
        While i < Fix((length + 1) / 2)
            subArray1(i) = a(i)
            i += 1
        End While
        Dim j As Integer = 0
        While i < length
            subArray2(j) = a(i)
            i += 1
            j += 1
        End While
        ' Recurse 
        MergeSort(subArray1)
        MergeSort(subArray2)
        ' Merge 
        Merge(subArray1, subArray2, a)
    End Sub

    Private Shared Sub Merge(ByVal subArray1 As Integer(), ByVal subArray2 As Integer(), ByRef finalArray As Integer())
        Dim index1 As Integer = 0
        Dim index2 As Integer = 0
        Dim indexFinal As Integer = 0

        ' Unmerged elements still
        While index1 < subArray1.Length And index2 < subArray2.Length
            ' On ties the element is taken from subArray2, so equal values from the second half
            ' come first.
            If subArray1(index1) < subArray2(index2) Then
                finalArray(indexFinal) = subArray1(index1)
                index1 += 1
            Else
                finalArray(indexFinal) = subArray2(index2)
                index2 += 1
            End If
            indexFinal += 1
        End While
        ' Dump remaining elements
        While index1 < subArray1.Length
            finalArray(indexFinal) = subArray1(index1)
            indexFinal += 1
            index1 += 1
        End While
        While index2 < subArray2.Length
            finalArray(indexFinal) = subArray2(index2)
            indexFinal += 1
            index2 += 1

        End While
    End Sub

End Class
