Imports System.Globalization

''' <summary>
''' Fills a Details-view ListView from a query, formats each cell by its runtime type, colors
''' rows or cells by status words, and sorts columns using the type name stored in each header's
''' Tag.
''' </summary>
Module ModListview

    Private groupTables As Hashtable()

    Private groupColumn As Integer = 0

    Private ReadOnly COLOR_EXITO As Color = Color.FromArgb(230, 245, 230)     ' Verde pastel suave
    Private ReadOnly COLOR_CUIDADO As Color = Color.FromArgb(255, 250, 220)   ' Amarillo pastel
    Private ReadOnly COLOR_ERROR As Color = Color.FromArgb(255, 230, 230)     ' Rojo coral pastel
    Private ReadOnly COLOR_ALTERNADO As Color = Color.FromArgb(248, 248, 248) ' Gris muy claro para filas alternadas
    Private ReadOnly COLOR_INFO As Color = Color.FromArgb(220, 240, 255)
    Private ReadOnly COLOR_VACIO As Color = Color.FromArgb(255, 160, 150)

    ''' <summary>
    ''' When Check is True and a column caption equals Campo, that column gets an empty 25-pixel
    ''' header and its value sets each row's Checked state. icono is the image index given to
    ''' every item.
    ''' </summary>
    Public Sub ListViewLS(ByRef ListView As ListView, sql As String, Optional Check As Boolean = False, Optional Campo As String = "", Optional icono As Integer = 0, Optional EstadoCol As Integer = -1)
        Dim enActualizacion As Boolean = False
        Try
            Dim DS As New DataSet()
            Cursor.Current = Cursors.WaitCursor
            DS = BDTools.CargaDS(sql)
            ' This exits before BeginUpdate, so the list keeps its previous contents. The
            ' Finally block still restores the cursor and hides the progress bar.
            If DS Is Nothing OrElse DS.Tables.Count = 0 Then Exit Sub
            ListView.BeginUpdate()
            enActualizacion = True
            With ListView
                .Items.Clear()
                .Columns.Clear()
                .View = View.Details
                .FullRowSelect = True
                .GridLines = True
                .MultiSelect = False
                .HideSelection = False
                .CheckBoxes = Check
                .UseCompatibleStateImageBehavior = False
                ' CREACIÓN DE COLUMNAS
                For col As Integer = 0 To DS.Tables(0).Columns.Count - 1
                    Dim ColumnCaption As String = DS.Tables(0).Columns(col).Caption
                    ' A column with a blank caption gets an empty header.
                    If String.IsNullOrWhiteSpace(ColumnCaption) Then
                        ColumnCaption = ""
                    End If
                    Dim HeaderText As String = Replace(ColumnCaption, "_", " ")
                    If Campo = DS.Tables(0).Columns(col).Caption And Check = True Then
                        ' Columna de CheckBox especial
                        .Columns.Add("", 25)
                    Else
                        ' Columnas normales
                        .Columns.Add(HeaderText)
                    End If
                    ' Detección del tipo de datos para controlar alineación
                    If DS.Tables(0).Rows.Count > 0 Then
                        ' The type comes from the first row only. A DBNull there makes the Tag
                        ' "DBNull", so the column sorts as text and is not right-aligned. With
                        ' no rows, the Tag stays empty and SortMyListView ignores the column
                        ' unless ForceSort is set.
                        Dim tipoColumna As Type = DS.Tables(0).Rows(0).Item(col).GetType()
                        .Columns(.Columns.Count - 1).Tag = tipoColumna.Name ' Para el sorter
                        If tipoColumna Is GetType(Int32) OrElse
                           tipoColumna Is GetType(Decimal) OrElse
                           tipoColumna Is GetType(Double) OrElse
                           tipoColumna Is GetType(Single) OrElse
                           tipoColumna Is GetType(Long) OrElse
                           tipoColumna Is GetType(Int16) OrElse tipoColumna Is GetType(Byte) Then
                            .Columns(.Columns.Count - 1).TextAlign = HorizontalAlignment.Right
                        End If
                    End If
                Next
            End With

            ' PROCESAMIENTO DE FILAS
            Dim PrimerCampo As String = ""
            Dim col_value As Integer = 0
            Dim count As Integer = DS.Tables(0).Rows.Count

            ' If the Campo column is column 0, the item's own text is empty. Otherwise column
            ' 0 becomes the item text. Subitems always start at column 1.
            For Li As Integer = 0 To count - 1
                Dim R As DataRow = DS.Tables(0).Rows(Li)
                Dim colInicio As Integer = 1

                For col As Integer = 0 To DS.Tables(0).Columns.Count - 1
                    If Campo = DS.Tables(0).Columns(col).Caption And Check = True Then
                        col_value = 1
                        PrimerCampo = If(col = 0, "", R(0).ToString)
                        Exit For
                    Else
                        PrimerCampo = R(0).ToString
                    End If
                Next

                ' colInicio is the first column index copied into subitems.
                colInicio = 1

                Dim LS As New ListViewItem(PrimerCampo, icono)
                For col As Integer = colInicio To DS.Tables(0).Columns.Count - 1
                    Dim valorOriginal As Object = R(col)
                    Dim valorMostrar As String = ""
                    Dim nombreColumna As String = If(col < DS.Tables(0).Columns.Count,
                                     DS.Tables(0).Columns(col).ColumnName.ToUpper(), "")

                    ' Aquí aplicamos el formato especial para precios
                    Select Case valorOriginal.GetType().Name
                        Case "TimeSpan"
                            ' hh is the hours part only, so days are dropped. For example,
                            ' 1.02:30:00 shows as 02:30:00.
                            valorMostrar = CType(valorOriginal, TimeSpan).ToString("hh\:mm\:ss")

                        Case "DateTime"
                            ' The "/" in this format becomes the current culture's date
                            ' separator. ListViewDateSorter parses with "/" under the
                            ' invariant culture, so these dates only sort as dates when the
                            ' separator is "/".
                            valorMostrar = CDate(valorOriginal).ToString("dd/MM/yyyy")

                        Case "Int16", "Int32", "Int64", "Byte", "SByte", "UInt16", "UInt32", "UInt64", "Short", "Integer", "Long"
                            valorMostrar = valorOriginal.ToString()

                        Case "Decimal", "Double", "Single"
                            ' A Double outside the Decimal range throws here, and the outer
                            ' Catch stops the whole load.
                            Dim v As Decimal = Convert.ToDecimal(valorOriginal)
                            ' Price columns are matched by upper-cased column name. For
                            ' example, 12.5 shows as 12.50000, a whole 1500 shows as 1,500 and
                            ' 1234.5 shows as 1,234.50, with separators from the current
                            ' culture.
                            If nombreColumna = "C_PROMEDIO" OrElse
                               nombreColumna = "COSTO" OrElse
                               nombreColumna = "PRECIO" OrElse
                               nombreColumna = "ULTIMO_PRECIO" Then
                                ' Para los precios mostramos 5 decimales
                                valorMostrar = v.ToString("#,##0.00000")
                            ElseIf v = Math.Truncate(v) Then
                                valorMostrar = v.ToString("###,###,##0")
                            Else
                                valorMostrar = v.ToString("#,##0.00")
                            End If

                        Case Else
                            ' A DBNull value lands here and shows as empty text.
                            valorMostrar = valorOriginal.ToString().Trim()
                    End Select

                    LS.SubItems.Add(valorMostrar)
                Next

                If col_value = 1 AndAlso Check = True Then
                    ' The Campo value must convert to Boolean. A null here throws, and the
                    ' Catch aborts the load.
                    LS.Checked = Convert.ToBoolean(R.Item(Campo))
                    ' This is reset so the next row detects the check column again.
                    col_value = 0
                End If
                ListView.Items.Add(LS)
            Next

            ' AJUSTE FINAL
            For Each column As ColumnHeader In ListView.Columns
                ' A width of -2 sizes each column to fit both its header and its content,
                ' which also widens the 25-pixel check column.
                column.Width = -2
            Next

            ' Aplicar colores inteligentes y visuales
            ColorearListView(ListView)

            ' Finalizar
            ListView.EndUpdate()
            enActualizacion = False
            DS.Dispose()

        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar la lista: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        Finally
            If enActualizacion Then ListView.EndUpdate()
            Cursor.Current = Cursors.Default
            ' This runs on every exit, including the early Exit Sub and the error path.
            Main.m_oProgressBar.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Row coloring has this precedence: a blank "sunat" cell, then the exact value of the
    ''' "estado" column, then per-cell word search in the status-like columns. Only the first
    ''' match applies.
    ''' </summary>
    Public Sub ColorearListView(ByRef list As ListView)
        Dim palabrasClave As String() = {"estado", "sunat", "observacion", "observación", "detalle", "resultado", "status"}

        Dim CodigosExito As String() = {"1", "2"}

        Dim PalabrasExito As String() = {"éxito", "exito", "success", "ok", "completado", "aprobado", "aceptado", "finalizado", "correcto"}

        Dim PalabrasCuidado As String() = {"cuidado", "warning", "observaciones", "alerta", "pendiente", "revisión", "revision", "en proceso", "advertencia", "parcial"}

        Dim PalabrasError As String() = {"error", "falla", "problema", "rechazado", "fallido", "cancelado", "incorrecto", "invalido", "info"}

        ' Detectar columnas relevantes
        Dim indicesColumnasEstado As New List(Of Integer)
        Dim indiceEstado As Integer = -1

        For i As Integer = 0 To list.Columns.Count - 1
            ' Headers match by substring, but only a header equal to "estado" drives whole-row
            ' coloring. A "status" header only gets per-cell coloring.
            Dim titulo = list.Columns(i).Text.Trim().ToLower()
            For Each palabra In palabrasClave
                If titulo.Contains(palabra) Then
                    indicesColumnasEstado.Add(i)
                    If titulo = "estado" Then indiceEstado = i
                    Exit For
                End If
            Next
        Next

        ' Recorrer filas
        For t As Integer = 0 To list.Items.Count - 1
            Dim item As ListViewItem = list.Items(t)
            ' Zebra striping básico
            item.BackColor = If(t Mod 2 = 0, Color.White, COLOR_ALTERNADO)
            item.ForeColor = SystemColors.ControlText
            ' Per-cell colors from step 3 only show while this is False. It is set back to
            ' True when the whole row gets one color.
            item.UseItemStyleForSubItems = False

            Dim coloreado As Boolean = False
            Dim colorFondo As Color = item.BackColor
            Dim colorTexto As Color = item.ForeColor

            ' 1. SUNAT vacío
            For i As Integer = 0 To item.SubItems.Count - 1
                ' This guards against rows that have more subitems than headers.
                If i >= list.Columns.Count Then Exit For

                Dim nombreColumna = list.Columns(i).Text.Trim().ToLower()
                Dim valorCelda = item.SubItems(i).Text.Trim().ToLower()

                If nombreColumna = "sunat" AndAlso String.IsNullOrWhiteSpace(valorCelda) Then
                    colorFondo = Color.LightSalmon
                    colorTexto = Color.Black
                    coloreado = True
                    Exit For
                End If
            Next

            ' 2. Columna Estado
            If Not coloreado AndAlso indiceEstado >= 0 Then
                Dim valorEstado As String = If(indiceEstado = 0, item.Text, item.SubItems(indiceEstado).Text).Trim().ToLower()

                If Not String.IsNullOrEmpty(valorEstado) Then
                    ' Estado values are matched exactly. The codes "1" and "2" are tested
                    ' before any word.
                    If CodigosExito.Contains(valorEstado) Then
                        colorFondo = COLOR_INFO
                        colorTexto = Color.DarkBlue
                        coloreado = True

                    ElseIf PalabrasExito.Any(Function(p) p = valorEstado) Then
                        colorFondo = COLOR_EXITO
                        colorTexto = Color.DarkGreen
                        coloreado = True

                    ElseIf PalabrasCuidado.Any(Function(p) p = valorEstado) Then
                        colorFondo = COLOR_CUIDADO
                        colorTexto = Color.DarkGoldenrod
                        coloreado = True

                    ElseIf PalabrasError.Any(Function(p) p = valorEstado) Then
                        colorFondo = COLOR_ERROR
                        colorTexto = Color.DarkRed
                        coloreado = True
                    End If
                End If
            End If

            ' Aplicar color a toda la fila si se coloreó desde columna estado o sunat
            If coloreado Then
                item.BackColor = colorFondo
                item.ForeColor = colorTexto
                item.UseItemStyleForSubItems = True
            End If

            ' 3. Nueva detección por contenido
            If Not coloreado Then
                For col As Integer = 0 To item.SubItems.Count - 1
                    If col >= list.Columns.Count Then Exit For

                    Dim valorCelda = item.SubItems(col).Text.Trim().ToLower()

                    If indicesColumnasEstado.Contains(col) Then
                        Dim colorFondoCelda As Color = Nothing
                        Dim colorTextoCelda As Color = Nothing
                        Dim coloreadoCelda As Boolean = False

                        ' Success words must match as whole words, the other lists match
                        ' substrings, and the success list is checked first. For example,
                        ' "no completado" turns green because it contains "completado".
                        If PalabrasExito.Any(Function(p) System.Text.RegularExpressions.Regex.IsMatch(valorCelda, $"\b{System.Text.RegularExpressions.Regex.Escape(p)}\b")) Then
                            colorFondoCelda = COLOR_EXITO
                            colorTextoCelda = Color.DarkGreen
                            coloreadoCelda = True
                        ElseIf PalabrasCuidado.Any(Function(p) valorCelda.Contains(p)) Then
                            colorFondoCelda = COLOR_CUIDADO
                            colorTextoCelda = Color.DarkGoldenrod
                            coloreadoCelda = True
                        ElseIf PalabrasError.Any(Function(p) valorCelda.Contains(p)) Then
                            colorFondoCelda = COLOR_ERROR
                            colorTextoCelda = Color.DarkRed
                            coloreadoCelda = True
                        End If

                        If coloreadoCelda Then
                            item.SubItems(col).BackColor = colorFondoCelda
                            item.SubItems(col).ForeColor = colorTextoCelda
                        End If
                    End If
                Next
            End If
        Next

        ' Finalmente
        list.OwnerDraw = False
        list.FullRowSelect = True
        list.GridLines = True
    End Sub

    Private Function CoincidenciaValida(palabra As String, estado As String, esColumnaEstado As Boolean) As Boolean
        Dim palabraLimpia = palabra.ToLower()
        Dim esNumero As Boolean = EsNumerico(palabraLimpia)

        If esColumnaEstado Then
            ' Coincidencia exacta en columna Estado
            Return estado = palabraLimpia
        Else
            If esNumero Then
                ' Coincidencia con borde en columnas normales si es número
                Return System.Text.RegularExpressions.Regex.IsMatch(estado, $"\b{System.Text.RegularExpressions.Regex.Escape(palabraLimpia)}\b")
            Else
                ' Coincidencia por contenido en columnas normales si no es número
                Return estado.Contains(palabraLimpia)
            End If
        End If
    End Function

    Private Function EsNumerico(valor As String) As Boolean
        Return Double.TryParse(valor, Nothing)
    End Function

    ''' <summary>
    '''  Metodo para ordenar un ListView, 
    ''' </summary>
    ''' <param name="ListViewToSort">Listview que se desea ordenar</param>
    ''' <param name="ColumnNumber">Columna en la que se desea ordenar</param>
    ''' <param name="Resort">Indica si se está renovando o no. La propiedad se usa para recordar si el listview debe estar en Ascendente el Descentente. Ej. indice=1 renovar=true, &lt;=le paso el numero de columna que se quiere renovar, yo recuerdo que ultimo orden utilizaba.</param>
    ''' <param name="ForceSort">Hay opciones que requieren que primero se ordene por cierta columna por defecto antes de llamar a este método, en ese caso, con ForceSort=true se asegura que primero se ordenará</param>
    ''' <remarks></remarks>
    Friend Sub SortMyListView(ByVal ListViewToSort As ListView, ByVal ColumnNumber As Integer, Optional ByVal Resort As Boolean = False, Optional ByVal ForceSort As Boolean = False, Optional OrdenAsc As Boolean = False)
        ' These Static values are shared by every ListView that calls this method. The order
        ' only toggles when the same column of the same list is clicked again.
        Static LastColumnClicked As Integer = -1
        Static LastListView As ListView = Nothing
        Static LastOrder As SortOrder = SortOrder.Ascending
        Dim DetectedOrder As SortOrder

        'Determine what the last order was
        If OrdenAsc Then
            DetectedOrder = SortOrder.Ascending
        Else
            If Resort Then
                DetectedOrder = LastOrder
            Else
                If LastColumnClicked = ColumnNumber AndAlso LastListView Is ListViewToSort Then 'ReverseSort the ListView.
                    If LastOrder = SortOrder.Ascending Then
                        DetectedOrder = SortOrder.Descending
                    Else
                        DetectedOrder = SortOrder.Ascending
                    End If
                Else
                    DetectedOrder = SortOrder.Ascending
                End If
            End If
        End If

        If String.IsNullOrEmpty(ListViewToSort.Columns(ColumnNumber).Tag) Then
            ' ForceSort tags an untyped column "String" permanently, so later calls sort it as
            ' text.
            If ForceSort Then
                ListViewToSort.Columns(ColumnNumber).Tag = "String"
            Else
                ' When leaving here, the last column and last order stay unchanged.
                Exit Sub
            End If
        End If

        ' The Tag holds the Type.Name written by ListViewLS.
        Select Case ListViewToSort.Columns(ColumnNumber).Tag.ToString
            ' Numéricos
            Case "Int16", "Int32", "Int64", "Byte", "SByte", "UInt16", "UInt32", "UInt64", "Short", "Integer", "Long", "Decimal", "Double", "Single", "Numeric"
                ListViewToSort.ListViewItemSorter = New ListViewNumericSorter(ColumnNumber, DetectedOrder)
            Case "DateTime", "Date"
                ListViewToSort.ListViewItemSorter = New ListViewDateSorter(ColumnNumber, DetectedOrder)

            Case Else
                ListViewToSort.ListViewItemSorter = New ListViewStringSorter(ColumnNumber, DetectedOrder)
        End Select

        'Update LastColumnClicked and LastOrder.
        LastColumnClicked = ColumnNumber
        LastListView = ListViewToSort
        LastOrder = DetectedOrder

        'ListViewItemSorter property is set to an instance of our custom sorter class.
        ListViewToSort.Sort()
    End Sub

    ''' <summary>
    '''  Ordena un ListView por fecha
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ListViewDateSorter : Implements IComparer

        ''' <summary>
        ''' Compares dd/MM/yyyy dates in the invariant culture.
        ''' </summary>
        Dim col As Integer

        Dim order As SortOrder

        Sub New(ByVal column As Integer, ByVal sortOrder As SortOrder)

            col = column

            order = sortOrder

        End Sub

        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

            Dim listviewX As ListViewItem = x

            Dim listviewY As ListViewItem = y

            ' Intentar convertir las fechas a DateTime
            Dim culture As CultureInfo = CultureInfo.InvariantCulture
            Dim formato As String = "dd/MM/yyyy" ' o "MM/dd/yyyy" si estás en formato americano

            Dim dateX, dateY As Date
            Dim validX As Boolean = Date.TryParseExact(listviewX.SubItems(col).Text, formato, culture, DateTimeStyles.None, dateX)
            Dim validY As Boolean = Date.TryParseExact(listviewY.SubItems(col).Text, formato, culture, DateTimeStyles.None, dateY)

            ' When either cell is not a date, the result is an ascending text comparison
            ' regardless of order.
            If Not validX Or Not validY Then
                ' Si no son fechas válidas, hacer comparación de strings
                Return String.Compare(listviewX.SubItems(col).Text, listviewY.SubItems(col).Text, StringComparison.OrdinalIgnoreCase)
            End If

            ' Comparar fechas
            If order = SortOrder.Ascending Then
                Return dateX.CompareTo(dateY)
            Else
                Return dateY.CompareTo(dateX)
            End If
        End Function

    End Class

    ''' <summary>
    '''  Ordena un ListView por String
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ListViewStringSorter : Implements IComparer
        ''' <summary>
        ''' Compares cell text ordinally, ignoring case. Accented capitals sort after plain
        ''' letters, so "Á" comes after "Z".
        ''' </summary>
        Dim col As Integer

        Dim order As SortOrder

        Sub New(ByVal column As Integer, ByVal sortOrder As SortOrder)

            col = column

            order = sortOrder

        End Sub

        ''' <summary>
        '''  Return the -1, 1, 0 depending on the order we 
        ''' sort.
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Pass the work onto the String.Compare method to properly 
            ' handle alphabetisation. Determines ascending or descending
            ' order by switching the values over.
            If order = SortOrder.Ascending Then
                Return (String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text, StringComparison.OrdinalIgnoreCase))
            Else
                Return (String.Compare(CType(y, ListViewItem).SubItems(col).Text, CType(x, ListViewItem).SubItems(col).Text, StringComparison.OrdinalIgnoreCase))
            End If
        End Function
    End Class

    ''' <summary>
    ''' Compares cells as numbers. It relies on "," being the group separator and "." the
    ''' decimal point in the displayed text.
    ''' </summary>
    Private Class ListViewNumericSorter : Implements IComparer

        Dim col As Integer

        Dim order As SortOrder

        Sub New(ByVal column As Integer, ByVal sortOrder As SortOrder)

            col = column

            order = sortOrder

        End Sub

        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

            Dim listviewX As ListViewItem = x

            Dim listviewY As ListViewItem = y

            ' Intentar convertir a número decimal
            Dim numX, numY As Double

            ' Commas are stripped before parsing. For example, "1,234.50" becomes 1234.5.
            Dim validX As Boolean = Double.TryParse(listviewX.SubItems(col).Text.Replace(",", ""), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, numX)

            Dim validY As Boolean = Double.TryParse(listviewY.SubItems(col).Text.Replace(",", ""), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, numY)

            ' When either cell fails to parse, such as an empty null cell, the result is an
            ' ascending text comparison regardless of order.
            If Not validX Or Not validY Then

                ' Si no son números válidos, hacer comparación como texto

                Return String.Compare(listviewX.SubItems(col).Text, listviewY.SubItems(col).Text, StringComparison.OrdinalIgnoreCase)

            End If

            ' Si ambos son números válidos, comparar numéricamente
            If order = SortOrder.Ascending Then
                Return numX.CompareTo(numY)
            Else
                Return numY.CompareTo(numX)
            End If
        End Function
    End Class

End Module
