Imports MySql.Data.MySqlClient

''' <summary>
''' Libera a un cliente bloqueado por documentos vencidos: sus cuentas por cobrar en estado 9
''' vuelven a estado 0, y el cliente puede volver a recibir pedidos (Pedido.vb cuenta las de
''' estado 9). Registrodecuentasporcobrar pasa el código del cliente en Tag.
''' </summary>
Public Class liberarclientebloqueado

    ''' <summary>
    ''' Tag must hold the client code set by the caller. It is matched against tbl_clientes.ruc for
    ''' the name and against id_cliente for the documents.
    ''' </summary>
    Private Sub liberarclientebloqueado_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim idCliente As String = Convert.ToString(Tag)
        ' The label shows the code followed by the client's name, two spaces apart.
        LblCliente.Text = idCliente & "  " & Convert.ToString(DatabaseHelper.ExecuteScalar(
            "SELECT Nombre FROM tbl_clientes WHERE ruc=@cli", MySqlParameterHelper.CreateParameter("@cli", idCliente)))
        LstDocumentos.Columns.Clear()
        LstDocumentos.Columns.Add("TD", 40)
        LstDocumentos.Columns.Add("Serie", 60)
        LstDocumentos.Columns.Add("Documento", 90)
        LstDocumentos.Columns.Add("Vence", 100)
        LstDocumentos.Columns.Add("Saldo", 100, HorizontalAlignment.Right)
        ' Lists only the blocked documents (estado 9) from the view, soonest due date first.
        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
            "SELECT tipdoc, serie, documento, vence, saldo FROM vw_cuentasxcobrar WHERE id_cliente=@cli AND estado=9 ORDER BY vence",
            MySqlParameterHelper.CreateParameter("@cli", idCliente))
        For Each r As DataRow In dt.Rows
            Dim it As New ListViewItem(r("tipdoc").ToString())
            it.SubItems.Add(r("serie").ToString())
            it.SubItems.Add(r("documento").ToString())
            it.SubItems.Add(If(IsDBNull(r("vence")), "", Format(CDate(r("vence")), "dd/MM/yyyy")))
            ' Saldo is shown with thousands grouping and two decimals; for example, 1234.5 becomes
            ' 1,234.50 under a culture that groups with commas.
            it.SubItems.Add(Format(CDbl(r("saldo")), "#,##0.00"))
            LstDocumentos.Items.Add(it)
        Next
        ' With nothing to release, the button stays disabled.
        CmdLiberar.Enabled = LstDocumentos.Items.Count > 0
    End Sub

    Private Sub CmdLiberar_Click(sender As Object, e As EventArgs) Handles CmdLiberar.Click
        Dim idCliente As String = Convert.ToString(Tag)
        If MessageBox.Show(Me, "¿Liberar al cliente " & LblCliente.Text & "?" & vbCrLf &
                           "Podrá volver a recibir pedidos aunque tenga documentos vencidos.",
                           "Liberar cliente", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        ' The code is read from Tag again rather than from the label, because the label also
        ' contains the name.
        Dim n As Integer = LiberarCliente(idCliente, TxtMotivo.Text, BDTools._usuarioLogueado)
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Cliente {idCliente} liberado ({n} documento(s)).", MessageBoxEffects.MessageType.Success)
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>Pasa las cuentas bloqueadas (estado 9) del cliente a estado 0 y deja constancia en tbl_eventos.</summary>
    Public Shared Function LiberarCliente(idCliente As String, motivo As String, usuario As String) As Integer
        ' Updates the base table tbl_cuentasxcobrarh, not the view read on load. The value
        ' ExecuteNonQuery returns is reported as the number of documents released. The function is
        ' Shared, so other code can call it without opening the form.
        Dim n As Integer = DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_cuentasxcobrarh SET estado=0 WHERE id_cliente=@cli AND estado=9",
            MySqlParameterHelper.CreateParameter("@cli", idCliente))
        ' The event is written even when n is 0. Trim drops the trailing space left when motivo is
        ' empty: "... (3 doc.) " becomes "... (3 doc.)".
        DatabaseHelper.ExecuteNonQuery("INSERT INTO tbl_eventos (Evento, FechaHora) VALUES (@ev, NOW())",
            MySqlParameterHelper.CreateParameter("@ev", $"CxC: cliente {idCliente} liberado por {usuario} ({n} doc.) {motivo}".Trim()))
        Return n
    End Function

    Private Sub liberarclientebloqueado_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Disposes the form as soon as it closes.
        Dispose()
    End Sub
End Class
