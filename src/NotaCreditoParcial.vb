Imports System.IO

Public Class NotaCreditoParcial
    ''' <summary>
    ''' Unit price by Secuencia, filled in Carga. A sequence missing from the map reads as price 0
    ''' in RevisarLineas, so a return on that line is blocked.
    ''' </summary>
    Private _precioBase As New Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' Captured once, on the first check, so clearing the blocked state restores the designer
    ''' tooltip and not the warning text.
    ''' </summary>
    Private _ayudaOriginal As String = Nothing

    ' Lee el valor numérico de una celda: quita las comas de miles y lo interpreta
    ' con la cultura invariante. Devuelve 0 si la celda está vacía o no es numérica.
    Private Shared Function ValorCelda(valor As Object) As Decimal
        If valor Is Nothing Then Return 0
        ' Grid values carry thousands commas from the "##,#00.00" format. For example, "1,234.50"
        ' reads as 1234.50, while blank or non-numeric text reads as 0.
        Dim s = valor.ToString().Trim().Replace(",", "")
        If s.Length = 0 Then Return 0
        Dim v As Decimal
        If Decimal.TryParse(s, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, v) Then
            Return v
        End If
        Return 0
    End Function

    ' Escapa un texto para usarlo entre comillas simples en una sentencia SQL.
    Private Shared Function EscSql(valor As Object) As String
        If valor Is Nothing Then Return ""
        ' A null value becomes an empty string. For example, a\b'c becomes a\\b''c.
        Return valor.ToString().Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Fills the header labels and the reason list, then lists the sale's flag 'P' lines with the
    ''' quantity already processed, and finally re-checks the lines.
    ''' </summary>
    Public Sub Carga(ByVal Tdoc As String, ByVal Serie As Integer, ByVal Corre As Integer)
        Dim ds As DataSet
        Try
            LblTdoc.Text = Tdoc
            LblSerie.Text = Serie
            LblDoc.Text = Corre
            Conexion.Cargar_Combo(CboMotanula, "select * from tbl_tiponc")

            _precioBase.Clear()
            ds = New DataSet
            ' Procesado = cantidad ya emitida en notas de crédito anteriores por cada línea.
            ds = BDTools.CargaDS("SELECT Secuencia, id_articulo,descripcion,Cantidad,Devolver, Saldo, Precio, " &
                "IFNULL((SELECT SUM(cantidad) from tbl_ventanc WHERE tdo=d.TipDoc AND serieo=d.id_terminal AND docuo=d.id_venta AND seco=secuencia),0) Procesado " &
                " FROM (tbl_ventad d INNER JOIN tbl_articulos ON id_articulo=id) WHERE id_terminal=" & Serie & " AND id_venta=" & Corre & " and tipdoc='" & EscSql(Tdoc) & "' and flag='P'")
            If ds.Tables(0).Rows.Count > 0 Then
                If Lstorden.Rows.Count > 0 Then Lstorden.Rows.Clear()
                Dim c As Integer = 0
                For Each row As DataRow In ds.Tables(0).Rows
                    ' Column 4 is Devolver. Lines with an empty value are neither shown nor
                    ' priced.
                    If row(4).ToString.Trim.Length > 0 Then
                        ' Quantities show at least two integer digits: 5 shows as "05.00" and
                        ' 1234.5 as "1,234.50". A null quantity, return or balance makes CDbl
                        ' throw, and the outer Catch shows the message.
                        Lstorden.Rows.Add(row.Item(("Secuencia")).ToString, row.Item(("id_articulo")).ToString, row.Item(("descripcion")).ToString, Format(CDbl(row.Item(("cantidad"))), "##,#00.00"), Format(CDbl(row.Item(("devolver"))), "##,#00.00"), Format(CDbl(row.Item(("saldo"))), "##,#00.00"), Format(CDbl(row.Item(("Procesado"))), "##,#00.00"))
                        ' c counts only the rows added, so Rows(c) is the row just added. This
                        ' holds because the grid was cleared and users cannot add rows.
                        Lstorden.Rows(c).Tag = row.Item(("secuencia"))
                        ' Val stops at the first character it cannot read, so commas are removed
                        ' first: "1,250.00" gives 1250.
                        _precioBase(CType(Val(row.Item(("Secuencia")).ToString), Integer)) = CDec(Val(row.Item(("Precio")).ToString.Replace(",", "")))
                        c = c + 1
                    End If
                Next
                Lstorden.Columns.Item(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Lstorden.Columns.Item(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                Lstorden.Columns.Item(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                Lstorden.Columns.Item(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Lstorden.Columns.Item(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Lstorden.Columns.Item(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Lstorden.Columns.Item(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            Else
                If Lstorden.Rows.Count > 0 Then Lstorden.Rows.Clear()
            End If
            ds.Dispose()
            ' Sets the save button from the loaded Devolver values. With no rows there are no
            ' problems, so the button is on.
            RevisarLineas()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ' Detecta las líneas del detalle que van a salir con subtotal en cero en la
    ' nota de crédito: la cantidad a devolver es mayor que cero pero la línea
    ' no tiene precio en la factura original, o la cantidad es negativa.
    ' SUNAT rechaza una nota parcial con una línea de subtotal cero, así que
    ' se marca cada línea en rojo claro y se bloquea el botón de emitir. Devuelve la
    ' lista de descripciones de las líneas problemáticas.
    Private Function RevisarLineas() As List(Of String)
        Dim problemas As New List(Of String)
        If _ayudaOriginal Is Nothing Then _ayudaOriginal = If(CmdSave.ToolTipText, "")
        Dim colorError As Color = Color.FromArgb(253, 232, 230)
        ' A row that is corrected goes back to the grid's default color.
        Dim colorNormal As Color = Lstorden.DefaultCellStyle.BackColor
        For Each row As DataGridViewRow In Lstorden.Rows
            If row.IsNewRow Then Continue For
            Dim secuencia As Integer = Convert.ToInt32(ValorCelda(row.Cells(0).Value))
            Dim aDevolver As Decimal = ValorCelda(row.Cells(4).Value)
            Dim codigo As String = If(row.Cells(1).Value Is Nothing, Nothing, row.Cells(1).Value.ToString().Trim())
            Dim precioOriginal As Decimal = 0
            _precioBase.TryGetValue(secuencia, precioOriginal)
            ' A line is blocked when it returns something but has no price, or when its return is
            ' negative. For example, returning 2 at price 0 is blocked, returning 0 at price 0
            ' passes, and returning -1 is blocked whatever the price.
            Dim enError As Boolean = (aDevolver > 0 AndAlso precioOriginal <= 0) OrElse aDevolver < 0
            row.DefaultCellStyle.BackColor = If(enError, colorError, colorNormal)
            If enError Then
                Dim motivo As String = If(aDevolver < 0,
                    String.Format("Línea {0}: {1} — cantidad negativa", secuencia, codigo),
                    String.Format("Línea {0}: {1} — el artículo no tiene precio en la factura", secuencia, codigo))
                problemas.Add(motivo)
                For Each celda As DataGridViewCell In row.Cells
                    celda.ToolTipText = If(aDevolver < 0, "Línea con cantidad negativa — no será aceptada por SUNAT.", "Línea sin precio — no será aceptada por SUNAT.")
                Next
            Else
                ' Coloca el tooltip en vacío para líneas sin error.
                For Each celda As DataGridViewCell In row.Cells
                    celda.ToolTipText = ""
                Next
            End If
        Next
        ' The button is enabled only while no line is blocked.
        CmdSave.Enabled = (problemas.Count = 0)
        CmdSave.ToolTipText = If(problemas.Count > 0,
            "Hay líneas del detalle sin precio. Corrija antes de emitir.",
            _ayudaOriginal)
        Return problemas
    End Function

    Private Sub Lstorden_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles Lstorden.CellEndEdit
        If e.ColumnIndex = 4 Then
            Dim row = Lstorden.Rows(e.RowIndex)
            Dim cantidad As Decimal = ValorCelda(row.Cells(3).Value)
            ' "Procesado" = lo ya devuelto en notas de crédito anteriores.
            Dim procesado As Decimal = ValorCelda(row.Cells(6).Value)
            Dim devolver = ValorCelda(row.Cells(4).Value)
            ' Pendiente = máximo que se puede devolver en ESTA nota: lo facturado menos
            ' lo ya procesado.
            Dim pendiente As Decimal = cantidad - procesado
            ' Worked example: sold 10 with 10 already processed gives 0 pending, so the line
            ' resets. Sold 10 with 4 processed gives 6 pending: returning 7 is rejected and Saldo
            ' shows 6, while returning 5 leaves Saldo at 1.
            If pendiente <= 0 Then
                ' Ya se emitieron notas por el total de la línea: no queda nada por devolver.
                row.Cells(4).Value = 0
                row.Cells(5).Value = 0
                MsgBox("Este item ya no tiene saldo por devolver: ya se emitieron notas por toda la cantidad.", MsgBoxStyle.Critical, "NANO Invoice")
                RevisarLineas()
                Exit Sub
            End If
            ' An over-limit entry is cleared to 0 rather than lowered to the pending amount, so
            ' the user has to type a valid quantity again.
            If devolver > pendiente Then
                row.Cells(4).Value = 0
                row.Cells(5).Value = pendiente
                MsgBox("No puede devolver mas de " & pendiente.ToString & ": es la cantidad vendida menos lo ya procesado en notas anteriores.", MsgBoxStyle.Critical, "NANO Invoice")
                RevisarLineas()
                Exit Sub
            End If
            row.Cells(5).Value = pendiente - devolver
        End If
        ' Runs after an edit in any column.
        RevisarLineas()
    End Sub


    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        ' Saving requires a reason other than the "00" entry.
        If CboMotanula.SelectedValue = "00" Then
            MessageBox.Show(My.Forms.Main, "Debe elegir un tipo de nota de credito", My.Application.Info.ProductName,
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            CboMotanula.Focus()
        Else
            ' Validación bloqueante: una nota parcial con una línea de subtotal cero
            ' es rechazada por SUNAT, por eso se detecta antes de grabar nada en las
            ' tablas.
            Dim problemas = RevisarLineas()
            If problemas.Count > 0 Then
                NotasValidacion.AvisarBloqueo(Me, "La Nota de Crédito no se puede emitir porque hay líneas sin precio:" & vbCrLf & vbCrLf _
                    & String.Join(vbCrLf, problemas.Take(15).Select(Function(p) "    • " & p)) & vbCrLf _
                    & If(problemas.Count > 15, String.Format("    … y {0} más.", problemas.Count - 15) & vbCrLf, "") _
                    & vbCrLf & "Corrija esas líneas o ponga su cantidad a devolver en cero.")
                Exit Sub
            End If
            ' Negative quantities were already blocked above, so this counts only lines with a
            ' real return.
            Dim sumadevolver = 0 ' verificar si tienen datos a devolver
            For Each row As DataGridViewRow In Lstorden.Rows
                If ValorCelda(row.Cells(4).Value) > 0 Then
                    sumadevolver = sumadevolver + 1
                End If
            Next
            ' Nothing positive is left to return, so every listed line is written back with its
            ' grid value, which is zero here. No note is created.
            If sumadevolver = 0 Then
                For Each row As DataGridViewRow In Lstorden.Rows
                    BDTools.UpdateRegistrosS("update tbl_ventad set devolver=" & ValorCelda(row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & " where tipdoc='" & EscSql(LblTdoc.Text) & "' and id_terminal=" & LblSerie.Text & " and id_venta=" & LblDoc.Text & " and secuencia=" & ValorCelda(row.Cells(0).Value) & "")
                Next
                MessageBox.Show(My.Forms.Main, "No hay cantidad para devolver", My.Application.Info.ProductName,
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                CboMotanula.Focus()
            Else ' grabar en tablas
                Dim sec As String
                Dim desc As String
                For Each row As DataGridViewRow In Lstorden.Rows
                    ' sec holds the return quantity written with the invariant culture, so the SQL
                    ' gets "2.5" and never "2,5".
                    sec = ValorCelda(row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture)
                    desc = Convert.ToInt32(ValorCelda(row.Cells(0).Value)).ToString
                    BDTools.UpdateRegistrosS("update tbl_ventad set devolver=" & sec & " where tipdoc='" & EscSql(LblTdoc.Text) & "' and id_terminal=" & LblSerie.Text & " and id_venta=" & LblDoc.Text & " and secuencia=" & desc & "")
                    ' Rows with FLAG='S' whose id_padre equals this line's code get the same
                    ' return quantity. Carga lists only flag 'P' rows, so these rows never show in
                    ' the grid.
                    BDTools.UpdateRegistrosS("update tbl_ventad set devolver=" & sec & " where tipdoc='" & EscSql(LblTdoc.Text) & "' and id_terminal=" & LblSerie.Text & " and id_venta=" & LblDoc.Text & " and id_padre='" & EscSql(row.Cells(1).Value) & "' AND FLAG='S'")
                Next
                ' The Devolver values are already stored before this question, so answering No
                ' keeps them in tbl_ventad but creates no note.
                If MessageBox.Show(My.Forms.Main, "Desea generar e imprimir el documento de todas maneras?", "NANO Invoice",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' Keeps the button off while the note is being created. Every exit below turns
                    ' it back on before returning or closing.
                    CmdSave.Enabled = False
                    Dim info As New DataSet
                    info = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='07' and serie=" & LblSerie.Text & " and terminal='" & EscSql(My.Computer.Name) & "'")
                    ' Exactly one printer row is needed for this series on this computer. With
                    ' zero or several rows, the user is asked to choose one and the query is run
                    ' again.
                    If info.Tables(0).Rows.Count <> 1 Then
                        ' No hay impresora asociada a esta serie en este terminal: se pide elegir una.
                        If Not ImpresoraHelper.AsegurarImpresoraDocumento("07", CInt(Val(LblSerie.Text)), My.Computer.Name, "Seleccionar impresora para la Nota de Crédito") Then
                            CmdSave.Enabled = True
                            Exit Sub
                        End If
                        info = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='07' and serie=" & LblSerie.Text & " and terminal='" & EscSql(My.Computer.Name) & "'")
                    End If
                    ' If there is still not exactly one printer row after the prompt, no note is
                    ' created, yet the form closes below.
                    If info.Tables(0).Rows.Count = 1 Then
                        Dim validacion As New DataSet
                        validacion = BDTools.CargaDS("select id_cliente from tbl_ventah where id_terminal=" & LblSerie.Text & " and id_venta=" & LblDoc.Text & " and tipdoc='" & EscSql(LblTdoc.Text) & "'")
                        ' If the sale header is not found exactly once, no note is created and the
                        ' form still closes.
                        If validacion.Tables(0).Rows.Count = 1 Then
                            Dim corr As Integer = CInt(Conexion.BuscarDato("CALL sp_ncreditoparcial('" & EscSql(LblTdoc.Text) & "', " & LblSerie.Text & ", " & LblDoc.Text & ", '" & EscSql(CboMotanula.SelectedValue) & "-" & EscSql(CboMotanula.Text) & "')", 0))
                            ' Nota de credito parcial de una venta de transferencia gratuita:
                            ' se marca como gratuita antes de validar el detalle.
                            If ValidacionComprobanteBase.EsTransferenciaGratuita(LblTdoc.Text, LblSerie.Text, LblDoc.Text) Then
                                NotasValidacion.MarcarNotaComoGratuita(CInt(Val(LblSerie.Text)), corr, "07")
                            End If
                            ' Validacion local del detalle de la nota parcial recien creada, con el
                            ' mismo criterio de SUNAT, para no imprimir un ticket que luego
                            ' SUNAT rechaza.
                            Dim resultado = NotasValidacion.ValidarDetalle("07", CInt(Val(LblSerie.Text)), corr)
                            ' On failure the note already exists, but the receivables and credit
                            ' procedures below are skipped and the form stays open.
                            If Not resultado.EsValido Then
                                EventLogHelper.LogError("NotaCreditoParcial: nota creada con detalle inválido", New Exception(resultado.Mensaje("07")), $"07 {LblSerie.Text}-{corr}")
                                NotasValidacion.AvisarBloqueo(Me, resultado.Mensaje("07") & vbCrLf & String.Format("La nota {0} quedó creada pero NO se envió a SUNAT.", corr) & vbCrLf & "Corrija el detalle y reenvíela desde el Monitor SUNAT, o anúlela.")
                                validacion.Dispose()
                                CmdSave.Enabled = True
                                Exit Sub
                            End If
                            ' Both procedures run only after the detail passes validation, and in
                            ' this order.
                            BDTools.UpdateRegistrosS("CALL sp_Cuentasxcobrar(" & LblSerie.Text & ", " & corr & ", '07');")
                            BDTools.UpdateRegistrosS("CALL sp_ncreditoabona(" & LblSerie.Text & "," & corr & ");")
                            ' Imprimir el ticket de la nota de crédito. Un error de impresión se
                            ' registra y se avisa al usuario sin impedir el cierre de la pantalla.
                            Try
                                ' The folder is created the first time it is needed.
                                Dim printFolder = Path.Combine(Path.GetTempPath(), "NotasTickets")
                                If Not Directory.Exists(printFolder) Then
                                    Directory.CreateDirectory(printFolder)
                                End If
                                InvocaImpresiones.MandaImpresionComprobantes("07", CInt(Val(LblSerie.Text)), corr, printFolder, True)
                            Catch Exi As Exception
                                EventLogHelper.LogError("NotaCreditoParcial.Imprimir", Exi, $"07 {LblSerie.Text}-{corr}")
                                MessageBox.Show(My.Forms.Main, "La nota se generó, pero no se pudo imprimir el ticket:" & vbCrLf & Exi.Message, "Impresión", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End Try
                        End If
                        validacion.Dispose()
                        CmdSave.Enabled = True
                    Else
                        ' Sin impresora configurada: se reactiva el botón antes de cerrar.
                        CmdSave.Enabled = True
                    End If
                    Me.Close()
                End If
            End If
        End If
    End Sub
    Private Sub NotaCreditoParcial_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' After closing, the form cannot be reused, so a new instance is needed each time.
        Me.Dispose()
    End Sub

    Private Sub Lstorden_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Lstorden.CellContentClick

    End Sub
End Class
