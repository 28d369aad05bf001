''' <summary>
''' Sorts ListView rows by the text of the SortColumn subitem, reversed for Descending; with Order
''' None every row compares equal.
''' </summary>
Public Class ListViewColumnSorter
    Implements IComparer

    Public SortColumn As Integer
    Public Order As SortOrder = SortOrder.None

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim result As Integer
        result = String.Compare(CType(x, ListViewItem).SubItems(SortColumn).Text, CType(y, ListViewItem).SubItems(SortColumn).Text)
        If Order = SortOrder.Descending Then Return -result
        If Order = SortOrder.None Then Return 0
        Return result
    End Function
End Class
