' Stand-in for SourceGrid.Grid: a Windows Forms control holding rows and columns of cells. It draws
' them through their views (fixed header rows and columns stay in place while the rest scrolls),
' keeps the selection, sorts on a header click, opens a cell's editor (double click, F2 or typing)
' and calls the cell's controllers on mouse down, click, value change and end of edit.
Imports System.ComponentModel
Imports System.Globalization

Namespace SourceGrid

    ''' <summary>One row of a grid: its height and its cells.</summary>
    Public Class RowInfo
        Private ReadOnly _grid As Grid
        Private _height As Integer = Grid.DefaultRowHeight
        Friend Cells As Cells.ICell()
        Friend Index As Integer
        ''' <summary>Any value the caller keeps with the row.</summary>
        Public Property Tag As Object

        Friend Sub New(grid As Grid, columns As Integer)
            _grid = grid
            Cells = New Cells.ICell(Math.Max(0, columns) - 1) {}
        End Sub

        Public Property Height As Integer
            Get
                Return _height
            End Get
            Set(value As Integer)
                _height = Math.Max(0, value)
                _grid.OnLayoutChanged()
            End Set
        End Property
    End Class

    ''' <summary>One column of a grid: its width, name and sizing mode.</summary>
    Public Class ColumnInfo
        Private ReadOnly _grid As Grid
        Private _width As Integer = Grid.DefaultColumnWidth

        Friend Sub New(grid As Grid)
            _grid = grid
        End Sub

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = Math.Max(0, value)
                _grid.OnLayoutChanged()
            End Set
        End Property

        Public Property Name As String
        Public Property AutoSizeMode As AutoSizeMode = AutoSizeMode.EnableStretch Or AutoSizeMode.EnableAutoSize
    End Class

    ''' <summary>The rows of a grid.</summary>
    Public Class RowInfoCollection
        Private ReadOnly _grid As Grid

        Friend Sub New(grid As Grid)
            _grid = grid
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As RowInfo
            Get
                Return _grid.RowList(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _grid.RowList.Count
            End Get
        End Property

        ''' <summary>Inserts an empty row at the index.</summary>
        Public Sub Insert(index As Integer)
            _grid.InsertRow(index)
        End Sub

        ''' <summary>Removes the row at the index with its cells.</summary>
        Public Sub Remove(index As Integer)
            _grid.RemoveRow(index)
        End Sub
    End Class

    ''' <summary>The columns of a grid.</summary>
    Public Class ColumnInfoCollection
        Private ReadOnly _grid As Grid

        Friend Sub New(grid As Grid)
            _grid = grid
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As ColumnInfo
            Get
                Return _grid.ColumnList(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _grid.ColumnList.Count
            End Get
        End Property

        ''' <summary>Sets every auto-sizable column to the width its contents need.</summary>
        Public Sub AutoSizeView()
            _grid.AutoSizeColumnsCore()
        End Sub
    End Class

    <DesignerCategory("Code")>
    Public Class Grid
        Inherits Control

        Friend Const DefaultRowHeight As Integer = 20
        Friend Const DefaultColumnWidth As Integer = 80

        Friend ReadOnly RowList As New List(Of RowInfo)
        Friend ReadOnly ColumnList As New List(Of ColumnInfo)

        Private ReadOnly _rows As RowInfoCollection
        Private ReadOnly _columns As ColumnInfoCollection
        Private ReadOnly _selection As Global.SourceGrid.Selection.SelectionBase
        Private ReadOnly _vScroll As New VScrollBar()
        Private ReadOnly _hScroll As New HScrollBar()
        Private ReadOnly _toolTip As New ToolTip()

        Private _fixedRows As Integer
        Private _fixedColumns As Integer
        Private _selectionMode As GridSelectionMode = GridSelectionMode.Cell
        Private _autoStretch As Boolean
        Private _borderStyle As System.Windows.Forms.BorderStyle = System.Windows.Forms.BorderStyle.None
        Private _toolTipText As String = String.Empty

        ' Layout, computed on demand: row tops, column lefts (with stretching), data area.
        Private _layoutValid As Boolean
        Private _rowTop As Integer() = {0}
        Private _colLeft As Integer() = {0}
        Private _dataArea As Rectangle
        Private _fixedHeight As Integer
        Private _fixedWidth As Integer
        Private _inLayout As Boolean

        ' Edit in progress.
        Private _editor As Cells.Editors.EditorBase
        Private _editCell As Cells.ICell
        Private _editPos As Position = Position.Empty
        Private _endingEdit As Boolean

        ' Mouse state.
        Private _mouseDownPos As Position = Position.Empty
        Private _tipPos As Position = Position.Empty
        Friend HotPosition As Position = Position.Empty
        Friend PressedPosition As Position = Position.Empty

        ' Sort state.
        Friend SortColumn As Integer = -1
        Friend SortAscending As Boolean = True

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.StandardDoubleClick, True)
            _rows = New RowInfoCollection(Me)
            _columns = New ColumnInfoCollection(Me)
            _selection = New Global.SourceGrid.Selection.SelectionBase(Me)
            BackColor = SystemColors.Window
            TabStop = True
            _vScroll.Visible = False
            _hScroll.Visible = False
            _vScroll.TabStop = False
            _hScroll.TabStop = False
            AddHandler _vScroll.ValueChanged, AddressOf Scroll_ValueChanged
            AddHandler _hScroll.ValueChanged, AddressOf Scroll_ValueChanged
            Controls.Add(_vScroll)
            Controls.Add(_hScroll)
        End Sub

#Region "Properties"

        Public ReadOnly Property Rows As RowInfoCollection
            Get
                Return _rows
            End Get
        End Property

        Public ReadOnly Property Columns As ColumnInfoCollection
            Get
                Return _columns
            End Get
        End Property

        Public ReadOnly Property Selection As Global.SourceGrid.Selection.SelectionBase
            Get
                Return _selection
            End Get
        End Property

        Public ReadOnly Property RowsCount As Integer
            Get
                Return RowList.Count
            End Get
        End Property

        Public ReadOnly Property ColumnsCount As Integer
            Get
                Return ColumnList.Count
            End Get
        End Property

        ''' <summary>Rows at the top that stay in place while the others scroll (headers).</summary>
        Public Property FixedRows As Integer
            Get
                Return _fixedRows
            End Get
            Set(value As Integer)
                _fixedRows = Math.Max(0, value)
                OnLayoutChanged()
            End Set
        End Property

        ''' <summary>Columns at the left that stay in place while the others scroll.</summary>
        Public Property FixedColumns As Integer
            Get
                Return _fixedColumns
            End Get
            Set(value As Integer)
                _fixedColumns = Math.Max(0, value)
                OnLayoutChanged()
            End Set
        End Property

        Public Property SelectionMode As GridSelectionMode
            Get
                Return _selectionMode
            End Get
            Set(value As GridSelectionMode)
                _selectionMode = value
                Invalidate()
            End Set
        End Property

        ''' <summary>A click on a header cell sorts the rows below the fixed rows by that column.</summary>
        Public Property EnableSort As Boolean

        ''' <summary>
        ''' This stub only stores the value. Nothing here reads it, and cells are always kept in
        ''' per-row arrays. In SourceGrid the setting chooses how the grid stores its cells.
        ''' </summary>
        Public Property OptimizeMode As CellOptimizeMode = CellOptimizeMode.ForRows

        ''' <summary>When the columns are narrower than the grid, the stretchable ones share the rest.</summary>
        Public Property AutoStretchColumnsToFitWidth As Boolean
            Get
                Return _autoStretch
            End Get
            Set(value As Boolean)
                _autoStretch = value
                OnLayoutChanged()
            End Set
        End Property

        Public Property BorderStyle As System.Windows.Forms.BorderStyle
            Get
                Return _borderStyle
            End Get
            Set(value As System.Windows.Forms.BorderStyle)
                _borderStyle = value
                OnLayoutChanged()
            End Set
        End Property

        ''' <summary>Shown when the mouse rests on a cell that has no tool tip of its own.</summary>
        Public Property ToolTipText As String
            Get
                Return _toolTipText
            End Get
            Set(value As String)
                _toolTipText = If(value, String.Empty)
            End Set
        End Property

        Default Public Property Item(row As Integer, column As Integer) As Cells.ICell
            Get
                Return RowList(row).Cells(column)
            End Get
            Set(value As Cells.ICell)
                If column < 0 OrElse column >= ColumnList.Count Then Throw New ArgumentOutOfRangeException(NameOf(column))
                Dim ri As RowInfo = RowList(row)
                If _editCell IsNot Nothing AndAlso _editPos.Row = row AndAlso _editPos.Column = column Then EndEdit(True)
                Detach(ri.Cells(column))
                ri.Cells(column) = value
                Dim c = TryCast(value, Cells.Cell)
                If c IsNot Nothing Then
                    c.OwnerGrid = Me
                    c.OwnerRow = ri
                    c.OwnerColumn = column
                End If
                Invalidate()
            End Set
        End Property

#End Region

#Region "Structure"

        ''' <summary>Sets the number of rows and columns, keeping the cells that still fit.</summary>
        Public Sub [Redim](rowsCount As Integer, columnsCount As Integer)
            rowsCount = Math.Max(0, rowsCount)
            columnsCount = Math.Max(0, columnsCount)
            EndEdit(True)
            While RowList.Count > rowsCount
                Dim ri As RowInfo = RowList(RowList.Count - 1)
                For Each c In ri.Cells
                    Detach(c)
                Next
                RowList.RemoveAt(RowList.Count - 1)
            End While
            While ColumnList.Count > columnsCount
                ColumnList.RemoveAt(ColumnList.Count - 1)
            End While
            While ColumnList.Count < columnsCount
                ColumnList.Add(New ColumnInfo(Me))
            End While
            For Each ri In RowList
                If ri.Cells.Length <> columnsCount Then
                    For i As Integer = columnsCount To ri.Cells.Length - 1
                        Detach(ri.Cells(i))
                    Next
                    Array.Resize(ri.Cells, columnsCount)
                End If
            Next
            While RowList.Count < rowsCount
                RowList.Add(New RowInfo(Me, columnsCount))
            End While
            If _fixedRows > rowsCount Then _fixedRows = rowsCount
            If _fixedColumns > columnsCount Then _fixedColumns = columnsCount
            If SortColumn >= columnsCount Then SortColumn = -1
            Reindex()
            _selection.Reset()
            OnLayoutChanged()
        End Sub

        Friend Sub InsertRow(index As Integer)
            EndEdit(True)
            RowList.Insert(index, New RowInfo(Me, ColumnList.Count))
            Reindex()
            _selection.Reset()
            OnLayoutChanged()
        End Sub

        Friend Sub RemoveRow(index As Integer)
            EndEdit(True)
            Dim ri As RowInfo = RowList(index)
            For Each c In ri.Cells
                Detach(c)
            Next
            RowList.RemoveAt(index)
            If _fixedRows > RowList.Count Then _fixedRows = RowList.Count
            Reindex()
            _selection.Reset()
            OnLayoutChanged()
        End Sub

        Private Sub Reindex()
            For i As Integer = 0 To RowList.Count - 1
                RowList(i).Index = i
            Next
        End Sub

        Private Sub Detach(cell As Cells.ICell)
            Dim c = TryCast(cell, Cells.Cell)
            If c IsNot Nothing AndAlso c.OwnerGrid Is Me Then
                c.OwnerGrid = Nothing
                c.OwnerRow = Nothing
            End If
        End Sub

        Friend Function IsValid(p As Position) As Boolean
            Return p.Row >= 0 AndAlso p.Column >= 0 AndAlso p.Row < RowList.Count AndAlso p.Column < ColumnList.Count
        End Function

        Private Function CellAt(p As Position) As Cells.ICell
            If Not IsValid(p) Then Return Nothing
            Return RowList(p.Row).Cells(p.Column)
        End Function

        Private Function PositionOf(cell As Cells.ICell, fallback As Position) As Position
            Dim c = TryCast(cell, Cells.Cell)
            If c IsNot Nothing AndAlso c.OwnerGrid Is Me AndAlso c.OwnerRow IsNot Nothing Then Return New Position(c.OwnerRow.Index, c.OwnerColumn)
            Return fallback
        End Function

#End Region

#Region "Sizing"

        ''' <summary>Sets columns to the width and rows to the height their contents need.</summary>
        Public Sub AutoSizeCells()
            Dim cache As New Dictionary(Of String, Size)
            AutoSizeColumnsCore(cache)
            For Each ri In RowList
                Dim h As Integer = 0
                For c As Integer = 0 To ri.Cells.Length - 1
                    Dim cell = ri.Cells(c)
                    If cell Is Nothing Then Continue For
                    h = Math.Max(h, ViewOf(cell).Measure(cell, Me, cache).Height)
                Next
                If h > 0 Then ri.Height = Math.Max(h, DefaultRowHeight)
            Next
        End Sub

        Friend Sub AutoSizeColumnsCore(Optional cache As Dictionary(Of String, Size) = Nothing)
            If cache Is Nothing Then cache = New Dictionary(Of String, Size)
            For c As Integer = 0 To ColumnList.Count - 1
                If (ColumnList(c).AutoSizeMode And AutoSizeMode.EnableAutoSize) = 0 Then Continue For
                Dim w As Integer = 0
                For Each ri In RowList
                    Dim cell = ri.Cells(c)
                    If cell Is Nothing Then Continue For
                    w = Math.Max(w, ViewOf(cell).Measure(cell, Me, cache).Width)
                Next
                If w > 0 Then ColumnList(c).Width = w
            Next
        End Sub

        Friend Function ViewOf(cell As Cells.ICell) As Cells.Views.Cell
            Dim v = TryCast(cell.View, Cells.Views.Cell)
            Return If(v, Cells.Views.Cell.DefaultView)
        End Function

#End Region

#Region "Layout"

        Friend Sub OnLayoutChanged()
            _layoutValid = False
            Invalidate()
        End Sub

        Private ReadOnly Property InnerArea As Rectangle
            Get
                Dim r As Rectangle = ClientRectangle
                Select Case _borderStyle
                    Case System.Windows.Forms.BorderStyle.FixedSingle : r.Inflate(-1, -1)
                    Case System.Windows.Forms.BorderStyle.Fixed3D : r.Inflate(-2, -2)
                End Select
                If r.Width < 0 Then r.Width = 0
                If r.Height < 0 Then r.Height = 0
                Return r
            End Get
        End Property

        ''' <summary>Computes row and column offsets, stretching and scroll bars.</summary>
        Private Sub EnsureLayout()
            If _layoutValid OrElse _inLayout Then Return
            _inLayout = True
            Try
                Dim inner As Rectangle = InnerArea
                Dim nR As Integer = RowList.Count
                Dim nC As Integer = ColumnList.Count
                Dim fr As Integer = Math.Min(_fixedRows, nR)
                Dim fc As Integer = Math.Min(_fixedColumns, nC)

                Dim tops(nR) As Integer
                For i As Integer = 0 To nR - 1
                    tops(i + 1) = tops(i) + RowList(i).Height
                Next
                Dim widths(Math.Max(0, nC) - 1) As Integer
                Dim totalW As Integer = 0
                For i As Integer = 0 To nC - 1
                    widths(i) = ColumnList(i).Width
                    totalW += widths(i)
                Next
                Dim totalH As Integer = tops(nR)

                Dim sbW As Integer = SystemInformation.VerticalScrollBarWidth
                Dim sbH As Integer = SystemInformation.HorizontalScrollBarHeight
                Dim needV As Boolean = totalH > inner.Height
                Dim needH As Boolean = False
                For pass As Integer = 0 To 1
                    Dim availW As Integer = inner.Width - If(needV, sbW, 0)
                    Dim effW As Integer = totalW
                    If _autoStretch AndAlso totalW < availW Then effW = availW
                    needH = effW > availW
                    Dim availH As Integer = inner.Height - If(needH, sbH, 0)
                    needV = totalH > availH
                Next

                Dim area As New Rectangle(inner.Left, inner.Top, Math.Max(0, inner.Width - If(needV, sbW, 0)), Math.Max(0, inner.Height - If(needH, sbH, 0)))

                If _autoStretch AndAlso totalW < area.Width AndAlso nC > 0 Then
                    Dim stretchable As New List(Of Integer)
                    For i As Integer = 0 To nC - 1
                        If (ColumnList(i).AutoSizeMode And AutoSizeMode.EnableStretch) <> 0 Then stretchable.Add(i)
                    Next
                    If stretchable.Count > 0 Then
                        Dim extra As Integer = area.Width - totalW
                        Dim share As Integer = extra \ stretchable.Count
                        For Each i In stretchable
                            widths(i) += share
                        Next
                        widths(stretchable(stretchable.Count - 1)) += extra - share * stretchable.Count
                    End If
                End If

                Dim lefts(nC) As Integer
                For i As Integer = 0 To nC - 1
                    lefts(i + 1) = lefts(i) + widths(i)
                Next

                _rowTop = tops
                _colLeft = lefts
                _dataArea = area
                _fixedHeight = tops(fr)
                _fixedWidth = lefts(fc)

                ' Scroll bars: the scrolled content is what lies below/right of the fixed part.
                Dim contentH As Integer = totalH - _fixedHeight
                Dim viewH As Integer = Math.Max(1, area.Height - _fixedHeight)
                _vScroll.Visible = needV
                If needV Then
                    _vScroll.SetBounds(area.Right, inner.Top, sbW, area.Height)
                    _vScroll.Minimum = 0
                    _vScroll.Maximum = Math.Max(0, contentH - 1)
                    _vScroll.LargeChange = viewH
                    _vScroll.SmallChange = DefaultRowHeight
                    If _vScroll.Value > Math.Max(0, contentH - viewH) Then _vScroll.Value = Math.Max(0, contentH - viewH)
                Else
                    _vScroll.Value = 0
                End If
                Dim contentW As Integer = lefts(nC) - _fixedWidth
                Dim viewW As Integer = Math.Max(1, area.Width - _fixedWidth)
                _hScroll.Visible = needH
                If needH Then
                    _hScroll.SetBounds(inner.Left, area.Bottom, area.Width, sbH)
                    _hScroll.Minimum = 0
                    _hScroll.Maximum = Math.Max(0, contentW - 1)
                    _hScroll.LargeChange = viewW
                    _hScroll.SmallChange = 20
                    If _hScroll.Value > Math.Max(0, contentW - viewW) Then _hScroll.Value = Math.Max(0, contentW - viewW)
                Else
                    _hScroll.Value = 0
                End If
                _layoutValid = True
            Finally
                _inLayout = False
            End Try
        End Sub

        Private ReadOnly Property FixedRowCount As Integer
            Get
                Return Math.Min(_fixedRows, RowList.Count)
            End Get
        End Property

        Private ReadOnly Property FixedColumnCount As Integer
            Get
                Return Math.Min(_fixedColumns, ColumnList.Count)
            End Get
        End Property

        ''' <summary>The on-screen rectangle of a cell (it may lie outside the visible area).</summary>
        Private Function CellRectangle(p As Position) As Rectangle
            ' In this stub every cell covers exactly one row and one column, so its rectangle
            ' never grows. SourceGrid widens a cell's rectangle over its RowSpan and ColumnSpan.
            EnsureLayout()
            Dim y As Integer = _dataArea.Top + _rowTop(p.Row) - If(p.Row < FixedRowCount, 0, _vScroll.Value)
            Dim x As Integer = _dataArea.Left + _colLeft(p.Column) - If(p.Column < FixedColumnCount, 0, _hScroll.Value)
            Return New Rectangle(x, y, _colLeft(p.Column + 1) - _colLeft(p.Column), _rowTop(p.Row + 1) - _rowTop(p.Row))
        End Function

        ' Index i with offsets(i) <= value < offsets(i + 1), or -1.
        Private Shared Function FindIndex(offsets As Integer(), value As Integer, first As Integer, last As Integer) As Integer
            If value < 0 OrElse first > last Then Return -1
            Dim lo As Integer = first, hi As Integer = last
            While lo <= hi
                Dim m As Integer = (lo + hi) \ 2
                If value < offsets(m) Then
                    hi = m - 1
                ElseIf value >= offsets(m + 1) Then
                    lo = m + 1
                Else
                    Return m
                End If
            End While
            Return -1
        End Function

        ''' <summary>The cell under a point of the control, or Position.Empty.</summary>
        Public Function PositionAtPoint(p As Point) As Position
            EnsureLayout()
            If Not _dataArea.Contains(p) Then Return Position.Empty
            Dim fr As Integer = FixedRowCount, fc As Integer = FixedColumnCount
            Dim y As Integer = p.Y - _dataArea.Top
            Dim row As Integer
            If y < _fixedHeight Then
                row = FindIndex(_rowTop, y, 0, fr - 1)
            Else
                row = FindIndex(_rowTop, y + _vScroll.Value, fr, RowList.Count - 1)
            End If
            Dim x As Integer = p.X - _dataArea.Left
            Dim col As Integer
            If x < _fixedWidth Then
                col = FindIndex(_colLeft, x, 0, fc - 1)
            Else
                col = FindIndex(_colLeft, x + _hScroll.Value, fc, ColumnList.Count - 1)
            End If
            If row < 0 OrElse col < 0 Then Return Position.Empty
            Return New Position(row, col)
        End Function

        ''' <summary>Scrolls so that the cell is in view.</summary>
        Public Sub ShowCell(position As Position, ignorePartial As Boolean)
            If Not IsValid(position) Then Return
            EnsureLayout()
            If position.Row >= FixedRowCount AndAlso _vScroll.Visible Then
                Dim top As Integer = _rowTop(position.Row) - _fixedHeight
                Dim bottom As Integer = _rowTop(position.Row + 1) - _fixedHeight
                Dim view As Integer = _dataArea.Height - _fixedHeight
                Dim v As Integer = _vScroll.Value
                If top < v Then
                    v = top
                ElseIf bottom > v + view AndAlso Not (ignorePartial AndAlso top < v + view) Then
                    v = Math.Min(top, bottom - view)
                End If
                _vScroll.Value = Math.Max(0, Math.Min(v, Math.Max(0, _vScroll.Maximum - _vScroll.LargeChange + 1)))
            End If
            If position.Column >= FixedColumnCount AndAlso _hScroll.Visible Then
                Dim left As Integer = _colLeft(position.Column) - _fixedWidth
                Dim right As Integer = _colLeft(position.Column + 1) - _fixedWidth
                Dim view As Integer = _dataArea.Width - _fixedWidth
                Dim h As Integer = _hScroll.Value
                If left < h Then
                    h = left
                ElseIf right > h + view AndAlso Not (ignorePartial AndAlso left < h + view) Then
                    h = Math.Min(left, right - view)
                End If
                _hScroll.Value = Math.Max(0, Math.Min(h, Math.Max(0, _hScroll.Maximum - _hScroll.LargeChange + 1)))
            End If
        End Sub

        Public Sub InvalidateRange(range As Range)
            If Not IsValid(range.Start) OrElse Not IsValid(range.End) Then
                Invalidate()
                Return
            End If
            Dim a As Rectangle = CellRectangle(range.Start)
            Dim b As Rectangle = CellRectangle(range.End)
            Invalidate(Rectangle.Union(a, b))
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            _layoutValid = False
            EnsureLayout()
            RepositionEditor()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            OnLayoutChanged()
        End Sub

        Private Sub Scroll_ValueChanged(sender As Object, e As EventArgs)
            RepositionEditor()
            Invalidate()
        End Sub

#End Region

#Region "Painting"

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            EnsureLayout()
            Dim g As Graphics = e.Graphics
            Using b As New SolidBrush(BackColor)
                g.FillRectangle(b, ClientRectangle)
            End Using
            Dim nR As Integer = RowList.Count, nC As Integer = ColumnList.Count
            If nR > 0 AndAlso nC > 0 Then
                Dim fr As Integer = FixedRowCount, fc As Integer = FixedColumnCount
                Dim a As Rectangle = _dataArea
                Dim scrollRows As Rectangle = Rectangle.FromLTRB(a.Left, a.Top + _fixedHeight, a.Right, a.Bottom)
                Dim fixedRowsBand As Rectangle = New Rectangle(a.Left, a.Top, a.Width, Math.Min(_fixedHeight, a.Height))
                Dim scrollCols As Rectangle = Rectangle.FromLTRB(a.Left + _fixedWidth, a.Top, a.Right, a.Bottom)
                Dim fixedColsBand As Rectangle = New Rectangle(a.Left, a.Top, Math.Min(_fixedWidth, a.Width), a.Height)

                Dim firstRow As Integer = FindIndex(_rowTop, _fixedHeight + _vScroll.Value, fr, nR - 1)
                Dim lastRow As Integer = FindIndex(_rowTop, Math.Min(_rowTop(nR) - 1, _vScroll.Value + a.Height - 1), fr, nR - 1)
                If lastRow < 0 Then lastRow = nR - 1
                Dim firstCol As Integer = FindIndex(_colLeft, _fixedWidth + _hScroll.Value, fc, nC - 1)
                Dim lastCol As Integer = FindIndex(_colLeft, Math.Min(_colLeft(nC) - 1, _hScroll.Value + a.Width - 1), fc, nC - 1)
                If lastCol < 0 Then lastCol = nC - 1

                PaintBlock(g, Rectangle.Intersect(scrollRows, scrollCols), firstRow, lastRow, firstCol, lastCol)
                PaintBlock(g, Rectangle.Intersect(scrollRows, fixedColsBand), firstRow, lastRow, 0, fc - 1)
                PaintBlock(g, Rectangle.Intersect(fixedRowsBand, scrollCols), 0, fr - 1, firstCol, lastCol)
                PaintBlock(g, Rectangle.Intersect(fixedRowsBand, fixedColsBand), 0, fr - 1, 0, fc - 1)
            End If
            If _vScroll.Visible AndAlso _hScroll.Visible Then
                g.FillRectangle(SystemBrushes.Control, New Rectangle(_dataArea.Right, _dataArea.Bottom, _vScroll.Width, _hScroll.Height))
            End If
            Select Case _borderStyle
                Case System.Windows.Forms.BorderStyle.FixedSingle
                    ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
                Case System.Windows.Forms.BorderStyle.Fixed3D
                    ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken)
            End Select
            MyBase.OnPaint(e)
        End Sub

        Private Sub PaintBlock(g As Graphics, clip As Rectangle, r1 As Integer, r2 As Integer, c1 As Integer, c2 As Integer)
            If clip.Width <= 0 OrElse clip.Height <= 0 OrElse r1 < 0 OrElse c1 < 0 OrElse r2 < r1 OrElse c2 < c1 Then Return
            Dim state = g.Save()
            Try
                g.SetClip(clip)
                Dim active As Position = _selection.ActivePosition
                For r As Integer = r1 To r2
                    Dim cells = RowList(r).Cells
                    For c As Integer = c1 To c2
                        Dim cell = cells(c)
                        If cell Is Nothing Then Continue For
                        Dim p As New Position(r, c)
                        Dim rect As Rectangle = CellRectangle(p)
                        If rect.Width <= 0 OrElse rect.Height <= 0 Then Continue For
                        If p = _editPos Then Continue For
                        ViewOf(cell).DrawCell(g, rect, cell, Me, p, _selection.IsSelected(p), p = active AndAlso Focused)
                    Next
                Next
            Finally
                g.Restore(state)
            End Try
        End Sub

#End Region

#Region "Editing"

        ''' <summary>Opens the editor of the cell; False when the cell has no enabled editor.</summary>
        Friend Function StartEdit(pos As Position, Optional initialText As String = Nothing) As Boolean
            If _editor IsNot Nothing AndAlso pos = _editPos Then Return True
            If Not EndEdit(False) Then Return False
            Dim cell = CellAt(pos)
            If cell Is Nothing Then Return False
            Dim editor = cell.Editor
            If editor Is Nothing OrElse Not editor.EnableEdit Then Return False
            If editor.EditingGrid IsNot Nothing AndAlso editor.EditingGrid IsNot Me Then editor.EditingGrid.EndEdit(False)
            ShowCell(pos, False)
            Dim ctl As Control = editor.EditControl()
            If ctl.Parent IsNot Me Then Controls.Add(ctl)
            Dim v = ViewOf(cell)
            ctl.Font = v.EffectiveFont(Me)
            Dim tb = TryCast(ctl, TextBox)
            If tb IsNot Nothing Then
                Select Case v.TextAlignment
                    Case DevAge.Drawing.ContentAlignment.MiddleRight : tb.TextAlign = HorizontalAlignment.Right
                    Case DevAge.Drawing.ContentAlignment.MiddleCenter : tb.TextAlign = HorizontalAlignment.Center
                    Case Else : tb.TextAlign = HorizontalAlignment.Left
                End Select
            End If
            _editor = editor
            _editCell = cell
            _editPos = pos
            editor.EditingGrid = Me
            editor.SetEditValue(cell.Value, cell.DisplayText)
            If initialText IsNot Nothing Then editor.SetInitialText(initialText)
            RepositionEditor()
            ctl.Visible = True
            ctl.BringToFront()
            ctl.Focus()
            Invalidate()
            Return True
        End Function

        Private Sub RepositionEditor()
            If _editor Is Nothing Then Return
            If Not IsValid(_editPos) Then Return
            Dim r As Rectangle = Rectangle.Intersect(CellRectangle(_editPos), _dataArea)
            Dim ctl As Control = _editor.EditControl()
            If TypeOf ctl Is TextBox AndAlso r.Height > ctl.PreferredSize.Height Then
                ' A single-line text box keeps its own height: centre it in the cell.
                Dim h As Integer = ctl.PreferredSize.Height
                r = New Rectangle(r.X + 2, r.Y + (r.Height - h) \ 2, Math.Max(0, r.Width - 4), h)
            End If
            ctl.Bounds = r
        End Sub

        ''' <summary>
        ''' Ends the edit in progress. A commit converts the edited text and stores it as the cell's
        ''' value, then calls the controllers' OnEditEnded. Text that cannot be converted keeps the
        ''' editor open (or, when focus left it, drops the edit) and returns False.
        ''' </summary>
        Friend Function EndEdit(cancel As Boolean, Optional focusLeft As Boolean = False) As Boolean
            If _editor Is Nothing OrElse _endingEdit Then Return True
            _endingEdit = True
            Try
                Dim newValue As Object = Nothing
                Dim commit As Boolean = False
                If Not cancel Then
                    If _editor.TryGetValue(newValue) Then
                        commit = True
                    ElseIf Not focusLeft Then
                        Return False
                    End If
                End If
                Dim editor = _editor
                Dim cell = _editCell
                Dim pos = _editPos
                Dim ctl As Control = editor.EditControl()
                Dim hadFocus As Boolean = ctl.ContainsFocus
                _editor = Nothing
                _editCell = Nothing
                _editPos = Position.Empty
                editor.EditingGrid = Nothing
                If hadFocus Then Focus()
                ctl.Visible = False
                Invalidate()
                If commit Then
                    cell.Value = newValue
                    If TypeOf cell Is Cells.Cell AndAlso DirectCast(cell, Cells.Cell).OwnerGrid Is Me Then
                        Dim ctx As New CellContext(Me, PositionOf(cell, pos), cell)
                        For Each ctrl In cell.Controller.Snapshot()
                            ctrl.OnEditEnded(ctx, EventArgs.Empty)
                        Next
                    End If
                End If
                Return True
            Finally
                _endingEdit = False
            End Try
        End Function

        Friend Sub OnCellValueChanged(cell As Cells.Cell)
            If cell.OwnerRow Is Nothing Then Return
            Dim pos As New Position(cell.OwnerRow.Index, cell.OwnerColumn)
            Dim ctx As New CellContext(Me, pos, cell)
            For Each ctrl In cell.Controller.Snapshot()
                ctrl.OnValueChanged(ctx, EventArgs.Empty)
            Next
            Invalidate()
        End Sub

        Private Function IsEditable(p As Position) As Boolean
            Dim cell = CellAt(p)
            Return cell IsNot Nothing AndAlso cell.Editor IsNot Nothing AndAlso cell.Editor.EnableEdit
        End Function

#End Region

#Region "Sorting"

        Private Function IsSortHeader(p As Position) As Boolean
            If Not EnableSort OrElse p.Row < 0 OrElse p.Row >= FixedRowCount Then Return False
            Dim h = TryCast(CellAt(p), Cells.ColumnHeader)
            Return h IsNot Nothing AndAlso h.AutomaticSortEnabled
        End Function

        ''' <summary>Sorts the rows below the fixed rows by the column; the same column again reverses.</summary>
        Private Sub SortByColumn(column As Integer)
            EndEdit(False)
            Dim ascending As Boolean = If(SortColumn = column, Not SortAscending, True)
            Dim fr As Integer = FixedRowCount
            Dim body = RowList.Skip(fr).ToList()
            Dim cmp As New ValueComparer()
            Dim sorted As List(Of RowInfo)
            If ascending Then
                sorted = body.OrderBy(Function(ri) ri.Cells(column), cmp).ToList()
            Else
                sorted = body.OrderByDescending(Function(ri) ri.Cells(column), cmp).ToList()
            End If
            RowList.RemoveRange(fr, body.Count)
            RowList.AddRange(sorted)
            SortColumn = column
            SortAscending = ascending
            Reindex()
            _selection.Reset()
            Invalidate()
        End Sub

        ' Numbers compare as numbers, dates as dates, anything else as text; empty cells go first.
        Private Class ValueComparer
            Implements IComparer(Of Cells.ICell)

            Public Function Compare(x As Cells.ICell, y As Cells.ICell) As Integer Implements IComparer(Of Cells.ICell).Compare
                Dim a As Object = If(x Is Nothing, Nothing, x.Value)
                Dim b As Object = If(y Is Nothing, Nothing, y.Value)
                Dim ea As Boolean = a Is Nothing OrElse a Is DBNull.Value OrElse (TypeOf a Is String AndAlso CStr(a).Length = 0)
                Dim eb As Boolean = b Is Nothing OrElse b Is DBNull.Value OrElse (TypeOf b Is String AndAlso CStr(b).Length = 0)
                If ea OrElse eb Then Return If(ea, 0, 1) - If(eb, 0, 1)
                Dim da As Decimal, db As Decimal
                If AsDecimal(a, da) AndAlso AsDecimal(b, db) Then Return da.CompareTo(db)
                Dim ta As Date, tb As Date
                If AsDate(a, ta) AndAlso AsDate(b, tb) Then Return ta.CompareTo(tb)
                Return String.Compare(Convert.ToString(a, CultureInfo.CurrentCulture), Convert.ToString(b, CultureInfo.CurrentCulture), StringComparison.CurrentCultureIgnoreCase)
            End Function

            Private Shared Function AsDecimal(v As Object, ByRef d As Decimal) As Boolean
                Select Case Type.GetTypeCode(v.GetType())
                    Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                         TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                        Try
                            d = Convert.ToDecimal(v, CultureInfo.CurrentCulture)
                            Return True
                        Catch
                            Return False
                        End Try
                    Case TypeCode.String
                        Return Decimal.TryParse(CStr(v), NumberStyles.Number Or NumberStyles.AllowCurrencySymbol, CultureInfo.CurrentCulture, d)
                End Select
                Return False
            End Function

            Private Shared Function AsDate(v As Object, ByRef d As Date) As Boolean
                If TypeOf v Is Date Then
                    d = CDate(v)
                    Return True
                End If
                Return TypeOf v Is String AndAlso Date.TryParse(CStr(v), CultureInfo.CurrentCulture, DateTimeStyles.None, d)
            End Function
        End Class

#End Region

#Region "Mouse and keyboard"

        Private Function ContextAt(p As Position) As CellContext
            Return New CellContext(Me, p, CellAt(p))
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            EndEdit(False, True)
            If CanFocus AndAlso Not Focused Then Focus()
            Dim pos As Position = PositionAtPoint(e.Location)
            _mouseDownPos = pos
            If IsValid(pos) Then
                If e.Button = MouseButtons.Left Then PressedPosition = pos
                If Not IsSortHeader(pos) Then
                    If e.Button = MouseButtons.Left Then
                        If (ModifierKeys And Keys.Control) = Keys.Control Then
                            _selection.SelectCore(pos, Global.SourceGrid.Selection.SelectionBase.SelectKind.Add)
                        ElseIf (ModifierKeys And Keys.Shift) = Keys.Shift Then
                            _selection.SelectCore(pos, Global.SourceGrid.Selection.SelectionBase.SelectKind.Extend)
                        Else
                            _selection.SelectCore(pos, Global.SourceGrid.Selection.SelectionBase.SelectKind.Replace)
                        End If
                    ElseIf Not _selection.IsSelected(pos) Then
                        _selection.SelectCore(pos, Global.SourceGrid.Selection.SelectionBase.SelectKind.Replace)
                    End If
                End If
                Dim cell = CellAt(pos)
                If cell IsNot Nothing Then
                    Dim ctx = ContextAt(pos)
                    For Each ctrl In cell.Controller.Snapshot()
                        ctrl.OnMouseDown(ctx, e)
                    Next
                End If
                Invalidate()
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If Not PressedPosition.IsEmpty() Then
                PressedPosition = Position.Empty
                Invalidate()
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            Dim pos As Position = PositionAtPoint(PointToClient(MousePosition))
            If IsValid(pos) AndAlso pos = _mouseDownPos Then
                If IsSortHeader(pos) Then
                    SortByColumn(pos.Column)
                Else
                    Dim cell = CellAt(pos)
                    Dim chk = TryCast(cell, Cells.CheckBox)
                    If chk IsNot Nothing AndAlso pos.Row >= FixedRowCount Then chk.Toggle()
                    If cell IsNot Nothing AndAlso CellAt(pos) Is cell Then
                        Dim ctx = ContextAt(pos)
                        For Each ctrl In cell.Controller.Snapshot()
                            ctrl.OnClick(ctx, e)
                        Next
                    End If
                End If
            End If
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            Dim pos As Position = PositionAtPoint(PointToClient(MousePosition))
            If IsValid(pos) AndAlso pos.Row >= FixedRowCount AndAlso IsEditable(pos) Then StartEdit(pos)
            MyBase.OnDoubleClick(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            Dim pos As Position = PositionAtPoint(e.Location)
            If pos <> HotPosition Then
                Dim old = HotPosition
                HotPosition = pos
                If (IsValid(old) AndAlso TypeOf CellAt(old) Is Cells.Button) OrElse (IsValid(pos) AndAlso TypeOf CellAt(pos) Is Cells.Button) Then Invalidate()
            End If
            If pos <> _tipPos Then
                _tipPos = pos
                Dim tip As String = _toolTipText
                Dim c = TryCast(CellAt(pos), Cells.Cell)
                If c IsNot Nothing AndAlso Not String.IsNullOrEmpty(c.ToolTipText) Then tip = c.ToolTipText
                _toolTip.SetToolTip(Me, tip)
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            If Not HotPosition.IsEmpty() Then
                HotPosition = Position.Empty
                Invalidate()
            End If
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            If _vScroll.Visible Then
                Dim lines As Integer = Math.Max(1, SystemInformation.MouseWheelScrollLines)
                Dim v As Integer = _vScroll.Value - Math.Sign(e.Delta) * lines * DefaultRowHeight
                _vScroll.Value = Math.Max(0, Math.Min(v, Math.Max(0, _vScroll.Maximum - _vScroll.LargeChange + 1)))
            End If
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse RowList.Count = 0 OrElse ColumnList.Count = 0 Then Return
            Dim a As Position = _selection.ActivePosition
            If a.IsEmpty() Then a = New Position(Math.Min(FixedRowCount, RowList.Count - 1), 0)
            Dim row As Integer = a.Row, col As Integer = a.Column
            Dim pageRows As Integer = Math.Max(1, (_dataArea.Height - _fixedHeight) \ DefaultRowHeight)
            Select Case e.KeyCode
                Case Keys.Up : row -= 1
                Case Keys.Down : row += 1
                Case Keys.Left : col -= 1
                Case Keys.Right : col += 1
                Case Keys.PageUp : row -= pageRows
                Case Keys.PageDown : row += pageRows
                Case Keys.Home : row = FixedRowCount
                Case Keys.End : row = RowList.Count - 1
                Case Keys.F2
                    StartEdit(a)
                    e.Handled = True
                    Return
                Case Keys.Space
                    Dim chk = TryCast(CellAt(a), Cells.CheckBox)
                    If chk IsNot Nothing AndAlso a.Row >= FixedRowCount Then
                        chk.Toggle()
                        e.Handled = True
                    End If
                    Return
                Case Else
                    Return
            End Select
            row = Math.Max(Math.Min(FixedRowCount, RowList.Count - 1), Math.Min(row, RowList.Count - 1))
            col = Math.Max(0, Math.Min(col, ColumnList.Count - 1))
            Dim target As New Position(row, col)
            Dim kind = If(e.Shift, Global.SourceGrid.Selection.SelectionBase.SelectKind.Extend, Global.SourceGrid.Selection.SelectionBase.SelectKind.Replace)
            _selection.SelectCore(target, kind)
            ShowCell(target, False)
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse Char.IsControl(e.KeyChar) OrElse e.KeyChar = " "c AndAlso TypeOf CellAt(_selection.ActivePosition) Is Cells.CheckBox Then Return
            Dim a As Position = _selection.ActivePosition
            If IsValid(a) AndAlso a.Row >= FixedRowCount AndAlso IsEditable(a) Then
                If StartEdit(a, e.KeyChar.ToString()) Then e.Handled = True
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub

#End Region

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _toolTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
