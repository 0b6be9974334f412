' Sorts ListView rows by parsing one column's text as a date. The column and direction are fixed
' at construction. Column 0 reads the item's own text, and any other column reads that subitem.
Imports System.Collections
Imports System.Windows.Forms
Imports Microsoft.VisualBasic


Public Class ListViewColumnSorter
    Implements IComparer

    Private mSortColumn As Integer

    ''' <summary>
    ''' This resolves to the nested enum below, not the Windows Forms SortOrder.
    ''' </summary>
    Private mSortOrder As SortOrder

    Sub New(ByVal sortColumn As Integer, ByVal sortOrder As SortOrder)
        mSortColumn = sortColumn
        mSortOrder = sortOrder
    End Sub
    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim itemX As ListViewItem = CType(x, ListViewItem)
        Dim itemY As ListViewItem = CType(y, ListViewItem)
        Dim compareResult As Integer

        If mSortColumn = 0 Then
            ' Text that CDate cannot parse makes it throw, which aborts the sort.
            compareResult = DateTime.Compare(CDate(itemX.Text), CDate(itemY.Text))
        Else
            compareResult = DateTime.Compare(CDate(itemX.SubItems(mSortColumn).Text), CDate(itemY.SubItems(mSortColumn).Text))
        End If

        If (mSortOrder = SortOrder.Descending) Then
            compareResult = -compareResult
        End If

        Return compareResult


    End Function
    Enum SortOrder
        Ascending
        Descending
    End Enum
End Class
