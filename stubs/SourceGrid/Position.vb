' Stand-in for SourceGrid's positions, ranges, regions, the selection event arguments, the grid
' enumerations and the cell context that controllers receive.

Namespace SourceGrid

    ''' <summary>How clicking a cell selects: the cell, its whole row or its whole column.</summary>
    Public Enum GridSelectionMode
        Cell
        Row
        Column
    End Enum

    ''' <summary>Storage hint of the grid; kept as set.</summary>
    Public Enum CellOptimizeMode
        ForRows
        ForColumns
    End Enum

    ''' <summary>How a column takes part in automatic sizing.</summary>
    <Flags>
    Public Enum AutoSizeMode
        None = 0
        EnableStretch = 1
        EnableAutoSize = 2
    End Enum

    ''' <summary>A cell address: row and column, both zero based. Empty is (-1, -1).</summary>
    Public Structure Position
        Private ReadOnly _row As Integer
        Private ReadOnly _column As Integer

        Public Shared ReadOnly Empty As New Position(-1, -1)

        Public Sub New(row As Integer, column As Integer)
            _row = row
            _column = column
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return _column
            End Get
        End Property

        Public Function IsEmpty() As Boolean
            Return _row < 0 OrElse _column < 0
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is Position Then Return False
            Dim p As Position = DirectCast(obj, Position)
            Return p._row = _row AndAlso p._column = _column
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (_row * 397) Xor _column
        End Function

        Public Shared Operator =(a As Position, b As Position) As Boolean
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As Position, b As Position) As Boolean
            Return Not a.Equals(b)
        End Operator

        Public Overrides Function ToString() As String
            Return $"{_row};{_column}"
        End Function
    End Structure

    ''' <summary>A rectangle of cells from Start to End, both included.</summary>
    Public Structure Range
        Private ReadOnly _start As Position
        Private ReadOnly _end As Position

        Public Sub New(startRow As Integer, startCol As Integer, endRow As Integer, endCol As Integer)
            _start = New Position(Math.Min(startRow, endRow), Math.Min(startCol, endCol))
            _end = New Position(Math.Max(startRow, endRow), Math.Max(startCol, endCol))
        End Sub

        Public ReadOnly Property Start As Position
            Get
                Return _start
            End Get
        End Property

        Public ReadOnly Property [End] As Position
            Get
                Return _end
            End Get
        End Property

        Friend Function Contains(p As Position) As Boolean
            Return p.Row >= _start.Row AndAlso p.Row <= _end.Row AndAlso p.Column >= _start.Column AndAlso p.Column <= _end.Column
        End Function
    End Structure

    ''' <summary>A set of ranges, such as the cells a selection holds.</summary>
    Public Class RangeRegion
        Implements IEnumerable(Of Range)

        Private ReadOnly _ranges As New List(Of Range)

        Public Sub New()
        End Sub

        Friend Sub New(ranges As IEnumerable(Of Range))
            _ranges.AddRange(ranges)
        End Sub

        Public Function IsEmpty() As Boolean
            Return _ranges.Count = 0
        End Function

        ''' <summary>The rows the region touches, each once, in the order the ranges were added.</summary>
        Public Function GetRowsIndex() As Integer()
            Dim rows As New List(Of Integer)
            Dim seen As New HashSet(Of Integer)
            For Each r In _ranges
                For i As Integer = r.Start.Row To r.End.Row
                    If seen.Add(i) Then rows.Add(i)
                Next
            Next
            Return rows.ToArray()
        End Function

        ''' <summary>Every cell position in the region, each once.</summary>
        Public Function GetCellsPositions() As List(Of Position)
            Dim list As New List(Of Position)
            Dim seen As New HashSet(Of Position)
            For Each r In _ranges
                For i As Integer = r.Start.Row To r.End.Row
                    For j As Integer = r.Start.Column To r.End.Column
                        Dim p As New Position(i, j)
                        If seen.Add(p) Then list.Add(p)
                    Next
                Next
            Next
            Return list
        End Function

        Friend Function Contains(p As Position) As Boolean
            For Each r In _ranges
                If r.Contains(p) Then Return True
            Next
            Return False
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Range) Implements IEnumerable(Of Range).GetEnumerator
            Return _ranges.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>What a selection change added and removed.</summary>
    Public Class RangeRegionChangedEventArgs
        Inherits EventArgs

        Public Sub New(addedRange As RangeRegion, removedRange As RangeRegion)
            Me.AddedRange = addedRange
            Me.RemovedRange = removedRange
        End Sub

        Public ReadOnly Property AddedRange As RangeRegion
        Public ReadOnly Property RemovedRange As RangeRegion
    End Class

    Public Delegate Sub RangeRegionChangedEventHandler(sender As Object, e As RangeRegionChangedEventArgs)

    ''' <summary>The row an event is about.</summary>
    Public Class RowEventArgs
        Inherits EventArgs

        Public Sub New(row As Integer)
            Me.Row = row
        End Sub

        Public ReadOnly Property Row As Integer
    End Class

    Public Delegate Sub RowEventHandler(sender As Object, e As RowEventArgs)

    ''' <summary>The grid, position and cell a controller event is about.</summary>
    Public Structure CellContext
        Private ReadOnly _grid As Grid
        Private ReadOnly _position As Position
        Private ReadOnly _cell As Cells.ICell

        Public Sub New(grid As Grid, position As Position, cell As Cells.ICell)
            _grid = grid
            _position = position
            _cell = cell
        End Sub

        Public ReadOnly Property Grid As Grid
            Get
                Return _grid
            End Get
        End Property

        Public ReadOnly Property Position As Position
            Get
                Return _position
            End Get
        End Property

        Public ReadOnly Property Cell As Cells.ICell
            Get
                Return _cell
            End Get
        End Property

        ''' <summary>Opens the cell's editor; False when the cell has none or it is disabled.</summary>
        Public Function StartEdit() As Boolean
            If _grid Is Nothing Then Return False
            Return _grid.StartEdit(_position)
        End Function
    End Structure

End Namespace
