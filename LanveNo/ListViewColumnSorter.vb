''' <summary>
''' Orders ListViewItems by the text of one subitem, ignoring case.
''' </summary>
Public Class ListViewColumnSorter

    Implements IComparer

    Private ColumnToSort As Integer
    ''' <summary>
    ''' With None, Compare returns 0 for every pair, so no order is imposed.
    ''' </summary>
    Private OrderOfSort As SortOrder
    Private ObjectCompare As CaseInsensitiveComparer
    ' Class constructor
    Public Sub New()
        ' Initialize the column to '0'.
        ColumnToSort = 0

        ' Initialize the sort order to 'none'.
        OrderOfSort = SortOrder.None

        ' Initialize the CaseInsensitiveComparer object.
        ObjectCompare = New CaseInsensitiveComparer()
    End Sub
    ' This method is inherited from the IComparer interface. It compares the two objects passed.
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim Result As Integer
        Dim ListViewX As ListViewItem
        Dim ListViewY As ListViewItem

        ' convert Object to ListViewItem objects.
        ListViewX = CType(x, ListViewItem)
        ' CType throws InvalidCastException if either argument is not a ListViewItem.
        ListViewY = CType(y, ListViewItem)

        ' Compare the two items.
        Result = ObjectCompare.Compare(ListViewX.SubItems(ColumnToSort).Text, _
                                       ListViewY.SubItems(ColumnToSort).Text)

        ' Calculate the correct return value based on the object comparison.
        If (OrderOfSort = SortOrder.Ascending) Then
            ' Ascending sort is selected, return typical result of compare operation.
            Return Result
        ElseIf (OrderOfSort = SortOrder.Descending) Then
            ' Descending sort is selected, return negative result of compare operation.
            Return (-Result)
        Else
            ' Return '0' to indicate they are equal.
            Return 0
        End If
    End Function

    ' SortColumn Property sets/returns the number of the column to sort.
    Public Property SortColumn() As Integer
        Set(ByVal Value As Integer)
            ' No range check. Every compared item needs a subitem at this index, or Compare
            ' throws.
            ColumnToSort = Value
        End Set
        Get
            ' Values are compared as text, so "10" sorts before "9" in ascending order.
            Return ColumnToSort
        End Get
    End Property

    ' Order Property sets/returns the order of sorting to use (none, ascending or descending).
    Public Property Order() As SortOrder
        Set(ByVal Value As SortOrder)
            OrderOfSort = Value
        End Set
        Get
            Return OrderOfSort
        End Get
    End Property
End Class
