' Compares ListView rows for IComparer-based sorting, either by one column's text or by check
' state, and reverses the result for descending order.
Imports System.Collections
Imports System.Windows.Forms

Public Class ListViewItemComparer
    Implements IComparer
    Private col As Integer
    Private order As SortOrder
    Private sortoncheckstate As Boolean

    ''' <summary>
    ''' Defaults to the first column, ascending, compared by text.
    ''' </summary>
    Public Sub New()
        col = 0
        order = SortOrder.Ascending
    End Sub

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder, Optional ByVal bSortOncheCkstate As Boolean = False)
        col = column
        Me.order = order
        sortoncheckstate = bSortOncheCkstate
    End Sub

    ''' <summary>
    ''' Text comparison is culture-aware. With sortoncheckstate set, Checked is compared as the
    ''' strings "False" and "True", so unchecked rows sort first when ascending. Any order other
    ''' than Descending sorts ascending.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim returnVal As Integer = -1

        If sortoncheckstate = True Then
            returnVal = String.Compare((CType(x, ListViewItem).Checked.ToString), CType(y, ListViewItem).Checked.ToString)

        Else
            returnVal = String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)

        End If


        If (order = SortOrder.Descending) Then
            returnVal *= -1
        End If
        Return returnVal
    End Function
End Class
