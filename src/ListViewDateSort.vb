' Compares ListView rows by parsing one column's text as a date, for use as a ListView's item
' sorter. The column and direction are set at construction.
Imports System.Collections
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Public Class ListViewDateSort
    Implements IComparer
    'Sortierung Datum
    Private mSortColumn As Integer
    ''' <summary>
    ''' This is the Windows Forms SortOrder, so None and Ascending both sort oldest first and only
    ''' Descending reverses the order.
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
            compareResult = DateTime.Compare(CDate(itemX.Text), CDate(itemY.Text))
        Else
            compareResult = DateTime.Compare(CDate(itemX.SubItems(mSortColumn).Text), CDate(itemY.SubItems(mSortColumn).Text))
        End If

        If (mSortOrder = SortOrder.Descending) Then
            ' Negating swaps the order, so the -1 returned for an older X becomes 1.
            compareResult = -compareResult
        End If

        Return compareResult
    End Function
End Class
