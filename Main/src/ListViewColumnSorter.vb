Imports System.Collections
Imports System.Windows.Forms

''' <summary>
''' Compares ListViewItems by the text of one column, ignoring case. Text compares as strings, so
''' "10" sorts before "9".
''' </summary>
Public Class ListViewColumnSorter
    Implements System.Collections.IComparer
    Private ColumnToSort As Integer
    Private OrderOfSort As SortOrder
    Private ObjectCompare As CaseInsensitiveComparer

    ' Construct de Default Sort Class
    Public Sub New()
            ' Initialize the column to '0'.
            ColumnToSort = 0

            ' Initialize the sort order to 'none'.
            OrderOfSort = SortOrder.None

            ' Initialize the CaseInsensitiveComparer object.
            ObjectCompare = New CaseInsensitiveComparer()
        End Sub

    ''' <summary>
    ''' SortColumn must be a valid sub-item index for every item, or SubItems throws. With
    ''' SortOrder.None every pair counts as equal.
    ''' </summary>
    Public Function Compare(ByVal x As [Object], ByVal y As [Object]) As Integer Implements System.Collections.IComparer.Compare
        Dim compareResult As Integer
        Dim listviewX As ListViewItem
        Dim listviewY As ListViewItem

        ' Cast the objects to be compared to ListViewItem objects
        listviewX = DirectCast(x, ListViewItem)
        listviewY = DirectCast(y, ListViewItem)

        ' Compare the two items
        compareResult = ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text)

        ' Calculate correct return value based on object comparison
        If OrderOfSort = SortOrder.Ascending Then
            ' Ascending sort is selected, return normal result of compare operation
            Return compareResult
        ElseIf OrderOfSort = SortOrder.Descending Then
            ' Descending sort is selected, return negative result of compare operation
            Return (-compareResult)
        Else
            ' Return '0' to indicate they are equal
            Return 0
        End If
    End Function

    ' Gets or sets the number of the column to which to apply the sorting operation (Defaults to '0')'.
    Public Property SortColumn() As Integer
        Get
            Return ColumnToSort
        End Get
        Set(Value As Integer)
            ColumnToSort = Value
        End Set
    End Property

    ' Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending').
    Public Property Order() As SortOrder
        Get
            Return OrderOfSort
        End Get
        Set(Value As SortOrder)
            OrderOfSort = Value
        End Set
    End Property
End Class
