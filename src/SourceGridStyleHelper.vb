Imports SourceGrid
Imports SourceGrid.Cells.Views
Imports DevAge.Drawing
Imports DevAge.Drawing.VisualElements

''' <summary>
''' Every grid takes its look from these tokens, so changing one here changes it wherever the helper
''' is applied.
''' </summary>
Public Module SourceGridStyleHelper

    ' ──────────────────────────────────────────────────────────────────────────
    '  Design tokens  (single source of truth)
    ' ──────────────────────────────────────────────────────────────────────────

    ' Brand / accent
    Public ReadOnly Property AccentColor As Color = Color.FromArgb(37, 99, 145)

    ' Header band
    Public ReadOnly Property HeaderBackColor As Color = Color.FromArgb(242, 244, 247)
    Public ReadOnly Property HeaderForeColor As Color = Color.FromArgb(31, 45, 61)
    Public ReadOnly Property HeaderBorderColor As Color = Color.FromArgb(208, 213, 221)
    Public ReadOnly Property HeaderTopBorderColor As Color = Color.FromArgb(208, 213, 221)

    ' Data rows
    Public ReadOnly Property RowEvenColor As Color = Color.White
    Public ReadOnly Property RowOddColor As Color = Color.FromArgb(248, 250, 253)
    Public ReadOnly Property GridLineColor As Color = Color.FromArgb(229, 231, 235)
    Public ReadOnly Property GridBorderColor As Color = Color.FromArgb(208, 213, 221)

    ' Editable cells
    Public ReadOnly Property EditableBackColor As Color = Color.White
    Public ReadOnly Property EditableBorderColor As Color = Color.FromArgb(220, 222, 226)
    Public ReadOnly Property EditableTextColor As Color = Color.FromArgb(33, 37, 41)

    ' Lookup / search cells
    Public ReadOnly Property LookupBackColor As Color = Color.FromArgb(248, 251, 255)
    Public ReadOnly Property LookupBorderColor As Color = Color.FromArgb(220, 222, 226)
    Public ReadOnly Property LookupTextColor As Color = Color.FromArgb(13, 71, 161)

    ' Read-only / info
    Public ReadOnly Property ReadOnlyForeColor As Color = Color.FromArgb(21, 101, 192)
    Public ReadOnly Property TotalForeColor As Color = Color.FromArgb(13, 110, 106)

    ' Cell button (for Cells.Button columns)
    Public ReadOnly Property CellButtonBackColor As Color = Color.FromArgb(240, 240, 240)
    Public ReadOnly Property CellButtonHoverColor As Color = Color.FromArgb(204, 228, 247)
    Public ReadOnly Property CellButtonPressedColor As Color = Color.FromArgb(0, 120, 215)
    Public ReadOnly Property CellButtonBorderColor As Color = Color.FromArgb(173, 173, 173)
    Public ReadOnly Property CellButtonForeColor As Color = Color.FromArgb(33, 37, 41)

    ' Typography  (Segoe UI 9 is the native modern choice for Windows desktop)
    Public ReadOnly Property HeaderFont As Font = New Font("Segoe UI Semibold", 9.0F, FontStyle.Bold)
    Public ReadOnly Property CellFont As Font = New Font("Segoe UI", 9.0F)
    Public ReadOnly Property CellBoldFont As Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)

    ' Geometry
    Public ReadOnly Property HeaderRowHeight As Integer = 24
    Public ReadOnly Property DataRowHeight As Integer = 20

    ' ──────────────────────────────────────────────────────────────────────────
    '  Control-level styling
    ' ──────────────────────────────────────────────────────────────────────────

    Public Sub AplicarEstiloBase(grid As Grid, Optional respetarSelectionMode As Boolean = False)
        If grid Is Nothing Then Exit Sub

        ' Grid background
        grid.BackColor = Color.White
        grid.Font = CellFont

        ' Selection model (skip for forms with custom selection, e.g. CierreDia active row tint)
        If Not respetarSelectionMode Then
            grid.SelectionMode = GridSelectionMode.Row
        End If

        ' Columns fill the full width
        grid.AutoStretchColumnsToFitWidth = True

        ' Standard single-line border around the panel
        grid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    End Sub

    ' Lightweight variant: keeps the user's selection mode.
    ' Use for list-style grids with rich per-cell views (e.g. CierreDia, tiles, toggles).
    Public Sub AplicarEstiloListado(grid As Grid)
        ' This only skips the selection mode. Background, font, stretching and border are still
        ' applied.
        AplicarEstiloBase(grid, respetarSelectionMode:=True)
    End Sub

    ' ──────────────────────────────────────────────────────────────────────────
    '  Cell view factories
    ' ──────────────────────────────────────────────────────────────────────────

    Private Function CrearBorde(left As BorderLine, top As BorderLine, right As BorderLine, bottom As BorderLine) As RectangleBorder
        ' The argument order is left, top, right, bottom, matching RectangleBorder.
        Return New RectangleBorder(left, top, right, bottom)
    End Function

    Public Function ObtenerHeaderView() As Cells.Views.ColumnHeader
        Dim view As New Cells.Views.ColumnHeader()
        view.Font = HeaderFont
        view.ForeColor = HeaderForeColor
        view.BackColor = HeaderBackColor
        view.TextAlignment = DevAge.Drawing.ContentAlignment.MiddleLeft

        ' Header bottom border: thicker accent line
        Dim topLine As New BorderLine(HeaderBorderColor, 1.0F)
        Dim thinLine As New BorderLine(GridLineColor, 1.0F)
        Dim bottomLine As New BorderLine(AccentColor, 2.0F)
        view.Border = CrearBorde(thinLine, topLine, thinLine, bottomLine)

        Return view
    End Function

    Public Function ObtenerVistaSoloLectura(Optional alineacion As DevAge.Drawing.ContentAlignment = DevAge.Drawing.ContentAlignment.MiddleLeft) As Cell
        Dim view As New Cell()
        view.Font = CellFont
        view.ForeColor = ReadOnlyForeColor
        view.TextAlignment = alineacion
        view.Border = CrearBordeFila()
        Return view
    End Function

    Public Function ObtenerVistaEditable(Optional alineacion As DevAge.Drawing.ContentAlignment = DevAge.Drawing.ContentAlignment.MiddleRight) As Cell
        Dim view As New Cell()
        view.Font = CellFont
        view.BackColor = EditableBackColor
        view.ForeColor = EditableTextColor
        view.TextAlignment = alineacion
        view.Border = CrearBordeInput(EditableBorderColor)
        Return view
    End Function

    Public Function ObtenerVistaLookup(Optional alineacion As DevAge.Drawing.ContentAlignment = DevAge.Drawing.ContentAlignment.MiddleLeft) As Cell
        Dim view As New Cell()
        view.Font = CellFont
        view.BackColor = LookupBackColor
        view.ForeColor = LookupTextColor
        view.TextAlignment = alineacion
        view.Border = CrearBordeInput(LookupBorderColor)
        Return view
    End Function

    Public Function ObtenerVistaTotal() As Cell
        Dim view As New Cell()
        view.Font = CellBoldFont
        view.ForeColor = TotalForeColor
        view.TextAlignment = DevAge.Drawing.ContentAlignment.MiddleRight
        view.Border = CrearBordeFila()
        Return view
    End Function

    Public Function ObtenerVistaBoton() As ButtonThemed
        Dim btn As New ButtonThemed()
        btn.Style = DevAge.Drawing.ButtonStyle.Normal
        Return btn
    End Function

    ' Cell button styling - for columns using Cells.Button instead of Cells.Cell.
    Public Sub EstilizarCellButton(cellBtn As Cells.Button)
        If cellBtn Is Nothing Then Exit Sub
        ' If building the view fails, the button keeps whatever view it already had.
        Try
            Dim view As New Cells.Views.Button()
            view.Font = CellFont
            view.BackColor = CellButtonBackColor
            view.ForeColor = CellButtonForeColor
            view.TextAlignment = DevAge.Drawing.ContentAlignment.MiddleCenter
            view.Border = CrearBordeInput(CellButtonBorderColor)
            cellBtn.View = view
        Catch
            ' Styling failed; silently skip.
        End Try
    End Sub

    ' ──────────────────────────────────────────────────────────────────────────
    '  Border factories
    ' ──────────────────────────────────────────────────────────────────────────

    Private Function CrearBordeFila() As RectangleBorder
        Return New RectangleBorder(New BorderLine(GridLineColor, 1.0F))
    End Function

    Private Function CrearBordeInput(colorBorde As Color) As RectangleBorder
        Dim line As New BorderLine(colorBorde, 1.0F)
        Return CrearBorde(line, line, line, line)
    End Function

    ' ──────────────────────────────────────────────────────────────────────────
    '  Row height & banding
    ' ──────────────────────────────────────────────────────────────────────────

    ''' <summary>Apply standard header/data row heights.</summary>
    Public Sub AplicarAlturasEstandar(grid As Grid)
        If grid Is Nothing Then Exit Sub
        Try
            ' Rows below FixedRows count as header rows. An exception stops the loop and leaves
            ' earlier rows already resized.
            For i As Integer = 0 To grid.RowsCount - 1
                If i < grid.FixedRows Then
                    grid.Rows(i).Height = HeaderRowHeight
                Else
                    grid.Rows(i).Height = DataRowHeight
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Orchestration: row heights, column auto-fit, banded data rows.
    ''' Only repaints the alternate fill when no user-defined color is detected,
    ''' so we never nuke a form-level row tint (e.g. CierreDia active row).
    ''' </summary>
    Public Sub AplicarBanding(grid As Grid)
        ' Heights and widths are set before banding. PintarFilasAlternas only swaps cell views, so
        ' its result does not depend on this order.
        AplicarAlturasEstandar(grid)
        AutoAjustarColumnas(grid, 60, 320, True)
        PintarFilasAlternas(grid)
    End Sub

    ''' <summary>
    ''' Paints alternating data rows with a soft tinted background. Idempotent.
    ''' Skips when there are no data rows and skips cells already painted
    ''' with a non-default color.
    ''' </summary>
    Public Sub PintarFilasAlternas(grid As Grid)
        ' A grid with only header rows has nothing to band.
        If grid Is Nothing OrElse grid.RowsCount <= grid.FixedRows Then Exit Sub
        Try
            For r As Integer = grid.FixedRows To grid.RowsCount - 1
                ' Even-indexed data rows stay default white
                If (r - grid.FixedRows) Mod 2 = 0 Then Continue For
                For c As Integer = 0 To grid.ColumnsCount - 1
                    Dim celda = grid(r, c)
                    If celda Is Nothing Then Continue For
                    ' Skip cell button columns; tinting breaks the button visual.
                    If TypeOf celda Is Cells.Button Then Continue For
                    Dim cellView = TryCast(celda.View, Cell)
                    If cellView Is Nothing Then Continue For
                    ' Skip cells that already carry a user-defined back color
                    If Not cellView.BackColor.IsEmpty AndAlso cellView.BackColor.ToArgb <> Color.White.ToArgb Then Continue For
                    ' The view is replaced instead of changing its BackColor. Other cells that
                    ' share the same view object keep their look.
                    celda.View = ClonarVista(cellView, RowOddColor)
                Next
            Next
            grid.Invalidate()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The clone keeps only font, fore colour, alignment and border. Any other setting on the
    ''' source view is dropped.
    ''' </summary>
    Private Function ClonarVista(origen As Cell, fondo As Color) As Cell
        Dim v As New Cell()
        v.Font = origen.Font
        v.ForeColor = origen.ForeColor
        v.TextAlignment = origen.TextAlignment
        v.Border = origen.Border
        v.BackColor = fondo
        Return v
    End Function

    ' ──────────────────────────────────────────────────────────────────────────
    '  Grid utilities — Selection helpers
    ' ──────────────────────────────────────────────────────────────────────────

    ''' <summary>
    ''' Returns the index of the currently selected row (never row 0), or -1
    ''' when nothing is selected.
    ''' Tries, in order:
    '''   1. ActivePosition.Row
    '''   2. Scan each row via IsSelectedRow
    '''   3. Fall back to GetSelectionRegion().GetRowsIndex()
    ''' </summary>
    Public Function FilaSeleccionada(grid As Grid) As Integer
        ' Row 0 is always treated as the header here, whatever FixedRows is. With fewer than two
        ' rows there is no data row.
        If grid Is Nothing OrElse grid.RowsCount <= 1 Then Return -1

        ' ActivePosition tracks the last cell touched by the user
        Try
            Dim pos = grid.Selection.ActivePosition
            ' A position of 0 or below, or past the last row, counts as no active row, and the
            ' next strategy is tried.
            If pos.Row > 0 AndAlso pos.Row < grid.RowsCount Then Return pos.Row
        Catch
        End Try

        ' Scan every data row for a selected state
        Try
            For r As Integer = 1 To grid.RowsCount - 1
                If grid.Selection.IsSelectedRow(r) Then Return r
            Next
        Catch
        End Try

        ' Fall back to the selection region
        Try
            Dim idxs = grid.Selection.GetSelectionRegion().GetRowsIndex()
            If idxs IsNot Nothing Then
                For Each idx In idxs
                    ' The first in-range index in the region's order wins.
                    If idx > 0 AndAlso idx < grid.RowsCount Then Return idx
                Next
            End If
        Catch
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Returns the string value at the given column index of the currently
    ''' selected data row. Returns String.Empty when nothing is selected.
    ''' </summary>
    Public Function ValorFilaSeleccionada(grid As Grid, Optional columna As Integer = 0) As String
        Dim r = FilaSeleccionada(grid)
        ' No selection, a Nothing value and a failed read all return String.Empty. Callers cannot
        ' tell these cases apart.
        If r < 0 Then Return String.Empty
        Try
            Dim cell = grid(r, columna)
            If cell Is Nothing OrElse cell.Value Is Nothing Then Return String.Empty
            Return Convert.ToString(cell.Value)
        Catch
            Return String.Empty
        End Try
    End Function

    ' ──────────────────────────────────────────────────────────────────────────
    '  Column auto-width
    ' ──────────────────────────────────────────────────────────────────────────

    ''' <summary>
    ''' Auto-sizes every column to its content, clamped to [anchoMinimo, anchoMaximo] px
    ''' plus 12 px of padding. When rellenarSobrante is True and the computed total
    ''' is smaller than the available grid client width, the extra pixels are added
    ''' to the widest column so the grid fills its container.
    ''' </summary>
    Public Sub AutoAjustarColumnas(grid As Grid, Optional anchoMinimo As Integer = 60, Optional anchoMaximo As Integer = 320, Optional rellenarSobrante As Boolean = True)
        If grid Is Nothing OrElse grid.ColumnsCount = 0 Then Exit Sub
        Try
            ' AutoSizeView gives the content widths first. The clamp and padding below adjust
            ' those widths.
            grid.Columns.AutoSizeView()
            Dim total As Integer = 0
            Dim widestIndex As Integer = 0
            Dim widestWidth As Integer = -1
            For i As Integer = 0 To grid.ColumnsCount - 1
                Dim w As Integer = grid.Columns(i).Width
                If w < anchoMinimo Then w = anchoMinimo
                If w > anchoMaximo Then w = anchoMaximo
                ' Breathing room so text isn't clipped
                w += 12
                grid.Columns(i).Width = w
                total += w
                ' The strict comparison means the first of several equally wide columns receives
                ' the leftover space.
                If w > widestWidth Then
                    widestWidth = w
                    widestIndex = i
                End If
            Next

            ' Fill leftover space: add remainder to widest column.
            If rellenarSobrante Then
                ' This leaves room for the vertical scrollbar plus 4 px for the border. For
                ' example, a client width of 900 with a 17 px scrollbar gives 879.
                Dim available As Integer = grid.ClientSize.Width - SystemInformation.VerticalScrollBarWidth - 4
                ' Columns are only ever widened here, never shrunk. Grids already wider than the
                ' space keep their widths and scroll.
                If available > total Then
                    ' For example, columns of 72, 150 and 332 total 554. With 879 available, the
                    ' 332 column grows by 325 to 657.
                    grid.Columns(widestIndex).Width += (available - total)
                End If
            End If
        Catch
        End Try
    End Sub
End Module
