Imports System.Globalization
Imports System.Threading

''' <summary>A ListView given one of the sorters as ListViewItemSorter orders its rows by that column.</summary>
Public Class ListViewSortTests
    Public Sub New()
        ' The sorters parse with the current culture; the dates below are written for this one.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>Rows of item text and one subitem; returns the item texts in the ListView's order.</summary>
    Private Shared Function Sorted(sorter As IComparer, ParamArray rows As String()()) As String()
        Using view As New ListView()
            For Each row In rows
                view.Items.Add(New ListViewItem(row))
            Next
            view.CreateControl()
            view.ListViewItemSorter = sorter
            view.Sort()
            Return view.Items.Cast(Of ListViewItem).Select(Function(item) item.Text).ToArray()
        End Using
    End Function

    Private Shared ReadOnly Dates As String()() = {({"b", "02/10/2024"}), ({"a", "11/05/2024"}), ({"c", "12/31/2023"})}

    <Fact>
    Public Sub ColumnSorterOrdersASubitemByDate()
        Assert.Equal({"c", "b", "a"}, Sorted(New ListViewColumnSorter(1, ListViewColumnSorter.SortOrder.Ascending), Dates))
        Assert.Equal({"a", "b", "c"}, Sorted(New ListViewColumnSorter(1, ListViewColumnSorter.SortOrder.Descending), Dates))
    End Sub

    <Fact>
    Public Sub DateSortOrdersTheItemTextByDate()
        Dim rows = Dates.Select(Function(row) {row(1), row(0)}).ToArray()
        Assert.Equal({"12/31/2023", "02/10/2024", "11/05/2024"}, Sorted(New ListViewDateSort(0, SortOrder.Ascending), rows))
        Assert.Equal({"11/05/2024", "02/10/2024", "12/31/2023"}, Sorted(New ListViewDateSort(0, SortOrder.Descending), rows))
    End Sub

    <Fact>
    Public Sub NumericSortPutsTenAfterNine()
        Dim rows = {({"a", "10"}), ({"b", "9"}), ({"c", "100"})}
        Assert.Equal({"b", "a", "c"}, Sorted(New ListViewNumericSort(1, SortOrder.Ascending), rows))
        Assert.Equal({"c", "a", "b"}, Sorted(New ListViewNumericSort(1, SortOrder.Descending), rows))
    End Sub

    <Fact>
    Public Sub StringSortOrdersByText()
        Dim rows = {({"Birke", "1"}), ({"Ahorn", "2"}), ({"Eiche", "3"})}
        Assert.Equal({"Ahorn", "Birke", "Eiche"}, Sorted(New ListViewStringSort(0, SortOrder.Ascending), rows))
        Assert.Equal({"Eiche", "Birke", "Ahorn"}, Sorted(New ListViewStringSort(0, SortOrder.Descending), rows))
    End Sub
End Class
