' Shows the costs of one item and lets the user change its standard cost; the caller must set
' IdArticulo before the form loads. CargarDatos fills every control: the standard cost, the real
' cost, their percent variance, the cost-change log, and a list that shows either the item's own
' recipe lines or the recipes that use it. btnActualizarStd writes the new standard cost, logs it,
' copies it into recipe detail rows, runs the propagation procedure and then reloads.
' CostoStdActual holds the value from the last load, and the update compares against it and logs
' it as the previous cost. Selecting a recipe line switches the history list to that ingredient,
' and a double-click opens its cost editor.
Imports System.Text
Imports System.Globalization

Public Class frmArticuloCostos

    ''' <summary>
    ''' Must be assigned before the form is shown; an empty or whitespace value makes Load warn and
    ''' close the form without querying anything.
    ''' </summary>
    Public IdArticulo As String = ""
    ''' <summary>
    ''' Standard cost as read by the last CargarDatos. btnActualizarStd uses it to detect "no
    ''' change" and writes it as costo_anterior in the log, so only a reload may refresh it.
    ''' </summary>
    Private CostoStdActual As Decimal = 0D
    ''' <summary>
    ''' Real cost from the last load; it is used only for the variance label.
    ''' </summary>
    Private CostoRealActual As Decimal = 0D

    Private Sub frmArticuloCostos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormBaccolor(Me)
        If String.IsNullOrWhiteSpace(IdArticulo) Then
            MessageBox.Show("No se especificó artículo.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close() : Return
        End If
        CargarDatos()
    End Sub

    ''' <summary>
    ''' Rebuilds every display control from the database. It runs at load, after a standard-cost
    ''' update, after a recalculation and after an ingredient's cost is edited. Any exception is
    ''' shown with its stack trace and leaves the controls partly filled.
    ''' </summary>
    Private Sub CargarDatos()
        Try
            ' header y costo estándar
            Dim ds = CargaDS("SELECT id, Descripcion, IFNULL(costo_estandar,0) costo_std, IFNULL(unidad_medida_base,UMedida) um," &
                             "        IFNULL(fecha_act_costo_std,'') fecha_act, IFNULL(usuario_act_costo_std,'') usu_act " &
                             $"  FROM tbl_articulos WHERE id='{IdArticulo.Replace("'", "''")}'")
            ' No row means the id does not exist in tbl_articulos, so the form closes instead of
            ' showing empty values.
            If ds.Tables(0).Rows.Count = 0 Then
                MessageBox.Show("Artículo no encontrado.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.Close() : Return
            End If
            Dim r = ds.Tables(0).Rows(0)
            LblId.Text = r("id").ToString()
            LblDescripcion.Text = r("Descripcion").ToString()
            LblUM.Text = "Unidad base: " & r("um").ToString()
            CostoStdActual = Convert.ToDecimal(r("costo_std"))
            ' F5 uses the current culture's decimal separator. btnActualizarStd re-reads this text
            ' after turning commas into dots, so "12,50000" parses back as 12.5.
            TxtCostoStd.Text = CostoStdActual.ToString("F5")
            Dim strf = r("fecha_act").ToString()
            ' IFNULL turns a missing update date into empty text, which selects the "no previous
            ' updates" text; otherwise the text is parsed with Convert.ToDateTime.
            LblFechaAct.Text = If(strf.Length > 0,
                $"Última actualización: {Convert.ToDateTime(strf):dd/MM/yyyy HH:mm} por {r("usu_act")}",
                "Sin actualizaciones previas")

            ' costo real (vigente)
            Dim catI = IdArticulo.Replace("'", "''")
            ' The real cost comes from the recipe that produces this item when there is one.
            ' Otherwise the code falls back to the newest tbl_costomovil row, ordered by
            ' Ejercicio, then Periodo, then ultimodia.
            Dim rAlm = Conexion.BuscarDato($"SELECT costo_real_unit FROM tbl_recetas WHERE id_articulo_prod='{catI}'", 0)
            If rAlm Is Nothing OrElse String.IsNullOrWhiteSpace(rAlm) Then
                rAlm = Conexion.BuscarDato("SELECT costo FROM tbl_costomovil " &
                                           $"WHERE id_articulo='{catI}' " &
                                           "ORDER BY Ejercicio DESC, Periodo DESC, ultimodia DESC LIMIT 1", 0)
            End If
            ' If neither source gives a value, the real cost is 0. CDec converts the text using
            ' the current culture.
            CostoRealActual = If(rAlm IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(rAlm),
                                  CDec(rAlm),
                                  0D)
            TxtCostoReal.Text = CostoRealActual.ToString("N5")

            ' variación
            If CostoStdActual > 0 Then
                ' Worked example with a standard cost of 10: a real cost of 11.2 gives 12.0 %
                ' (red, since 10 or more), 10.6 gives 6.0 % (amber), and 10.3 gives 3.0 % (green).
                ' Math.Abs treats falls below standard the same way.
                Dim pct As Decimal = (CostoRealActual - CostoStdActual) / CostoStdActual * 100D
                LblVariacion.Text = $"{pct:N1} %"
                If Math.Abs(pct) >= 10 Then
                    LblVariacion.ForeColor = Color.FromArgb(163, 45, 45)
                ElseIf Math.Abs(pct) >= 5 Then
                    LblVariacion.ForeColor = Color.FromArgb(212, 130, 30)
                Else
                    LblVariacion.ForeColor = Color.FromArgb(39, 109, 17)
                End If
            Else
                ' A standard cost of zero would divide by zero, so a dash is shown instead.
                LblVariacion.Text = "—"
                LblVariacion.ForeColor = Color.Gray
            End If

            ' historial de compras / conversiones
            LblTitHistorial.Text = $"Historial de compras / conversiones — {IdArticulo}"
            ' The history starts with this item's own log. Selecting a line in recipe mode later
            ' replaces it with that ingredient's log.
            CargarHistorial(IdArticulo)

            ' recetas donde participa
            Dim cat = IdArticulo.Replace("'", "''")
            ' The count is of recipes whose produced item is this one, so True means the item has
            ' its own recipe. Val turns the returned count into a number.
            Dim esInsumoDeRecetas = Val(Conexion.BuscarDato(
                $"SELECT COUNT(*) FROM tbl_recetas WHERE id_articulo_prod='{cat}'", 0)) > 0

            If esInsumoDeRecetas Then
                ' Modo "receta del artículo actual": insumos de la receta con su
                ' costo por línea; panel resumen a la derecha
                LblTitRecetas.Text = "Receta — insumos para producir este artículo"
                ' The first column header "Sec" is what the selection handlers check to tell this
                ' mode from the other one. The line cost includes waste: 2 units with 5 % merma at
                ' 3.00 gives 2 × 1.05 × 3 = 6.3000. "Compra origen" shows the newest log entry
                ' that has a package price.
                ModListview.ListViewLS(LstRecetas,
                    "SELECT d.sec 'Sec', d.id_insumo 'ID Insumo', a.Descripcion 'Insumo'," &
                    "        FORMAT(d.cantidad,3) 'Cantidad', IFNULL(a.unidad_medida_base,a.UMedida) 'UM'," &
                    "        FORMAT(d.merma_pct,2) 'Merma %'," &
                    "        FORMAT(d.costo_real_vigente,5) 'Costo unit. (S/)'," &
                    "        IFNULL((SELECT CONCAT('S/ ',FORMAT(l.precio_envase,2),' / ',FORMAT(l.contenido_envase,3),' ',IFNULL(l.unidad_envase,''))" &
                    "                  FROM tbl_articulos_costo_log l" &
                    "                 WHERE l.id_articulo=d.id_insumo AND l.precio_envase IS NOT NULL" &
                    "                 ORDER BY l.fecha_cambio DESC LIMIT 1), '—') 'Compra origen'," &
                    "        FORMAT(d.cantidad*(1+d.merma_pct/100)*d.costo_real_vigente,4) 'Línea (S/)'" &
                    "   FROM tbl_recetas_detalle d" &
                    "   INNER JOIN tbl_recetas r ON r.id=d.id_receta" &
                    "   INNER JOIN tbl_articulos a ON a.id=d.id_insumo " &
                    $" WHERE r.id_articulo_prod='{cat}' " &
                    " ORDER BY d.sec", False, "", 0, -1)

                ' Panel resumen de la receta (TxtResumen, a la derecha de la lista)
                Dim dr = CargaDS("SELECT rendimiento, unidad_medida, costo_std_total, costo_std_unit," &
                                 "        costo_real_total, costo_real_unit, descripcion," &
                                 "        IFNULL(porciones,0) porciones, IFNULL(unidad_porcion,'') unidad_porcion " &
                                 $"  FROM tbl_recetas WHERE id_articulo_prod='{cat}'")
                ' Only porciones and unidad_porcion are defaulted by IFNULL. A null in any other
                ' selected cost or yield column makes Convert.ToDecimal throw, and the outer Catch
                ' handles it.
                If dr IsNot Nothing AndAlso dr.Tables(0).Rows.Count > 0 Then
                    Dim rd = dr.Tables(0).Rows(0)
                    Dim rendimiento = Convert.ToDecimal(rd("rendimiento"))
                    Dim costoRealTot = Convert.ToDecimal(rd("costo_real_total"))
                    Dim costoStdTot = Convert.ToDecimal(rd("costo_std_total"))
                    Dim costoRealUnit = Convert.ToDecimal(rd("costo_real_unit"))
                    Dim costoStdUnit = Convert.ToDecimal(rd("costo_std_unit"))
                    Dim pctVar As String = ""
                    If costoStdUnit > 0 Then
                        ' With a standard unit cost of 4 and a real one of 4.5, this gives
                        ' "(+12.5% vs estándar)". Negative values get their minus sign from N1, so
                        ' "+" is added only for zero or more.
                        Dim pct As Decimal = (costoRealUnit - costoStdUnit) / costoStdUnit * 100D
                        pctVar = $"   ({If(pct >= 0, "+", "")}{pct:N1}% vs estándar)"
                    End If
                    Dim porciones = Convert.ToDecimal(rd("porciones"))
                    Dim unidadP = rd("unidad_porcion").ToString()
                    Dim sb As New StringBuilder()
                    sb.AppendLine("RESUMEN DE LA RECETA")
                    sb.AppendLine()
                    sb.AppendLine($"Rendimiento bruto: {rendimiento:N2} {rd("unidad_medida")}")
                    ' Portion lines appear only when both the portion count and its unit are
                    ' present. For example, a yield of 5 kg over 20 portions shows 0.25 kg per
                    ' portion.
                    If porciones > 0 AndAlso unidadP.Length > 0 Then
                        Dim contenidoPorc = rendimiento / porciones
                        sb.AppendLine($"Porciones: {porciones:N0} {unidadP}")
                        sb.AppendLine($"   ({contenidoPorc:N2} {rd("unidad_medida")} por {unidadP})")
                    End If
                    sb.AppendLine()
                    sb.AppendLine("— Costo REAL (compras vigentes)")
                    sb.AppendLine($"   Lote completo:   S/ {costoRealTot:N2}")
                    sb.AppendLine($"   Por {rd("unidad_medida")}:           S/ {costoRealUnit:N5}")
                    If porciones > 0 AndAlso unidadP.Length > 0 Then
                        ' The per-portion cost divides the whole batch cost by the portion count,
                        ' so 30.00 over 20 portions is 1.5000.
                        Dim costoPorPorc = costoRealTot / porciones
                        sb.AppendLine($"   Por {unidadP}:   S/ {costoPorPorc:N4}")
                    End If
                    sb.AppendLine()
                    sb.AppendLine("— Costo ESTÁNDAR (snapshot)")
                    sb.AppendLine($"   Lote completo:   S/ {costoStdTot:N2}")
                    sb.AppendLine($"   Por {rd("unidad_medida")}:           S/ {costoStdUnit:N5}{pctVar}")
                    ' The standard per-portion line also needs a positive standard total, so a
                    ' recipe never costed at standard shows no portion figure.
                    If porciones > 0 AndAlso unidadP.Length > 0 AndAlso costoStdTot > 0 Then
                        Dim costoStdPorPorc = costoStdTot / porciones
                        sb.AppendLine($"   Por {unidadP}:   S/ {costoStdPorPorc:N4}")
                    End If
                    sb.AppendLine()
                    sb.AppendLine("Descripción:")
                    sb.AppendLine(rd("descripcion").ToString())
                    TxtResumen.Text = sb.ToString()
                    LblRecetasInfo.Text = ""
                Else
                    ' The recipe lines loaded, but no recipe header row came back, so only the
                    ' line count is shown.
                    TxtResumen.Text = $"{LstRecetas.Items.Count} insumo(s) en la receta"
                End If
            Else
                ' Modo "es insumo de recetas de otros artículos": lista que muestra
                ' las recetas donde participa
                LblTitRecetas.Text = "Recetas que lo usan"
                ' Here the item is an ingredient of other recipes. The first column is "ID", not
                ' "Sec", so the selection handlers treat rows as recipes and not as ingredients to
                ' edit.
                ModListview.ListViewLS(LstRecetas,
                    "SELECT r.id 'ID', a.Descripcion 'Producto', FORMAT(d.cantidad,3) 'Cantidad', FORMAT(d.merma_pct,2) 'Merma %'," &
                    "        FORMAT(r.rendimiento,3) Rendimiento, r.unidad_medida UM," &
                    "        FORMAT(r.costo_real_total,2) 'Costo total (S/)', FORMAT(r.costo_real_unit,5) 'Costo unit (S/)'" &
                    "   FROM tbl_recetas_detalle d" &
                    "   INNER JOIN tbl_recetas r ON r.id=d.id_receta" &
                    "   INNER JOIN tbl_articulos a ON a.id=r.id_articulo_prod " &
                    $" WHERE d.id_insumo='{cat}' " &
                    " ORDER BY a.Descripcion", False, "", 0, -1)
                TxtResumen.Text = $"{LstRecetas.Items.Count} receta(s) usan este insumo"
            End If
        Catch ex As Exception
            MessageBox.Show($"Error al cargar datos: {ex.Message}{vbCrLf}{vbCrLf}{ex.StackTrace}",
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnActualizarStd_Click(sender As Object, e As EventArgs) Handles btnActualizarStd.Click
        Dim nuevo As Decimal = 0
        ' Commas become dots and the text is parsed with the invariant culture, so both "3,5" and
        ' "3.5" give 3.5. Text with both separators, such as "1.234,5", fails to parse.
        If Not Decimal.TryParse(TxtCostoStd.Text.Replace(",", "."), NumberStyles.Any, CultureInfo.InvariantCulture, nuevo) Then
            MessageBox.Show("Costo inválido.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If nuevo < 0 Then
            MessageBox.Show("El costo no puede ser negativo.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' The comparison is against the cost loaded from the database, not against the text first
        ' shown, so re-typing the same value is rejected.
        If nuevo = CostoStdActual Then
            MessageBox.Show("El costo es el mismo. No hay cambios.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim motivo As String = TxtMotivo.Text.Trim()
        ' An empty reason is allowed only after the user confirms it; answering No cancels the
        ' whole update.
        If motivo.Length = 0 AndAlso
           MessageBox.Show("Sin motivo registrado. ¿Continuar igual?", "NANO Invoice",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Try
            Dim u = _usuarioLogueado
            Dim artI = IdArticulo.Replace("'", "''")
            ' The reason has its backslashes doubled as well as its quotes, because it is free
            ' text placed inside an SQL string literal.
            Dim motI = motivo.Replace("\", "\\").Replace("'", "''")
            Dim uI = u.Replace("'", "''")
            ' Four statements run one after another: the item's cost and audit fields, a log row,
            ' the recipe detail snapshots, and then the stored procedure call. If one of them
            ' throws, the later ones do not run, and the error is shown.
            UpdateRegistrosS(
                $"UPDATE tbl_articulos SET costo_estandar={nuevo.ToString("F5", CultureInfo.InvariantCulture)}, " &
                $"  fecha_act_costo_std=NOW(), usuario_act_costo_std='{uI}' " &
                $" WHERE id='{artI}'")
            ' The log takes CostoStdActual as the previous cost, which is why that field is
            ' refreshed only by the CargarDatos call at the end.
            UpdateRegistrosS(
                "INSERT INTO tbl_articulos_costo_log (id_articulo, usuario, costo_anterior, costo_nuevo, motivo) " &
                $"VALUES ('{artI}', '{uI}', {CostoStdActual.ToString("F5", CultureInfo.InvariantCulture)}, " &
                $"        {nuevo.ToString("F5", CultureInfo.InvariantCulture)}, " &
                $"        '{motI}')")
            UpdateRegistrosS(
                $"UPDATE tbl_recetas_detalle SET costo_std_snapshot={nuevo.ToString("F5", CultureInfo.InvariantCulture)} " &
                $" WHERE id_insumo='{artI}'")
            UpdateRegistrosS($"CALL sp_propagar_costo_a_recetas('{artI}')")

            TxtMotivo.Text = ""
            ' CostoStdActual still holds the old value here, and the recipe count is taken from
            ' the recipes that use this item as an ingredient.
            Dim nRecetas = Val(Conexion.BuscarDato(
                $"SELECT COUNT(DISTINCT id_receta) FROM tbl_recetas_detalle WHERE id_insumo='{artI}'", 0))
            MessageBox.Show($"Costo estándar actualizado de S/ {CostoStdActual:N5} a S/ {nuevo:N5}.{Environment.NewLine}" &
                            $"Se recalcularon {nRecetas} receta(s) afectada(s).",
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Reloading refreshes CostoStdActual, so a second update in the same session logs the
            ' correct previous cost.
            CargarDatos()
        Catch ex As Exception
            MessageBox.Show($"Error al actualizar: {ex.Message}", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same stored procedure without changing the standard cost, then reloads so the
    ''' recipe list and summary show the results before the confirmation appears.
    ''' </summary>
    Private Sub btnRecalcular_Click(sender As Object, e As EventArgs) Handles btnRecalcular.Click
        Try
            UpdateRegistrosS($"CALL sp_propagar_costo_a_recetas('{IdArticulo.Replace("'", "''")}')")
            CargarDatos()
            MessageBox.Show("Recetas recalculadas con costo real vigente.",
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show($"Error: {ex.Message}", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    ' Abre la ventana de costos del insumo seleccionado en la lista
    Private Sub btnEditarInsumo_Click(sender As Object, e As EventArgs) Handles btnEditarInsumo.Click
        AbrirCostosDeInsumoSeleccionado()
    End Sub

    ' Doble-click en una fila de la lista = abrir gestión de costos del insumo
    Private Sub LstRecetas_DoubleClick(sender As Object, e As EventArgs) Handles LstRecetas.DoubleClick
        AbrirCostosDeInsumoSeleccionado()
    End Sub

    Private Sub LstRecetas_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstRecetas.SelectedIndexChanged
        ' Only a selection in recipe mode changes the history. In the "recipes that use it" mode,
        ' column 1 holds a product name, not an ingredient id.
        If LstRecetas.SelectedItems.Count = 0 Then Return
        ' Actualizar historial del insumo seleccionado (para navegar por los insumos de la receta)
        Dim esRecetas = LstRecetas.Columns.Count > 0 AndAlso LstRecetas.Columns(0).Text = "Sec"
        If Not esRecetas Then Return
        ' These indexes depend on the column order of the recipe-line query: Sec, then ID Insumo,
        ' then Insumo.
        Dim idIns = LstRecetas.SelectedItems(0).SubItems(1).Text  ' col idx 1 = ID Insumo
        Dim nomIns = LstRecetas.SelectedItems(0).SubItems(2).Text  ' col idx 2 = Insumo
        LblTitHistorial.Text = $"Historial de compras / conversiones — {idIns} {nomIns}"
        CargarHistorial(idIns)
    End Sub

    ''' <summary>
    ''' Lists the item's cost-change log, newest first. The variance column uses the logged costs:
    ''' 2.00 to 2.30 shows "15.0 %", and a previous cost of 0 shows a dash to avoid dividing by
    ''' zero.
    ''' </summary>
    Private Sub CargarHistorial(idArt As String)
        ModListview.ListViewLS(LstHistorial,
            "SELECT DATE_FORMAT(fecha_cambio,'%d/%m/%Y %H:%i') Fecha, usuario Usuario," &
            "        CASE WHEN precio_envase IS NOT NULL " &
            "            THEN CONCAT('S/ ',FORMAT(precio_envase,2),' / ',FORMAT(contenido_envase,3),' ',IFNULL(unidad_envase,'')) " &
            "            ELSE '—' END 'Compra origen'," &
            "        FORMAT(costo_anterior,5) 'Costo anterior', FORMAT(costo_nuevo,5) 'Costo nuevo'," &
            "        CASE WHEN costo_anterior>0 " &
            "            THEN CONCAT(FORMAT((costo_nuevo-costo_anterior)/costo_anterior*100,1),' %') " &
            "            ELSE '—' END 'Var %'," &
            "        IFNULL(motivo,'') Motivo " &
            $"  FROM tbl_articulos_costo_log WHERE id_articulo='{idArt.Replace("'", "''")}' " &
            "ORDER BY fecha_cambio DESC", False, "", 0, -1)
    End Sub

    ' Abre la ventana de costos para el insumo actualmente seleccionado en la lista.
    Private Sub AbrirCostosDeInsumoSeleccionado()
        If LstRecetas.SelectedItems.Count = 0 Then
            MessageBox.Show("Selecciona una fila de la lista.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Identificar el insumo seleccionado
        Dim _idInsumo = ""
        ' The mode is identified by the first column header, which only the recipe-line query
        ' names "Sec".
        Dim esRecetas = LstRecetas.Columns.Count > 0 AndAlso LstRecetas.Columns(0).Text = "Sec"
        If esRecetas Then
            ' columnas: Sec=0, ID Insumo=1, Insumo=2, ...
            If LstRecetas.SelectedItems(0).SubItems.Count > 1 Then _idInsumo = LstRecetas.SelectedItems(0).SubItems(1).Text
        Else
            MessageBox.Show("Esta lista muestra recetas que usan el insumo actual; no hay insumo para editar.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' An empty id cell or a row with too few subitems ends here, before any editor is opened.
        If String.IsNullOrWhiteSpace(_idInsumo) Then
            MessageBox.Show("No se pudo determinar el insumo seleccionado.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The editor is modal and owned by this form. It receives only the selected ingredient's
        ' id.
        Dim frm As New frmEditarCostoInsumo()
        frm.IdArticulo = _idInsumo
        Dim dr = frm.ShowDialog(Me)
        ' The screen reloads only when the editor closes with OK and reports that a cost was
        ' actually changed; any other outcome leaves the displayed data as it was.
        If dr = DialogResult.OK AndAlso frm.CostoActualizado Then
            CargarDatos()
        End If
    End Sub
End Class
