' A Windows Forms screen for physical inventory counts: it lists counts in a date range, opens one
' in the Tomaconteofisico dialog, exports detail, adjustment or daily summary data to Excel, and
' moves a count forward through its states. Most actions work on the first selected row of
' LstDetalle, whose first column text is used as id_inventario in the queries. The estado column
' of tbl_tomainventah decides BtnIniciar's image, caption and enabled flag through
' CambiarImagenBoton. Search and export handlers disable the toolbar with ActivaTools(False) while
' they run, re-enable it, then let ActivaToolsP set btnExcel from whether the list has rows.
Imports HtmlAgilityPack

Public Class TomaInventarios
    Private Sub TomaInventarios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim DFec As Date = Date.Now
        ' The search start defaults to seven days before today; for example, on the 15th it
        ' becomes the 8th. TxtHasta is not set here.
        Dim DFecha As Date = DateAdd(DateInterval.Day, -7, DFec)
        TxtDesde.Value = DFecha
        LstDetalle.Dock = DockStyle.Fill
        HtmlString.FormBaccolor(Me)
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click

        ' The id comes from the selected row's text, so there is nothing to export without a
        ' selection.
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar un inventario antes de continuar.",
                                "Advertencia",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
            Exit Sub
        End If
        ActivaTools(False)
        Dim wCodigo As String = ""
        wCodigo = String.Format("SELECT * FROM vw_tomainventario WHERE id_inventario={0}", LstDetalle.SelectedItems(0).Text)
        ' The name is the RutaSunatTempo folder, a fixed prefix, then GenerateGUID's result, so
        ' each export is written under its own name.
        Dim newFileName As String = RutaSunatTempo + "\" + "Inventario" & GenerateGUID() & ".xlsx"
        ExportarXML.ExportarDataSet(wCodigo, newFileName, True)
        ActivaTools(True)
        ' ActivaToolsP runs after ActivaTools(True), so btnExcel ends up enabled only when the
        ' list has rows.
        ActivaToolsP(False)
    End Sub

    ''' <summary>
    ''' Enables or disables the search, export and adjustment buttons together so no second action
    ''' starts while one is running.
    ''' </summary>
    Private Sub ActivaTools(Opcion As Boolean)
        btnExcel.Enabled = Opcion
        BtnReporteAjustes.Enabled = Opcion
        btnBuscar.Enabled = Opcion
        btnAjustes.Enabled = Opcion
        btnAjustes.Enabled = Opcion
        btnResumen.Enabled = Opcion

    End Sub
    Private Sub ActivaToolsP(Opcion As Boolean)
        ' Only whether the list has rows is checked, not the selection; the export handlers check
        ' the selection themselves.
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If

    End Sub


    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        ' LoadChecks comes before ShowDialog on both the new-count and the edit path.
        Tomaconteofisico.LoadChecks()
        Tomaconteofisico.ShowDialog()
    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        If LstDetalle.SelectedItems.Count > 0 Then
            Tomaconteofisico.LoadChecks()
            ' Carga loads the selected count between LoadChecks and ShowDialog; CInt throws if the
            ' first column is not numeric.
            Tomaconteofisico.Carga(CInt(LstDetalle.SelectedItems(0).Text))
            Tomaconteofisico.ShowDialog()
        End If
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ActivaTools(False)
        Dim wCodigo As String = ""
        Dim COM As String = ""
        Dim wwhere As String = ""


        ' Whitespace-only text passes this check but trims to empty, which gives LIKE '%' and
        ' matches every non-null Descripcion.
        If TxtCom.Text <> "" Then
            ' Doubling backslashes and quotes keeps them in the comment inside the SQL literal. The
            ' trailing % makes this a prefix match.
            COM &= "Descripcion LIKE '" & TxtCom.Text.Trim.Replace("\", "\\").Replace("'", "''") & "%'"
        End If

        If COM <> "" Then
            ' The description filter is joined with AND, so it narrows the date range and does not
            ' replace it.
            wwhere = " AND " & COM
        End If

        ' CDate reads the picker text using the current culture, and the yyyy-MM-dd format keeps
        ' the SQL literal independent of it; BETWEEN includes both ends.
        wCodigo = "SELECT * FROM vw_tomainventarioh WHERE Fecha BETWEEN '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' AND '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" & wwhere
        ModListview.ListViewLS(LstDetalle, wCodigo, False, "", 0, -1)
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    Private Sub BtnReporteAjustes_Click(sender As Object, e As EventArgs) Handles BtnReporteAjustes.Click
        If LstDetalle.SelectedItems.Count > 0 Then
            ActivaTools(False)
            Dim wCodigo As String = ""
            wCodigo = String.Format("SELECT * FROM vw_toma_ajustes_inventario WHERE id_inventario={0}", LstDetalle.SelectedItems(0).Text)
            Dim newFileName As String = RutaSunatTempo + "\" + "InventarioAjustes" & GenerateGUID() & ".xlsx"
            ExportarXML.ExportarDataSet(wCodigo, newFileName, True)
            ActivaTools(True)
            ActivaToolsP(False)
        Else
            MessageBox.Show("Debe seleccionar un inventario antes de continuar.",
                                "Advertencia",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
            Exit Sub
        End If
    End Sub

    Private Sub BtnIniciar_Click(sender As Object, e As EventArgs) Handles BtnIniciar.Click
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        Dim estado As Integer = CInt(BuscarDato(String.Format("SELECT estado FROM tbl_tomainventah WHERE id_inventario={0}", LstDetalle.SelectedItems(0).Text), 0))
        ' Only two forward steps exist, 1 to 2 and 2 to 3, and each needs a Yes. Answering No or
        ' any other state leaves estado as read, so the button is redrawn for the current state.
        Select Case estado
            Case 1
                Dim confirmacion1 As DialogResult = MessageBox.Show(
                        "¿Desea iniciar el conteo de físico de inventario?",
                        "Confirmación",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question)
                If confirmacion1 = DialogResult.Yes Then
                    Call BDTools.UpdateRegistrosC(String.Format("update tbl_tomainventah set estado=2 where id_inventario={0}", LstDetalle.SelectedItems(0).Text))
                    estado = 2
                End If
            Case 2
                Dim confirmacion2 As DialogResult = MessageBox.Show(
                        "¿Está seguro de finalizar el conteo físico de inventario?",
                        "Confirmación",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question)
                If confirmacion2 = DialogResult.Yes Then
                    Call BDTools.UpdateRegistrosC(String.Format("update tbl_tomainventah set estado=3 where id_inventario={0}", LstDetalle.SelectedItems(0).Text))
                    estado = 3
                End If
        End Select
        CambiarImagenBoton(BtnIniciar, estado)
    End Sub
    ''' <summary>
    ''' Maps a count state to the button's look. In states 3, 4 and 99 the button is disabled, so
    ''' the count cannot be advanced again. Any other value leaves the image, caption and enabled
    ''' flag as they were.
    ''' </summary>
    Public Sub CambiarImagenBoton(ByRef boton As ToolStripButton, estado As Integer)
        Dim imagen As Image = Nothing
        Select Case estado
            Case 1
                imagen = My.Resources.Play
                boton.Enabled = True
                boton.Text = "Inciar el conteo físico de inventario"
            Case 2
                imagen = My.Resources._Stop
                boton.Enabled = True
                boton.Text = "Finalizar el conteo físico de inventario"
            Case 3
                imagen = My.Resources.Final
                boton.Enabled = False
                boton.Text = "Conteo físico de inventario concluido"
            Case 4
                imagen = My.Resources.Pause
                boton.Enabled = False
                boton.Text = "Inventario con ajustes realizado"
            Case 99
                imagen = My.Resources.Pause
                boton.Enabled = False
                boton.Text = "Conteo físico anulado"
        End Select
        If imagen IsNot Nothing Then
            boton.Image = imagen
            ' Processes pending messages so the toolbar repaints with the new image right away.
            My.Application.DoEvents()
        End If


    End Sub

    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged
        If LstDetalle.SelectedItems.Count > 0 Then
            ' The state is read again on every selection change, so the button follows the
            ' database and not a cached list value.
            Dim estado As Integer = CInt(BuscarDato(String.Format("SELECT estado FROM tbl_tomainventah WHERE id_inventario={0}", LstDetalle.SelectedItems(0).Text), 0))
            CambiarImagenBoton(BtnIniciar, estado)
        End If
    End Sub

    Private Sub btnResumen_Click(sender As Object, e As EventArgs) Handles btnResumen.Click
        If LstDetalle.SelectedItems.Count > 0 Then
            ActivaTools(False)
            ' The ninth column (index 8 counts from 0, index 7 is the eighth) must hold a date;
            ' CDate throws otherwise.
            Dim FechaOK As Date = CDate(LstDetalle.SelectedItems(0).SubItems(7).Text)
            ' The same date is passed as both procedure arguments, so the summary covers that
            ' single day.
            Dim wCodigo As String = String.Format("CALL sp_resumen_toma_conteo('{0}', '{1}')", Format(FechaOK, "yyyy-MM-dd"), Format(FechaOK, "yyyy-MM-dd"))
            Dim newFileName As String = RutaSunatTempo + "\" + "ResumenAjustes" & GenerateGUID() & ".xlsx"
            ExportarXML.ExportarDataSet(wCodigo, newFileName, True)
            ActivaTools(True)
            ActivaToolsP(False)
        Else
            MessageBox.Show("Debe seleccionar un inventario antes de continuar.",
                                "Advertencia",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
            Exit Sub
        End If
    End Sub
End Class
