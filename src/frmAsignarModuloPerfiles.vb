' ===================================================================================================
' frmAsignarModuloPerfiles.vb
' ===================================================================================================

Imports System.Windows.Forms

''' <summary>
''' Dialog that grants one module to chosen active access profiles with one shared set of permission
''' flags; callers must set ModuloCodigo and ModuloDescripcion before showing it, since Load reads
''' them.
''' </summary>
Public Class frmAsignarModuloPerfiles
    ''' <summary>
    ''' Module key stored in tbl_perfiles_modulo.modulo; it decides which profiles start checked and
    ''' which rows are saved or deleted.
    ''' </summary>
    Public ModuloCodigo As String = ""
    Public ModuloDescripcion As String = ""

    ''' <summary>
    ''' Lets the checked list show Nombre while keeping Id for the save step.
    ''' </summary>
    Private Class PerfilItem
        Public Property Id As Integer
        Public Property Nombre As String
        Public Overrides Function ToString() As String
            Return Nombre
        End Function
    End Class

    Private Sub frmAsignarModuloPerfiles_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LblModulo.Text = $"{ModuloCodigo} — {ModuloDescripcion}"
        ' Defaults are view and edit on, insert and delete off; whatever is chosen applies
        ' identically to every checked profile.
        chkVer.Checked = True : chkInsertar.Checked = False
        chkEditar.Checked = True : chkEliminar.Checked = False
        CargarPerfiles()
    End Sub

    Private Sub CargarPerfiles()
        ClstPerfiles.Items.Clear()
        Try
            ' The subquery gives 1 when the profile has a row for this module with puede_ver=1,
            ' and IFNULL turns no row into 0; a profile whose row has view off therefore starts
            ' unchecked, and its row is deleted on accept unless it is rechecked.
            Dim ds = BDTools.CargaDS(
                "SELECT p.id_perfil, p.nombre, " &
                "       IFNULL((SELECT 1 FROM tbl_perfiles_modulo pm WHERE pm.id_perfil=p.id_perfil AND pm.modulo='" & ModuloCodigo.Replace("'", "''") & "' AND pm.puede_ver=1),0) tiene " &
                "  FROM tbl_perfiles_acceso p WHERE p.activo=1 ORDER BY p.nombre")
            For Each r As DataRow In ds.Tables(0).Rows
                Dim item As New PerfilItem With {
                    .Id = Convert.ToInt32(r("id_perfil")),
                    .Nombre = r("nombre").ToString()
                }
                Dim tiene As Boolean = (Convert.ToInt32(r("tiene")) = 1)
                ClstPerfiles.Items.Add(item, tiene)
            Next
        Catch ex As Exception
            ' After a load failure the list stays empty, so accepting writes nothing.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub btnSeleccionarTodos_Click(sender As Object, e As EventArgs) Handles btnSeleccionarTodos.Click
        For i As Integer = 0 To ClstPerfiles.Items.Count - 1
            ClstPerfiles.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub btnDeseleccionarTodos_Click(sender As Object, e As EventArgs) Handles btnDeseleccionarTodos.Click
        For i As Integer = 0 To ClstPerfiles.Items.Count - 1
            ClstPerfiles.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Every listed profile is written: checked ones are upserted, overwriting earlier flags, and
    ''' unchecked ones lose their row; cont counts only upserts, so 5 profiles with 3 checked
    ''' reports 3. An exception stops the loop, shows the error and leaves the dialog open.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Try
            Dim pVer = If(chkVer.Checked, 1, 0)
            Dim pIns = If(chkInsertar.Checked, 1, 0)
            Dim pEdit = If(chkEditar.Checked, 1, 0)
            Dim pElim = If(chkEliminar.Checked, 1, 0)
            Dim cont = 0
            For i As Integer = 0 To ClstPerfiles.Items.Count - 1
                Dim p = CType(ClstPerfiles.Items(i), PerfilItem)
                If ClstPerfiles.GetItemChecked(i) Then
                    ' ON DUPLICATE KEY UPDATE
                    BDTools.UpdateRegistrosS(
                        "INSERT INTO tbl_perfiles_modulo (id_perfil, modulo, puede_ver, puede_insertar, puede_editar, puede_eliminar) " &
                        $"VALUES ({p.Id}, '{ModuloCodigo.Replace("'", "''")}', {pVer}, {pIns}, {pEdit}, {pElim}) " &
                        $"ON DUPLICATE KEY UPDATE puede_ver={pVer}, puede_insertar={pIns}, puede_editar={pEdit}, puede_eliminar={pElim}")
                    cont += 1
                Else
                    ' Quita la asignación si se desmarcó
                    BDTools.UpdateRegistrosS(
                        $"DELETE FROM tbl_perfiles_modulo WHERE id_perfil={p.Id} AND modulo='{ModuloCodigo.Replace("'", "''")}'")
                End If
            Next
            ' Set before Close so the caller reads OK.
            DialogResult = DialogResult.OK
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Módulo '{ModuloCodigo}' aplicado a {cont} perfil(es).", MessageBoxEffects.MessageType.Hability)
            Close()
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al guardar: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
