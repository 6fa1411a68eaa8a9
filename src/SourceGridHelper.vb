' Loads a DataTable into a SourceGrid, exports the grid to an .xlsx file, and reads back selection
' and cell values. All members share one layout: row 0 holds the headers and data starts at row 1.
' CargarDatos writes rows at index + 1, ExportarAExcel reads row 0 as headers and rows from 1 on,
' and ObtenerFilasSeleccionadas ignores row 0. CargarDatos builds the header row first and only
' afterwards resizes the grid for the data rows.
Imports System.IO
Imports SourceGrid
Imports SourceGrid.Cells
Imports SourceGrid.Cells.Views

Public Module SourceGridHelper

    Public Sub ConfigurarColumnas(grid As Grid, columnas As String(), Optional anchos As Integer() = Nothing, Optional alineaciones As DevAge.Drawing.ContentAlignment() = Nothing)
        ' Resizing to a single row drops any earlier data rows, and FixedRows = 1 keeps the header
        ' row from scrolling.
        grid.Redim(1, columnas.Length)
        grid.FixedRows = 1

        For i As Integer = 0 To columnas.Length - 1
            Dim header As New Cells.ColumnHeader(columnas(i))
            ' Alignment falls back to MiddleCenter past the end of alineaciones, so with two
            ' alignments and three columns the third header is centered.
            header.View = New SourceGrid.Cells.Views.ColumnHeader() With {
                .BackColor = System.Drawing.SystemColors.ControlDark,
                .ForeColor = System.Drawing.Color.Black,
                .Font = New Drawing.Font("Segoe UI", 9, Drawing.FontStyle.Bold),
                .TextAlignment = If(alineaciones IsNot Nothing AndAlso i < alineaciones.Length, alineaciones(i), DevAge.Drawing.ContentAlignment.MiddleCenter)
        }

            grid(0, i) = header

            ' Only columns covered by anchos get an explicit width; the others keep their default
            ' width.
            If anchos IsNot Nothing AndAlso i < anchos.Length Then
                grid.Columns(i).Width = anchos(i)
            End If
        Next
        grid.AutoStretchColumnsToFitWidth = True
        grid.AutoSizeCells()
    End Sub

    Public Sub CargarDatos(grid As Grid, dt As DataTable, Optional configuracionColumnas As Action(Of Grid) = Nothing)
        ' An empty table leaves just the header row, and a null table leaves no columns at all; no
        ' header cells are written in either case.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            grid.Redim(1, If(dt Is Nothing, 0, dt.Columns.Count))
            Exit Sub
        End If

        ' A custom callback must set up the headers itself, but the Redim below still forces the
        ' column count to dt.Columns.Count.
        If configuracionColumnas IsNot Nothing Then
            ' Usar configuración personalizada
            configuracionColumnas(grid)
        Else
            ' Autogenerar encabezados
            Dim columnas(dt.Columns.Count - 1) As String
            For i As Integer = 0 To dt.Columns.Count - 1
                columnas(i) = dt.Columns(i).ColumnName
            Next
            ConfigurarColumnas(grid, columnas)
        End If

        ' Redimensionar filas (1 encabezado + N datos)
        grid.Redim(dt.Rows.Count + 1, dt.Columns.Count)

        ' Rellenar celdas
        For fila As Integer = 0 To dt.Rows.Count - 1
            For col As Integer = 0 To dt.Columns.Count - 1
                Dim celda As New Cells.Cell(dt.Rows(fila)(col))
                celda.View = New Cells.Views.Cell() With {
                .TextAlignment = DevAge.Drawing.ContentAlignment.MiddleLeft
            }
                ' Data goes one row down because row 0 belongs to the header.
                grid(fila + 1, col) = celda
            Next
        Next
        grid.AutoSizeCells()
    End Sub
    Public Function ExportarAExcel(grid As SourceGrid.Grid, Optional nombreArchivo As String = Nothing) As String
        ' Validar que haya datos
        If grid.RowsCount <= 1 Then
            ' A grid with only its header row counts as empty.
            Throw New InvalidOperationException("La grilla está vacía, no hay datos para exportar.")
        End If

        ' Definir archivo por defecto
        If String.IsNullOrEmpty(nombreArchivo) Then
            ' The name is stamped to the second, so two exports within the same second target the
            ' same file.
            nombreArchivo = Path.Combine(Path.GetTempPath(), $"Export_{Date.Now:yyyyMMdd_HHmmss}.xlsx")
        End If

        ' Crear hoja
        Dim hoja As New XlsxHoja("Hoja1")

        ' Encabezados
        For c As Integer = 0 To grid.ColumnsCount - 1
            ' A missing header cell or a null DisplayText both become an empty string, so each
            ' column keeps its header slot.
            Dim headerText As String = If(grid(0, c) IsNot Nothing, grid(0, c).DisplayText, "")
            hoja.Encabezados.Add(If(headerText, ""))
        Next

        ' Filas de datos
        For r As Integer = 1 To grid.RowsCount - 1
            ' Empty grid cells stay Nothing in this array.
            Dim fila(grid.ColumnsCount - 1) As Object
            For c As Integer = 0 To grid.ColumnsCount - 1
                If grid(r, c) IsNot Nothing Then
                    ' The exported value comes from the text the grid shows, not from the cell's
                    ' underlying Value.
                    fila(c) = XlsxHoja.InterpretarTexto(grid(r, c).DisplayText)
                End If
            Next
            hoja.Filas.Add(fila)
        Next

        ' Guardar archivo
        Return XlsxWriter.GuardarXlsx(nombreArchivo, New List(Of XlsxHoja) From {hoja})
    End Function
    Public Sub ExportarYAbrirExcel(grid As SourceGrid.Grid, Optional nombreArchivo As String = Nothing)
        Dim rutaArchivo As String = ExportarAExcel(grid, nombreArchivo)
        ExcelXmlExporter.OpenWithSpreadsheetApp(rutaArchivo)

    End Sub
    Public Function ObtenerFilasSeleccionadas(grid As SourceGrid.Grid) As Integer
        Dim filasSeleccionadas As New HashSet(Of Integer)

        ' The HashSet counts each row once, so three selected cells in row 2 and one in row 5 give
        ' 2. The header row is excluded.
        For Each pos In grid.Selection.GetSelectionRegion().GetCellsPositions()
            If pos.Row > 0 Then
                filasSeleccionadas.Add(pos.Row)
            End If
        Next

        Return filasSeleccionadas.Count
    End Function

    Public Function ObtenerValorCelda(grid As SourceGrid.Grid, fila As Integer, columna As Integer) As Object
        ' An empty position returns Nothing rather than failing.
        If grid(fila, columna) IsNot Nothing Then
            Return grid(fila, columna).Value
        Else
            Return Nothing
        End If
    End Function
    Public Sub LimpiarGrid(grid As SourceGrid.Grid)
        ' Unlike the empty-data case in CargarDatos, this also removes the header row.
        grid.Redim(0, 0)
    End Sub

End Module
