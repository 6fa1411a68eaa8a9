''' <summary>
''' Editor Progresivo de Costos de Insumos.
''' El usuario ingresa: precio total pagado por envase + contenido recibido por envase + unidad de compra.
''' El sistema calcula el costo unitario por la unidad BASE del producto (usando unidad_medida_base).
''' El precio se capta por envase para evitar errores al ingresar factores de equivalencia.
''' Actualiza tbl_articulos + log tbl_articulos_costo_log + propaga a recetas vigentes.
''' </summary>
Public Class frmEditarCostoInsumo

    ''' <summary>
    ''' The caller must set this before the form loads, because Load looks up the item with it.
    ''' </summary>
    Public IdArticulo As String = ""
    Public CostoActualizado As Boolean = False

    Private CostoStdActual As Decimal = 0
    Private UnidadBase As String = ""

    ''' <summary>Unidades y sus factores equivalentes a la unidad base (expresados en la misma base de medición).
    ''' Ejemplo para base "g": g=1, kg=1000. Para base "ml": ml=1, L=1000. Para base "un": un=1, docena=12, etc.</summary>
    Private ReadOnly UnidadesEquiv() As (Unidad As String, Base As String, FactorABase As Decimal) = {
        ("g", "g", 1D), ("kg", "g", 1000D),
        ("ml", "ml", 1D), ("L", "ml", 1000D),
        ("un", "un", 1D), ("docena", "un", 12D), ("ciento", "un", 100D)
    }

    Private Sub frmEditarCostoInsumo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim aid As String = IdArticulo.Replace("'", "''")
            Dim dsA As DataSet = BDTools.CargaDS("SELECT id, Descripcion, IFNULL(costo_estandar,0) costo_std, " &
                                                  "IFNULL(unidad_medida_base,UMedida) um " &
                                                  String.Format("  FROM tbl_articulos WHERE id='{0}'", aid))
            If dsA.Tables(0).Rows.Count = 0 Then
                MessageBox.Show("Artículo no encontrado.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Closing inside Load ends the dialog before it is shown when the item does not
                ' exist.
                Me.Close()
                Return
            End If
            Dim row = dsA.Tables(0).Rows(0)
            LblId.Text = row("id").ToString()
            LblDescripcion.Text = row("Descripcion").ToString()
            ' The value is lowercased because UnidadesEquiv stores lowercase bases and the match
            ' is case-sensitive.
            UnidadBase = row("um").ToString().ToLower()
            LblUM.Text = "S/ por"

            ' Combo: llenar solo con unidades equivalentes a la base del producto
            CboUnidadCompra.Items.Clear()
            For Each ue In UnidadesEquiv
                If ue.Base = UnidadBase Then CboUnidadCompra.Items.Add(ue.Unidad)
            Next
            ' If the base unit has no row in UnidadesEquiv, the base unit itself is the only
            ' choice. FactorAUnidadBase then finds no match and uses 1.
            If CboUnidadCompra.Items.Count = 0 Then CboUnidadCompra.Items.Add(UnidadBase)
            ' Setting the index raises SelectedIndexChanged, so the equivalence label is
            ' recalculated right away.
            CboUnidadCompra.SelectedIndex = 0

            TxtContenido.Text = "1"
            TxtNuevoCosto.Text = "0"
            CostoStdActual = Convert.ToDecimal(row("costo_std"))
            LblActual.Text = $"Costo estándar actual: S/ {CostoStdActual:N5} por {UnidadBase}"

            Dim vCosto = Conexion.BuscarDato(String.Format(
                "SELECT costo FROM tbl_costomovil WHERE id_articulo='{0}' ORDER BY Ejercicio DESC, Periodo DESC, ultimodia DESC LIMIT 1", aid), 0)
            ' A missing or blank cost is shown as 0.
            Dim costoVigente As Decimal = If(vCosto IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(vCosto.ToString()), CDec(vCosto), 0)
            LblCostoReal.Text = $"Costo real vigente: S/ {costoVigente:N5}"

            TxtNuevoCosto.Focus()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Factor para llevar la unidad de compra a la unidad base del producto.
    ''' Si no hay factor listado, asume 1 (el usuario debe ingresar el contenido en la misma unidad del producto).</summary>
    Private Function FactorAUnidadBase() As Decimal
        Dim unidadCompra As String = If(CboUnidadCompra.SelectedItem Is Nothing, UnidadBase, CboUnidadCompra.SelectedItem.ToString())
        For Each ue In UnidadesEquiv
            If ue.Unidad = unidadCompra AndAlso ue.Base = UnidadBase Then Return ue.FactorABase
        Next
        Return 1D
    End Function

    Private Function ParseDec(s As String) As Decimal
        Dim d As Decimal
        ' A comma is read as the decimal point, so "1,5" parses as 1.5. Any text that does not
        ' parse gives 0, and the save checks reject 0.
        Return If(Decimal.TryParse(s.Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d), d, 0D)
    End Function

    ''' <summary>Costo por unidad base: precio total × 1 / (contenido × factor).</summary>
    Private Function CostoPorUnidadBase() As Decimal
        Dim precio = ParseDec(TxtNuevoCosto.Text)
        Dim contenido = ParseDec(TxtContenido.Text)
        ' A zero or unparsable content returns 0 instead of dividing by zero, and 0 makes the
        ' equivalence label blank.
        If contenido <= 0 Then Return 0D
        ' Cost per base unit is price ÷ (content × factor). Example: S/ 25 paid for a 2 kg pack
        ' with base "g" gives 25 / (2 × 1000) = 0.0125 per g.
        Return precio / (contenido * FactorAUnidadBase())
    End Function

    Private Sub RecalcEquivalencia(sender As Object, e As EventArgs) Handles TxtNuevoCosto.TextChanged, TxtContenido.TextChanged, CboUnidadCompra.SelectedIndexChanged
        Dim costoUnitBase = CostoPorUnidadBase()
        Dim contenido = ParseDec(TxtContenido.Text)
        Dim unidadCompra As String = If(CboUnidadCompra.SelectedItem Is Nothing, UnidadBase, CboUnidadCompra.SelectedItem.ToString())
        If costoUnitBase > 0 AndAlso contenido > 0 Then
            Dim factor = FactorAUnidadBase()
            Dim enUnidadBase = contenido * factor
            LblEquivalencia.Text = $"→ S/ {costoUnitBase:N5} por {UnidadBase}   (envase: {contenido:N3} {unidadCompra} = {enUnidadBase:N2} {UnidadBase})"
        Else
            LblEquivalencia.Text = ""
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim precio = ParseDec(TxtNuevoCosto.Text)
        Dim contenido = ParseDec(TxtContenido.Text)

        If precio <= 0 Then
            MessageBox.Show("Precio inválido.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
        End If
        If contenido <= 0 Then
            MessageBox.Show("Contenido del envase inválido.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
        End If

        Dim costoUnitBase = CostoPorUnidadBase()
        If costoUnitBase < 0 Then
            MessageBox.Show("El costo no puede ser negativo.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
        End If
        If costoUnitBase = CostoStdActual Then
            MessageBox.Show("El costo es el mismo.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return
        End If

        Try
            Dim aid As String = IdArticulo.Replace("'", "''")
            ' Backslashes are doubled because MySQL string literals treat them as escapes. Quotes
            ' are doubled so they stay inside the literal.
            Dim motivo As String = TxtMotivo.Text.Trim().Replace("\", "\\").Replace("'", "''")
            Dim usr As String = BDTools._usuarioLogueado.Replace("'", "''")
            ' Invariant culture with five decimals keeps a dot as the decimal separator in the SQL
            ' text whatever the user's regional settings.
            Dim NewCosto As String = costoUnitBase.ToString("F5", Globalization.CultureInfo.InvariantCulture)
            Dim OldCosto As String = CostoStdActual.ToString("F5", Globalization.CultureInfo.InvariantCulture)

            ' 1. Actualizar costo de maestro (se mantiene en unidad base)
            BDTools.UpdateRegistrosS(String.Format(
                "UPDATE tbl_articulos SET costo_estandar={0}, fecha_act_costo_std=NOW(), usuario_act_costo_std='{1}' WHERE id='{2}'",
                NewCosto, usr, aid))

            ' 2. Log: registrar el costo unitario y también el envase
            Dim precioLog = ParseDec(TxtNuevoCosto.Text).ToString("F5", Globalization.CultureInfo.InvariantCulture)
            ' The log keeps the pack price and content exactly as entered, in the purchase unit.
            ' Only costo_nuevo is in the base unit.
            Dim contenidoLog = ParseDec(TxtContenido.Text).ToString("F5", Globalization.CultureInfo.InvariantCulture)
            Dim unidadLog As String = If(CboUnidadCompra.SelectedItem Is Nothing, UnidadBase, CboUnidadCompra.SelectedItem.ToString()).Replace("'", "''")

            BDTools.UpdateRegistrosS("INSERT INTO tbl_articulos_costo_log " &
                                     "(id_articulo, usuario, costo_anterior, costo_nuevo, precio_envase, contenido_envase, unidad_envase, motivo) " &
                                     String.Format("VALUES ('{0}', '{1}', {2}, {3}, {4}, {5}, '{6}', '{7}')",
                                                   aid, usr, OldCosto, NewCosto, precioLog, contenidoLog, unidadLog, motivo))

            ' 3. Actualizar snapshots en detalle de recetas (costo unitario)
            BDTools.UpdateRegistrosS(String.Format(
                "UPDATE tbl_recetas_detalle SET costo_std_snapshot={0} WHERE id_insumo='{1}'", NewCosto, aid))

            ' 4. Propagar el cambio a TODAS las recetas vigentes
            BDTools.UpdateRegistrosS($"CALL sp_propagar_costo_a_recetas('{aid}')")

            ' The caller checks this flag or DialogResult to know whether the cost changed and
            ' dependent data needs reloading.
            CostoActualizado = True
            DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Error al guardar: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Inputs_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtMotivo.KeyDown, TxtNuevoCosto.KeyDown, TxtContenido.KeyDown, CboUnidadCompra.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            ' Enter moves to the next input instead of submitting. Suppressing the key press
            ' prevents the beep a single-line TextBox gives.
            Me.SelectNextControl(sender, True, True, True, True)
        End If
    End Sub

End Class
