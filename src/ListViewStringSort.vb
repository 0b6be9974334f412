' Sorts ListView rows by one column's text as strings, ascending unless the Windows Forms
' SortOrder is Descending. The column and direction are set at construction.
Imports System.Collections
Imports System.Windows.Forms

Public Class ListViewStringSort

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
        Dim compareResult As Integer = 0
        If mSortColumn = 0 Then
            ' String.CompareTo is culture-sensitive, so "a" sorts before "B", and digits compare
            ' by character, so "10" comes before "9".
            compareResult = itemX.Text.CompareTo(itemY.Text)
        Else
            compareResult = itemX.SubItems(mSortColumn).Text.CompareTo(itemY.SubItems(mSortColumn).Text)
        End If
        If (mSortOrder = SortOrder.Descending) Then
            compareResult = -compareResult
        End If

        Return compareResult
    End Function

End Class
