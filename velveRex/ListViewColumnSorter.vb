' This class is an implementation of the 'IComparer' interface.
Public Class ListViewColumnSorter
    Implements IComparer
    ' Specifies the column to be sorted
    Private ColumnToSort As Integer
    ' Specifies the order in which to sort (i.e. 'Ascending').
    Private OrderOfSort As SortOrder
    ' Case insensitive comparer object
    Private ObjectCompare As CaseInsensitiveComparer

    ' Class constructor.  Initializes various elements
    Public Sub New()
        ' Initialize the column to '0'.
        ColumnToSort = 0

        ' Initialize the sort order to 'none'.
        OrderOfSort = SortOrder.None

        ' Initialize the CaseInsensitiveComparer object.
        ObjectCompare = New CaseInsensitiveComparer
    End Sub

    ' This method is inherited from the IComparer interface.  It compares the two objects passed.
    ' X:      First object to be compared
    ' Y:      Second object to be compared
    ' The result of the comparison ("more than", "equal to", or "less than").
    '
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim compareResult As Integer
        Dim listviewX As ListViewItem = CType(x, ListViewItem)
        Dim listviewY As ListViewItem = CType(y, ListViewItem)

        ' Compare the two items
        Dim objectX As String
        ' Rows with fewer subitems than the sort column compare as empty text instead of throwing.
        If listviewX.SubItems.Count <= ColumnToSort Then
            objectX = ""
        Else
            objectX = listviewX.SubItems(ColumnToSort).Text
        End If

        Dim objectY As String
        If listviewY.SubItems.Count <= ColumnToSort Then
            objectY = ""
        Else
            objectY = listviewY.SubItems(ColumnToSort).Text
        End If

        'Determine whether the sort order is ascending.
        If Me.OrderOfSort = SortOrder.Ascending Then
            ' Do we need to compare numbers

            If IsNumeric(objectX) And IsNumeric(objectY) Then
                ' Numbers are compared only when both values parse as numbers; otherwise dates,
                ' then text, are tried. For example "9" and "10" sort as 9, 10 here, but as "10",
                ' "9" when compared as text.
                compareResult = CDbl(objectX).CompareTo(CDbl(objectY))
            ElseIf IsDate(objectX) And IsDate(objectY) Then
                ' Dates are parsed with the current culture, the same one IsDate checked them
                ' against.
                compareResult = DateTime.Parse(objectX).CompareTo(DateTime.Parse(objectY))
            Else
                ' Text comparison is culture-aware and case-sensitive.
                compareResult = String.Compare(objectX, objectY)
            End If
            Return (compareResult)
        Else
            ' Larger before smaller numbers 
            If IsNumeric(objectX) And IsNumeric(objectY) Then
                ' Any order other than Ascending, including None, sorts descending by swapping the
                ' arguments.
                compareResult = CDbl(objectY).CompareTo(CDbl(objectX))
            ElseIf IsDate(objectX) And IsDate(objectY) Then
                compareResult = DateTime.Parse(objectY).CompareTo(DateTime.Parse(objectX))
            Else
                compareResult = String.Compare(objectY, objectX)
            End If
            Return (compareResult)
        End If
    End Function

    ' Gets or sets the number of the column to which to apply the sorting operation (Defaults to '0').
    Public Property SortColumn() As Integer
        Set(ByVal Value As Integer)
            ColumnToSort = Value
        End Set
        Get
            Return ColumnToSort
        End Get
    End Property

    ' Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending').
    Public Property Order() As SortOrder
        Set(ByVal Value As SortOrder)
            OrderOfSort = Value
        End Set
        Get
            Return OrderOfSort
        End Get
    End Property

End Class
