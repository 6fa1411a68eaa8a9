' Lists up to 200 executed productions (estado 1) and cancels the selected one through the stored
' procedure sp_anular_produccion. Cargar fills the ListView, and btnAnular_Click reads the id,
' description and quantity back from that ListView's subitems. After a successful call, the click
' handler runs Cargar again. The click handler checks, in order, the permission key, that a row is
' selected and that the reason has at least 10 characters. Only then does it ask for confirmation.
Imports MySql.Data.MySqlClient

''' <summary>
''' Anular una producción ya ejecutada. La anulación revierte lo que la producción
''' tocó (insumos y terminado), así que SÓLO se permite a quien tenga el
''' permiso "produccion.lotes.anular", y se registra con el usuario y el motivo.
''' </summary>
Partial Public Class frmAnularProduccion

    Public Sub New()
        InitializeComponent()
        AddHandler btnAnular.Click, AddressOf btnAnular_Click
        AddHandler btnRefrescar.Click, Sub() Cargar()
        AddHandler btnCerrar.Click, Sub() Me.Close()
    End Sub

    Private Sub frmAnularProduccion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' A styling failure is ignored so the list still loads.
            HtmlString.FormBaccolor(Me)
        Catch
        End Try
        Cargar()
    End Sub

    ' Lista las producciones ya ejecutadas (estado 1), las más recientes arriba.
    Private Sub Cargar()
        ' The list is cleared before querying, so a failed query leaves it empty.
        lista.Items.Clear()
        Dim ds As DataSet
        Try
            ' ORDER BY p.id DESC with LIMIT 200 keeps only the 200 highest ids. The subitem order
            ' built below (id, fecha, lote, Descripcion, cant_producida, costo, usuario) fixes the
            ' indexes 3 and 4 that btnAnular_Click reads.
            ds = BDTools.CargaDS("SELECT p.id, p.fecha, IFNULL(p.lote,'') lote, a.Descripcion, p.cant_producida, " & _
                     "       p.costo_total_real, p.id_usuario " & _
                     "  FROM tbl_producciones p " & _
                     "  JOIN tbl_recetas r ON r.id = p.id_receta " & _
                     "  JOIN tbl_articulos a ON a.id = r.id_articulo_prod " & _
                     " WHERE p.estado = 1 " & _
                     " ORDER BY p.id DESC LIMIT 200")
            For Each r As DataRow In ds.Tables(0).Rows
                Dim it As New ListViewItem(Convert.ToString(r("id")))
                it.SubItems.Add(Convert.ToDateTime(r("fecha")).ToString("dd/MM/yyyy HH:mm"))
                it.SubItems.Add(Convert.ToString(r("lote")))
                it.SubItems.Add(Convert.ToString(r("Descripcion")))
                it.SubItems.Add(Convert.ToDecimal(r("cant_producida")).ToString("N3"))
                it.SubItems.Add(Convert.ToDecimal(r("costo_total_real")).ToString("N2"))
                it.SubItems.Add(Convert.ToString(r("id_usuario")))
                lista.Items.Add(it)
            Next
        Catch ex As Exception
            EventLogHelper.LogError("frmAnularProduccion.Cargar", ex, Nothing)
            MessageBox.Show(Me, "No se pudo cargar la lista:" & vbCrLf & vbCrLf & ex.Message, "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' This runs after the Try as well, so after an error it reports 0.
        lblAyuda.Text = String.Format("{0} producción(es) ejecutada(s).", lista.Items.Count)
    End Sub

    Private Sub btnAnular_Click(sender As Object, e As EventArgs)
        ' Only the "ver" right on this key is checked. Insert, edit and delete rights are not
        ' consulted.
        If Not PermisosHelper.PuedeVer("produccion.lotes.anular") Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Su perfil no tiene permiso para anular producciones.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        If lista.SelectedItems.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Elige la producción que quieres anular.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        Dim motivo As String = txtMotivo.Text.Trim()
        ' The length is measured after Trim. For example, "sin stock" has 9 characters and is
        ' rejected.
        If motivo.Length < 10 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Escribe el motivo de la anulación (al menos 10 caracteres).", MessageBoxEffects.MessageType.Warning)
            txtMotivo.Focus()
            Return
        End If
        ' The item Text holds the id column. Val reads its leading number, so text that is not a
        ' number yields 0.
        Dim idProd As Integer = CInt(Val(lista.SelectedItems(0).Text))
        Dim producto As String = lista.SelectedItems(0).SubItems(3).Text
        Dim cantidad As String = lista.SelectedItems(0).SubItems(4).Text
        If MessageBox.Show(Me, String.Format("¿Anular la producción #{0}?", idProd) & vbCrLf & vbCrLf &
                           String.Format("{0} de {1}", cantidad, producto) & vbCrLf & vbCrLf &
                           "Se devolverán los insumos al almacén y se retirará el terminado.",
                           "Confirmar anulación", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return

        ' Disabling the button stops a second click from starting another call while this one
        ' runs.
        btnAnular.Enabled = False
        Try
            DatabaseHelper.RunInTransaction(Sub(tx As MySqlTransaction)
                DatabaseHelper.ExecuteNonQuery(tx, "CALL sp_anular_produccion(@id, @usu, @mot)",
                    New MySqlParameter("@id", idProd),
                    New MySqlParameter("@usu", BDTools._usuarioLogueado),
                    New MySqlParameter("@mot", motivo))
            End Sub)
            ' This line is reached only if RunInTransaction returns without throwing.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Producción #{0} anulada. Insumos devueltos y terminado retirado.", idProd), MessageBoxEffects.MessageType.Hability)
            txtMotivo.Clear()
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmAnularProduccion.Anular", ex, String.Format("id={0}", idProd))
            MessageBox.Show(Me, "No se pudo anular (no se modificó nada):" & vbCrLf & vbCrLf & ex.Message, "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                ' Re-enabling runs on both success and failure. Any error while doing so is
                ' swallowed.
                btnAnular.Enabled = True
            Catch
            End Try
        End Try
    End Sub

End Class
