' Sorts ListView rows by converting one column's text to Decimal and comparing the values,
' reversed when the order is Descending. The column and direction are set at construction.
Imports System.Collections
Imports System.Windows.Forms

Public Class ListViewNumericSort
    Implements IComparer

    Private mSortColumn As Integer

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
            ' CDec follows the current culture's number format, and empty or non-numeric text
            ' throws rather than sorting last.
            compareResult = CDec(itemX.Text).CompareTo(CDec(itemY.Text))
        Else
            compareResult = CDec(itemX.SubItems(mSortColumn).Text).CompareTo(CDec(itemY.SubItems(mSortColumn).Text))
        End If
        If (mSortOrder = SortOrder.Descending) Then
            compareResult = -compareResult
        End If

        Return compareResult
    End Function
End Class
