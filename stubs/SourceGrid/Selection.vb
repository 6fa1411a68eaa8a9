' Stand-in for SourceGrid's selection: the focused cell and the selected ranges of a grid, shaped
' by the grid's SelectionMode (cell, whole row or whole column), with its change events.

Namespace SourceGrid.Selection

    Public Class SelectionBase

        Private ReadOnly _grid As Grid
        Private ReadOnly _ranges As New List(Of Range)
        Private _active As Position = Position.Empty

        Friend Sub New(grid As Grid)
            _grid = grid
        End Sub

        ''' <summary>Raised when ranges are added to or removed from the selection.</summary>
        Public Event SelectionChanged As RangeRegionChangedEventHandler

        ''' <summary>Raised when the focused cell moves to another row.</summary>
        Public Event FocusRowEntered As RowEventHandler

        ''' <summary>The focused cell, or Position.Empty.</summary>
        Public ReadOnly Property ActivePosition As Position
            Get
                Return _active
            End Get
        End Property

        ''' <summary>
        ''' Focuses the cell and selects it (or its row or column). Any edit in progress is committed
        ''' first. With resetSelection the previous selection is dropped.
        ''' </summary>
        Public Function Focus(pos As Position, resetSelection As Boolean) As Boolean
            If Not _grid.IsValid(pos) Then Return False
            If Not _grid.EndEdit(False) Then _grid.EndEdit(True)
            SelectCore(pos, If(resetSelection, SelectKind.Replace, SelectKind.Add))
            Return True
        End Function

        ''' <summary>True when every cell of the row is selected.</summary>
        Public Function IsSelectedRow(row As Integer) As Boolean
            Dim lastCol As Integer = _grid.ColumnsCount - 1
            If lastCol < 0 Then Return False
            For Each r In _ranges
                If row >= r.Start.Row AndAlso row <= r.End.Row AndAlso r.Start.Column <= 0 AndAlso r.End.Column >= lastCol Then Return True
            Next
            Return False
        End Function

        Public Function GetSelectionRegion() As RangeRegion
            Return New RangeRegion(_ranges)
        End Function

        Friend Function IsSelected(p As Position) As Boolean
            For Each r In _ranges
                If r.Contains(p) Then Return True
            Next
            Return False
        End Function

        Friend Enum SelectKind
            Replace
            Add
            Extend
        End Enum

        ''' <summary>Selection made by the mouse or the keyboard.</summary>
        Friend Sub SelectCore(pos As Position, kind As SelectKind)
            Dim removed As New List(Of Range)
            Dim added As New List(Of Range)
            Dim target As Range
            If kind = SelectKind.Extend AndAlso Not _active.IsEmpty() AndAlso _grid.IsValid(_active) Then
                target = Widen(New Range(_active.Row, _active.Column, pos.Row, pos.Column))
            Else
                target = Widen(New Range(pos.Row, pos.Column, pos.Row, pos.Column))
            End If
            If kind <> SelectKind.Add Then
                removed.AddRange(_ranges)
                _ranges.Clear()
            End If
            If Not _ranges.Contains(target) Then
                _ranges.Add(target)
                If Not removed.Remove(target) Then added.Add(target)
            Else
                added.Clear()
            End If
            Dim oldRow As Integer = _active.Row
            If kind <> SelectKind.Extend OrElse _active.IsEmpty() Then _active = pos
            _grid.Invalidate()
            If added.Count > 0 OrElse removed.Count > 0 Then
                RaiseEvent SelectionChanged(Me, New RangeRegionChangedEventArgs(New RangeRegion(added), New RangeRegion(removed)))
            End If
            If _active.Row <> oldRow AndAlso Not _active.IsEmpty() Then
                RaiseEvent FocusRowEntered(Me, New RowEventArgs(_active.Row))
            End If
        End Sub

        ''' <summary>Drops the whole selection and the focused cell (after the grid changed shape).</summary>
        Friend Sub Reset()
            Dim hadRanges As Boolean = _ranges.Count > 0
            Dim removed As New List(Of Range)(_ranges)
            _ranges.Clear()
            _active = Position.Empty
            If hadRanges Then
                RaiseEvent SelectionChanged(Me, New RangeRegionChangedEventArgs(New RangeRegion(), New RangeRegion(removed)))
            End If
        End Sub

        ' Grows a range to whole rows or columns as the grid's SelectionMode asks.
        Private Function Widen(r As Range) As Range
            Select Case _grid.SelectionMode
                Case GridSelectionMode.Row
                    Return New Range(r.Start.Row, 0, r.End.Row, Math.Max(0, _grid.ColumnsCount - 1))
                Case GridSelectionMode.Column
                    Return New Range(0, r.Start.Column, Math.Max(0, _grid.RowsCount - 1), r.End.Column)
                Case Else
                    Return r
            End Select
        End Function
    End Class

End Namespace
