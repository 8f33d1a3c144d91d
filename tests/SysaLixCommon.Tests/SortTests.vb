Imports SysaLix.Common

Public Class SortTests
    <Fact>
    Public Sub EverySortOrdersTheWholeArrayAscending()
        Dim expected() As Integer = {1, 3, 3, 5, 8, 9}
        ' Each of the four sorts gets a fresh copy of the same unsorted array, including a
        ' duplicate 3, and must leave it fully ascending.
        For Each sortIt As Action(Of Integer()) In New Action(Of Integer())() {
                AddressOf Sort.BinarySort, AddressOf Sort.QuickSort, AddressOf Sort.MergeSort,
                Sub(x) Sort.BubbleSort(x)}
            Dim a() As Integer = {5, 3, 9, 1, 8, 3}
            sortIt(a)
            Assert.Equal(expected, a)
        Next
        Dim s() As String = {"pear", "apple", "fig"}
        ' The String overload of BubbleSort orders ordinally by text.
        Sort.BubbleSort(s)
        Assert.Equal(New String() {"apple", "fig", "pear"}, s)
    End Sub

    <Fact>
    Public Sub BubbleSortWithBoundsSortsOnlyThatRange()
        Dim a() As Integer = {9, 8, 7, 3, 2, 1}
        ' The bounds 2 and 4 are inclusive indexes. Only 7, 3 and 2 are reordered, into 2, 3 and
        ' 7; the items outside that range stay where they were.
        Sort.BubbleSort(a, 2, 4)
        Assert.Equal(New Integer() {9, 8, 2, 3, 7, 1}, a)
        Dim s() As String = {"9", "8", "7", "3", "2", "1"}
        Sort.BubbleSort(s, 2, 4)
        Assert.Equal(New String() {"9", "8", "2", "3", "7", "1"}, s)
    End Sub

    <Fact>
    Public Sub SortByListPutsListedKeysFirstInListOrder()
        Dim items() As String = {"a|1", "c|3", "b|2"}
        ' Keys are the text before "|". Listed keys move to the front in list order, and unlisted
        ' items follow.
        Assert.True(Sort.SortByList(items, New String() {"b", "a"}))
        Assert.Equal(New String() {"b|2", "a|1", "c|3"}, items)
        ' A key matched while the list runs past the array's end fails and gives False.
        Assert.False(Sort.SortByList(New String() {"a|1"}, New String() {"x", "a"}))
    End Sub
End Class
