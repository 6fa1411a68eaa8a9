''' <summary>
''' Autorización "local" (en caja, sin esperar al Cloud).
''' Lista las solicitudes PENDIENTES y permite aprobar/denegar con credenciales
''' de administrador/gerencia. Resuelve las solicitudes del pedido
''' (el que aprobó queda como "(local)").
''' </summary>
Public Class frmAutorizarLocal
    Inherits Form

    Private ReadOnly _serie As Integer
    Private ReadOnly _pedido As Integer

    ''' <summary>
    ''' The grid is bound to the query result, and MultiSelect lets one credential entry resolve
    ''' several requests at once.
    ''' </summary>
    Private LstPend As New DataGridView
    Private TxtUser As New TextBox, TxtPass As New TextBox
    Private BtnAutorizar As New Button, BtnDenegar As New Button, BtnCerrar As New Button
    Private LblInfo As New Label

    Public Sub New(ByVal serie As Integer, ByVal pedido As Integer)
        _serie = serie
        _pedido = pedido
        ' The order number is zero-padded to six digits, so serie 3 and pedido 42 give the title
        ' "Pedido 3-000042".
        Me.Text = $"Autorizar localmente — Pedido {serie}-{pedido:000000}"
        Me.Size = New Size(760, 460)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        LblInfo.Text = "Solicitudes pendientes del pedido. Para resolver, un Administrador/Gerencia debe ingresar sus credenciales."
        LblInfo.Dock = DockStyle.Top
        LblInfo.Height = 34
        LblInfo.Padding = New Padding(10, 8, 10, 0)
        LblInfo.Font = New Font("Segoe UI", 9.0!)
        With LstPend
            .Dock = DockStyle.Fill
            .ReadOnly = True
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersVisible = False
            .BackgroundColor = Color.White
            .ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(12, 68, 124)
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            .ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
            .EnableHeadersVisualStyles = False
        End With

        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 92, .Padding = New Padding(10)}
        Dim lUser As New Label With {.Text = "Aprobador:", .Location = New Point(10, 14), .AutoSize = True}
        TxtUser.Location = New Point(90, 10)
        TxtUser.Width = 140
        Dim lPass As New Label With {.Text = "Clave:", .Location = New Point(250, 14), .AutoSize = True}
        TxtPass.Location = New Point(300, 10)
        TxtPass.Width = 140
        TxtPass.UseSystemPasswordChar = True
        BtnAutorizar.Text = "✔ Autorizar"
        BtnAutorizar.Location = New Point(460, 8)
        BtnAutorizar.Size = New Size(110, 30)
        BtnAutorizar.BackColor = Color.FromArgb(46, 125, 50)
        BtnAutorizar.ForeColor = Color.White
        BtnAutorizar.FlatStyle = FlatStyle.Flat
        BtnDenegar.Text = "✖ Denegar"
        BtnDenegar.Location = New Point(580, 8)
        BtnDenegar.Size = New Size(100, 30)
        BtnDenegar.BackColor = Color.FromArgb(183, 28, 28)
        BtnDenegar.ForeColor = Color.White
        BtnDenegar.FlatStyle = FlatStyle.Flat
        BtnCerrar.Text = "Cerrar"
        BtnCerrar.Location = New Point(580, 48)
        BtnCerrar.Size = New Size(100, 28)
        pnl.Controls.AddRange({lUser, TxtUser, lPass, TxtPass, BtnAutorizar, BtnDenegar, BtnCerrar})

        ' WinForms docks controls in reverse z-order. The top label and bottom panel claim their
        ' space first, and LstPend, brought to the front, then fills what remains.
        Me.Controls.Add(LstPend)
        Me.Controls.Add(LblInfo)
        Me.Controls.Add(pnl)
        LstPend.BringToFront()

        ' These handlers take no parameters; VB relaxed delegate conversion lets them be attached
        ' to Click anyway.
        AddHandler BtnAutorizar.Click, AddressOf Autorizar
        AddHandler BtnDenegar.Click, AddressOf Denegar
        AddHandler BtnCerrar.Click, AddressOf Cerrar
        AddHandler Me.Load, AddressOf FormCargar
    End Sub

    Private Sub FormCargar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' A styling failure is swallowed so that the pending list still loads.
            Call HtmlString.FormBaccolor(Me)
        Catch
        End Try
        CargarPendientes()
    End Sub

    Private Sub CargarPendientes()
        Try
            ' Only 'Pendiente' rows of this serie and pedido are listed, ordered by Sec. Resolver
            ' later reads the Sec and tipo columns by name, so they must keep these aliases. A
            ' null solicitante is shown as empty text.
            Dim ds = CargaDS("SELECT Sec, tipo, via, Comentario, Cantidad, Precio, ifnull(solicitante,'') solicitante, fechahora " &
                             $"FROM tbl_autorizaciones WHERE Estado='Pendiente' AND Serie={_serie} AND Pedido={_pedido} ORDER BY Sec")
            Dim dt As New DataTable
            ' When no table comes back, an empty DataTable is bound so the grid still clears.
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then dt = ds.Tables(0)
            LstPend.DataSource = dt
            ' An empty result only posts a warning on the main form's status label; the dialog
            ' stays open.
            If dt.Rows.Count = 0 Then ShowMessageToolsTrip(Main.LblMensaje, "No hay solicitudes pendientes en este pedido.", MessageBoxEffects.MessageType.Warning)
        Catch ex As Exception
            MessageBox.Show(Me, "Error al cargar pendientes: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Resolver(ByVal nuevoEstado As String)
        ' The checks run in a fixed order (selection, credentials, then confirmation), so nothing
        ' is written until all three pass.
        If LstPend.SelectedRows.Count = 0 Then
            MessageBox.Show(Me, "Selecciona al menos una solicitud.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim idAprobador As String = ""
        ' On failure, idAprobador holds the text shown to the user; on success its value is not
        ' used further here.
        If Not AutorizacionesPedido.ValidarAprobadorLocal(TxtUser.Text, TxtPass.Text, idAprobador) Then
            MessageBox.Show(Me, idAprobador, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            TxtPass.Clear()
            TxtPass.Focus()
            Exit Sub
        End If
        Dim msg As String = $"Se van a marcar {LstPend.SelectedRows.Count} solicitud(es) como {nuevoEstado}." & vbCrLf & "¿Continuar?"
        If MessageBox.Show(Me, msg, "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        For Each row As DataGridViewRow In LstPend.SelectedRows
            ' Val returns 0 for non-numeric text, so an unreadable Sec becomes 0 rather than
            ' throwing.
            Dim sec As Integer = CInt(Val(row.Cells("Sec").Value.ToString()))
            Dim tipo As String = row.Cells("tipo").Value.ToString()
            ' Each selected row is resolved separately with the same state. The approver is stored
            ' as the trimmed user name plus " (local)", so " admin " becomes "admin (local)".
            AutorizacionesPedido.ResolverSolicitud(_serie, _pedido, sec, tipo, nuevoEstado, TxtUser.Text.Trim() & " (local)")
        Next
        ' The past-tense word is built by lowercasing the state and adding "s", so "Denegado"
        ' becomes "denegados".
        ShowMessageToolsTrip(Main.LblMensaje, $"Solicitudes {nuevoEstado.ToLower()}s por {TxtUser.Text.Trim()}.", MessageBoxEffects.MessageType.Hability)
        ' Reloading drops the rows just resolved, because they are no longer 'Pendiente'.
        CargarPendientes()
        ' Si el pedido quedó abierto en Emisión, refrescar el detalle y los totales.
        Try
            ' The detail and totals are refreshed only when the order open in Conexion matches
            ' this serie and pedido, with pedido 42 passed as "000042". Any error here is ignored,
            ' since the resolutions are already saved.
            If Conexion.Lblterminal = _serie AndAlso Conexion.LblCorrelativo = _pedido Then
                cargadetallepedido(_pedido.ToString().PadLeft(6, "0"c))
                DocumentoEmis.Totaliza()
            End If
        Catch
        End Try
        ' The dialog closes on its own once no pending requests remain; otherwise it stays open
        ' for the rest.
        If LstPend.Rows.Count = 0 Then Me.Close()
    End Sub

    ''' <summary>
    ''' These strings are the state values passed to ResolverSolicitud and also shown in the
    ''' confirmation and status messages.
    ''' </summary>
    Private Sub Autorizar()
        Resolver("Autorizado")
    End Sub
    Private Sub Denegar()
        Resolver("Denegado")
    End Sub
    Private Sub Cerrar()
        Me.Close()
    End Sub

End Class
