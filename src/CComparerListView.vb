' Sorts ListView items by several columns at once, keeping a priority list of columns, each with
' its own direction. SetHighestSortPriority reorders or toggles that list, and both Compare entry
' points then walk it from highest to lowest priority. The first column whose texts differ decides
' the order.
Option Strict On
Option Explicit On

Imports System.Collections
Imports VALRETEC.modGlobal

Public Class CComparerListView
    Implements IComparer, IComparer(Of ListViewItem)

    'Column index numbers start at zero
    Private Structure StructColumnData
        Dim ColumnIndex As Integer
        Dim SortAscending As Boolean
    End Structure

    ''' <summary>
    ''' The slot number is the priority, so slot 0 is the first tiebreaker tried and the last slot
    ''' is the final one.
    ''' </summary>
    Private ColumnSortOrder() As StructColumnData 'Index represents the sort priority of this column number

    Public Sub New(ByVal NumberOfColumns As Integer)
        Dim K As Integer

        If NumberOfColumns > 0 Then
            ' Every column starts in its own slot in column order, ascending. A count of zero or
            ' less leaves the array unallocated.
            ReDim ColumnSortOrder(NumberOfColumns - 1)
            For K = 0 To NumberOfColumns - 1
                With ColumnSortOrder(K)
                    .ColumnIndex = K
                    .SortAscending = True
                End With
            Next
        End If
    End Sub

    Public Sub SetHighestSortPriority(ByVal ColumnIndex As Integer)
        ' A Static local keeps the last column passed in between calls. Passing the same column
        ' again only flips its direction.
        Static PreviousColumn As Integer = -1
        Dim NewColumnSortIndex As Integer
        Dim K As Integer

        If ColumnIndex >= 0 And ColumnIndex < ColumnSortOrder.Length Then
            NewColumnSortIndex = ReturnColumnIndexSortPriority(ColumnIndex)

            If ColumnIndex <> PreviousColumn Then
                'New column highest priority
                For K = NewColumnSortIndex To 1 Step -1
                    ColumnSortOrder(K) = ColumnSortOrder(K - 1)
                Next
                ColumnSortOrder(0).ColumnIndex = ColumnIndex
                PreviousColumn = ColumnIndex
            Else
                'Column same as before, so just toggle sort order
                ColumnSortOrder(NewColumnSortIndex).SortAscending = Not ColumnSortOrder(NewColumnSortIndex).SortAscending
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear search that returns the column's priority slot, or -1 if it is not present.
    ''' </summary>
    Private Function ReturnColumnIndexSortPriority(ByVal ColumnIndex As Integer) As Integer
        Dim K As Integer

        For K = 0 To ColumnSortOrder.Length - 1
            If ColumnSortOrder(K).ColumnIndex = ColumnIndex Then
                Return K
            End If
        Next
        Return -1
    End Function

    Public Function CompareListView(x As ListViewItem, y As ListViewItem) As Integer Implements IComparer(Of ListViewItem).Compare
        Dim K As Integer
        Dim ColumnIndex As Integer

        For K = 0 To ColumnSortOrder.Length - 1
            ColumnIndex = ColumnSortOrder(K).ColumnIndex
            ' Compares the sub-item texts as strings, so numbers such as "10" and "9" are ordered
            ' as text.
            If ColumnIndex > -1 And ColumnIndex < x.SubItems.Count And ColumnIndex < y.SubItems.Count Then
                If x.SubItems(ColumnIndex).Text < y.SubItems(ColumnIndex).Text Then
                    Return CInt(IIf(ColumnSortOrder(K).SortAscending, -1, 1))
                ElseIf x.SubItems(ColumnIndex).Text > y.SubItems(ColumnIndex).Text Then
                    Return CInt(IIf(ColumnSortOrder(K).SortAscending, 1, -1))
                End If
            Else
                'Set accordingly because incomplete lists items (lines)
                If x.SubItems.Count < y.SubItems.Count Then
                    ' When either item lacks this column, ascending order puts the item with fewer
                    ' sub-items first.
                    Return CInt(IIf(ColumnSortOrder(K).SortAscending, -1, 1))
                ElseIf x.SubItems.Count > y.SubItems.Count Then
                    Return CInt(IIf(ColumnSortOrder(K).SortAscending, 1, -1))
                End If
            End If
        Next

        'All columns the same
        Return 0
    End Function

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        ' Any object that is not a ListViewItem makes the cast throw.
        Return CompareListView(CType(x, ListViewItem), CType(y, ListViewItem))
    End Function

End Class
