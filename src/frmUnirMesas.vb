Option Strict Off
Option Explicit On

''' <summary>
''' Lists the extra tables joined to one order and, on save, writes only the tables whose tick
''' differs from how they were loaded. The main table never appears in the list.
''' </summary>
Public Class frmUnirMesas
    Inherits Form

    ' ============================================================
    ' FORMULARIO MODAL para varias mesas en una misma cuenta/pedido.
    ' La mesa principal (donde esta el pedido) se fija abajo; aqui se
    ' marcan las mesas EXTRA que se unen, todo en UNA sola ventana:
    ' las ya unidas aparecen tildadas y se pueden destildar; las libres
    ' / agrupables se pueden tildar. Al guardar se aplican los cambios
    ' (vincular o desvincular) sin perder el resto del pedido.
    ' ============================================================

    Private ReadOnly _serie As Integer
    Private ReadOnly _pedido As Integer
    Private ReadOnly _mesaPrincipal As Integer

    Private _clb As CheckedListBox
    Private _lblVacio As Label

    ' Item de la lista: conserva el id de mesa y si ya esta unida al grupo.
    Private Class MesaItem
        Public Id As Integer
        Public Texto As String = ""
        Public YaUnida As Boolean
        Public Overrides Function ToString() As String
            Return Texto
        End Function
    End Class

    ''' <summary>
    ''' The list is loaded while the form is built, so the database is read before the dialog is
    ''' shown.
    ''' </summary>
    Public Sub New(serie As Integer, pedido As Integer, mesaPrincipal As Integer)
        _serie = serie
        _pedido = pedido
        _mesaPrincipal = mesaPrincipal
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        Me.Text = "Unir mesas a la cuenta"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.BackColor = Color.White
        Me.Font = New Font("Segoe UI", 9.5!)
        Me.ClientSize = New Size(430, 470)

        Dim colorPrincipal As Color = Color.FromArgb(33, 73, 117)

        ' --- banda de titulo con el azul del sistema ---
        Dim pnlTitulo As New Panel()
        pnlTitulo.Location = New Point(0, 0)
        pnlTitulo.Size = New Size(430, 64)
        pnlTitulo.BackColor = colorPrincipal

        Dim lblTit As New Label()
        lblTit.Text = "Unir mesas"
        lblTit.ForeColor = Color.White
        lblTit.Font = New Font("Segoe UI", 13.5!, FontStyle.Bold)
        lblTit.Location = New Point(18, 10)
        lblTit.AutoSize = False
        lblTit.Size = New Size(394, 26)
        pnlTitulo.Controls.Add(lblTit)

        Dim lblSub As New Label()
        ' The order number is padded to six digits, so order 42 shows as "000042".
        lblSub.Text = String.Format("Mesa principal {0} · pedido {1:000000} — las marcadas comparten esta cuenta", _mesaPrincipal, _pedido)
        lblSub.ForeColor = Color.FromArgb(198, 214, 236)
        lblSub.Font = New Font("Segoe UI Semibold", 9.0!)
        lblSub.Location = New Point(18, 38)
        lblSub.AutoSize = False
        lblSub.Size = New Size(400, 18)
        pnlTitulo.Controls.Add(lblSub)

        Me.Controls.Add(pnlTitulo)

        ' --- lista de mesas ---
        _clb = New CheckedListBox()
        _clb.Location = New Point(18, 78)
        _clb.Size = New Size(394, 320)
        ' A single click toggles the tick, with no separate select step.
        _clb.CheckOnClick = True
        _clb.Font = New Font("Segoe UI", 11.0!)
        ' Keeps the list at exactly 320 pixels instead of snapping its height to whole rows.
        _clb.IntegralHeight = False
        _clb.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(_clb)

        _lblVacio = New Label()
        _lblVacio.Text = "No hay mesas libres para unir."
        _lblVacio.Location = New Point(20, 90)
        _lblVacio.AutoSize = False
        _lblVacio.Size = New Size(388, 24)
        _lblVacio.ForeColor = Color.FromArgb(120, 128, 138)
        _lblVacio.Visible = False
        Me.Controls.Add(_lblVacio)
        ' The label sits inside the list's area and is added after it, so it must be brought to
        ' the front to be seen.
        _lblVacio.BringToFront()

        ' --- botones ---
        Dim btnGuardar As New Button()
        btnGuardar.Text = "Guardar"
        btnGuardar.Left = 214
        btnGuardar.Top = 414
        btnGuardar.Width = 100
        btnGuardar.Height = 42
        btnGuardar.FlatStyle = FlatStyle.Flat
        btnGuardar.BackColor = Color.FromArgb(39, 174, 96)
        btnGuardar.ForeColor = Color.White
        btnGuardar.Font = New Font("Segoe UI Semibold", 10.5!, FontStyle.Bold)
        btnGuardar.FlatAppearance.BorderSize = 0
        AddHandler btnGuardar.Click, AddressOf Guardar
        Me.Controls.Add(btnGuardar)

        Dim btnCancelar As New Button()
        btnCancelar.Text = "Cancelar"
        btnCancelar.Left = 322
        btnCancelar.Top = 414
        btnCancelar.Width = 90
        btnCancelar.Height = 42
        btnCancelar.FlatStyle = FlatStyle.Flat
        ' Cancel closes the dialog without writing anything.
        btnCancelar.DialogResult = DialogResult.Cancel
        btnCancelar.BackColor = Color.FromArgb(240, 242, 245)
        btnCancelar.ForeColor = Color.FromArgb(90, 100, 112)
        btnCancelar.Font = New Font("Segoe UI Semibold", 10.5!)
        btnCancelar.FlatAppearance.BorderSize = 0
        Me.Controls.Add(btnCancelar)

        Me.AcceptButton = btnGuardar
        Me.CancelButton = btnCancelar

        CargarMesas()
    End Sub

    ''' <summary>
    ''' Carga la lista: arriba todas las mesas ya unidas a este pedido
    ''' (tildadas; se pueden destildar), y debajo las mesas libres o
    ''' agrupables (sin pedido propio) para agregar marcandolas.
    ''' </summary>
    Private Sub CargarMesas()
        _clb.Items.Clear()
        Dim ds As DataSet
        ' Both queries exclude the main table, so it can be neither unticked nor added twice.
        ' DISTINCT folds several partitions of one table into one row. Sorting by the numeric cast
        ' and then by the raw text puts "2" before "10".
        Try
            ' Ya unidas a ESTA cuenta (todas las demas particiones)
            ds = BDTools.CargaDS("SELECT DISTINCT p.id_mesa, m.Numero, m.Descripcion " &
                         "  FROM tbl_particiones p LEFT JOIN tbl_mesas m ON m.id = p.id_mesa " &
                         " WHERE p.id_terminal=" & _serie & " AND p.id_venta=" & _pedido &
                         "   AND p.estado=1 AND p.id_mesa <> " & _mesaPrincipal &
                         " ORDER BY m.id_area, CAST(m.Numero AS UNSIGNED), m.Numero")
            If ds IsNot Nothing Then
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim it As New MesaItem()
                    ' Val turns an empty or non-numeric id into 0, and the link and unlink
                    ' routines ignore ids of 0 or less.
                    it.Id = CInt(Val(Convert.ToString(row("id_mesa"))))
                    it.YaUnida = True
                    it.Texto = "Mesa " & Convert.ToString(row("Numero")).Trim() &
                               EtiquetaDesc(Convert.ToString(row("Descripcion"))) & "   (ya unida)"
                    _clb.Items.Add(it, True)
                Next
            End If

            ' Libres para unir: sin reserva, sin pedido propio ni de OFB
            ds = BDTools.CargaDS("SELECT m.id, m.Numero, m.Descripcion " &
                         "  FROM tbl_mesas m " &
                         " WHERE m.Estado=0 AND m.id <> " & _mesaPrincipal &
                         "   AND NOT EXISTS (SELECT 1 FROM tbl_particiones pt WHERE pt.id_mesa=m.id AND pt.estado=1) " &
                         "   AND NOT EXISTS (SELECT 1 FROM tbl_pedidomesa pm WHERE pm.id_mesa=m.id AND pm.estado=1) " &
                         " ORDER BY m.id_area, CAST(m.Numero AS UNSIGNED), m.Numero")
            If ds IsNot Nothing Then
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim it As New MesaItem()
                    it.Id = CInt(Val(Convert.ToString(row("id"))))
                    it.YaUnida = False
                    it.Texto = "Mesa " & Convert.ToString(row("Numero")).Trim() &
                               EtiquetaDesc(Convert.ToString(row("Descripcion")))
                    _clb.Items.Add(it, False)
                Next
            End If
        Catch ex As Exception
            Call EventLogHelper.LogError("frmUnirMesas.CargarMesas", ex, Nothing)
        End Try

        ' The empty label also shows when loading failed before any row was added.
        _lblVacio.Visible = (_clb.Items.Count = 0)
    End Sub

    Private Function EtiquetaDesc(desc As String) As String
        Dim d As String = If(desc, "").Trim()
        ' A null or blank description adds nothing, and "Terraza" becomes " — Terraza".
        If d.Length = 0 Then Return ""
        Return " — " & d
    End Function

    ''' <summary>
    ''' Aplica los cambios: marcar una mesa la une (si no estaba);
    ''' destildar una unida la desune (libera su reserva y borra su
    ''' particion, sin tocar el pedido ni sus items de la mesa principal).
    ''' </summary>
    Private Sub Guardar(sender As Object, e As EventArgs)
        Try
            For i As Integer = 0 To _clb.Items.Count - 1
                Dim it As MesaItem = TryCast(_clb.Items(i), MesaItem)
                If it Is Nothing Then Continue For
                Dim marcada As Boolean = _clb.GetItemChecked(i)
                ' Rows whose tick matches their loaded state cause no database call.
                If marcada AndAlso Not it.YaUnida Then
                    VincularMesa(it.Id)
                ElseIf Not marcada AndAlso it.YaUnida Then
                    DesvincularMesa(it.Id)
                End If
            Next
            ' OK is set only after every change has been written. If one table fails, the tables
            ' before it stay written and the dialog stays open.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Call EventLogHelper.LogError("frmUnirMesas.Guardar", ex, Nothing)
            MessageBox.Show(Me, "No se pudieron aplicar los cambios: " & ex.Message, "Unir mesas", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Vincula una mesa libre: reserva OFB + particion activa.</summary>
    Private Sub VincularMesa(idMesa As Integer)
        If idMesa <= 0 Then Return
        ' Reserva OFB activa (PK terminal+pedido+mesa => INSERT IGNORE + UPDATE)
        BDTools.UpdateRegistrosS("INSERT IGNORE INTO tbl_pedidomesa (id_terminal,id_venta,id_mesa,Estado) VALUES (" & _serie & "," & _pedido & "," & idMesa & ",1)")
        ' A row that already existed with another state is skipped by INSERT IGNORE, so this
        ' UPDATE is what makes it active.
        BDTools.UpdateRegistrosS("UPDATE tbl_pedidomesa SET Estado=1 WHERE id_terminal=" & _serie & " AND id_venta=" & _pedido & " AND id_mesa=" & idMesa)
        ' Particion: reactivar o crear
        Dim existe As Double = Val(Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_particiones WHERE id_mesa=" & idMesa & " AND id_terminal=" & _serie & " AND id_venta=" & _pedido, 0))
        If existe = 0 Then
            BDTools.UpdateRegistrosS("INSERT INTO tbl_particiones (id_mesa,id_terminal,id_venta,estado) VALUES (" & idMesa & "," & _serie & "," & _pedido & ",1)")
        Else
            BDTools.UpdateRegistrosS("UPDATE tbl_particiones SET estado=1 WHERE id_mesa=" & idMesa & " AND id_terminal=" & _serie & " AND id_venta=" & _pedido)
        End If
        ' La mesa pasa a ocupada para que se dibuje unida
        BDTools.UpdateRegistrosS("UPDATE tbl_mesas SET estado=1 WHERE id=" & idMesa)
    End Sub

    ''' <summary>
    ''' Desvincula una mesa agrupada: libera la reserva OFB, borra la
    ''' particion y suelta el estado ocupada si no le quedan particiones
    ''' ni reservas. No toca items ni pedido (la cuenta se queda en la mesa
    ''' principal). No aplica a la mesa principal.
    ''' </summary>
    Private Sub DesvincularMesa(idMesa As Integer)
        ' Never unlinks the main table, even if it is passed in.
        If idMesa <= 0 OrElse idMesa = _mesaPrincipal Then Return
        BDTools.UpdateRegistrosS("DELETE FROM tbl_particiones WHERE id_mesa=" & idMesa & " AND id_terminal=" & _serie & " AND id_venta=" & _pedido)
        BDTools.UpdateRegistrosS("DELETE FROM tbl_pedidomesa WHERE id_terminal=" & _serie & " AND id_venta=" & _pedido & " AND id_mesa=" & idMesa)
        ' The rows are deleted before counting, so these counts cover only other orders or
        ' partitions that still hold the table.
        Dim nPart As Double = Val(Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_particiones WHERE id_mesa=" & idMesa & " AND estado=1", 0))
        ' The table is freed only when nothing else keeps it occupied. A missing result counts as
        ' 0.
        If nPart = 0 AndAlso Val(Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_pedidomesa WHERE id_mesa=" & idMesa & " AND Estado=1", 0)) = 0 Then
            BDTools.UpdateRegistrosS("UPDATE tbl_mesas SET estado=0 WHERE id=" & idMesa)
        End If
    End Sub

End Class
