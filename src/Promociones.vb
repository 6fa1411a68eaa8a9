''' <summary>
''' Lists promotions from tbl_ofertas joined to their type in LstDetalle, filtered by date range,
''' type and description, and opens the Promocion dialog to create or edit one. On load the window
''' gets a toolbar whose buttons call the same Buscar, Exportar, EditarPromocion and new-promotion
''' routines as the hidden panel buttons, plus an activity panel that records the opening and each
''' export outcome. Buscar turns the filter controls into a WHERE fragment and hands the full query
''' to ListViewLS, which fills the list. Creating and editing both run a modal Promocion and then
''' call Buscar again so the list reflects the change.
''' </summary>
Public Class Promociones

    Dim VarDato As String = ""
    Dim VarLp As String = ""
    Dim VarCodigoEAN As String = ""
    Dim VarCodigoSpeed As String = ""
    Dim VarDesde As String = ""
    Dim VarHasta As String = ""
    Dim VarCliente As String = ""
    Dim VarEstado As String = ""
    ''' <summary>
    ''' Created only in EstandarizarVentana; Exportar writes to it, so it depends on that setup
    ''' having completed.
    ''' </summary>
    Private _bitacora As PanelActividad
    Private _barra As System.Windows.Forms.ToolStrip
    Private Sub Promociones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' A failure while building the layout is logged and does not stop the load, so the
            ' first search below still runs.
            EstandarizarVentana()
        Catch ex As Exception
            EventLogHelper.LogError("Promociones.EstandarizarVentana", ex, Nothing)
        End Try
        ' The pickers start blank, so Buscar lists the promotions active today; once the user
        ' picks a date the picker shows it and the chosen range applies.
        For Each fecha In {TxtDesde, TxtHasta}
            fecha.Format = DateTimePickerFormat.Custom : fecha.CustomFormat = " "
            ' Switching to Short on the first change makes Text a real date, which Buscar then
            ' passes to CDate; nothing in this form sets the picker blank again.
            AddHandler fecha.ValueChanged, Sub(s, ev) CType(s, DateTimePicker).Format = DateTimePickerFormat.Short
        Next
        Buscar()
    End Sub

    Private Sub EstandarizarVentana()
        Me.Text = "Ofertas y promociones"
        _barra = New System.Windows.Forms.ToolStrip() With {
            .Dock = DockStyle.Top,
            .GripStyle = ToolStripGripStyle.Hidden
        }
        ' The Nueva button calls the click handler directly, which works even though CmdNuevo is
        ' hidden further down.
        _barra.Items.Add(Boton("&Nueva", "prom_nueva.png", System.Drawing.Color.FromArgb(13, 110, 106), Sub() CmdNuevo_Click(CmdNuevo, EventArgs.Empty)))
        _barra.Items.Add(Boton("&Editar", "prom_editar.png", System.Drawing.Color.FromArgb(30, 64, 175), AddressOf EditarPromocion))
        _barra.Items.Add(New ToolStripSeparator())
        _barra.Items.Add(Boton("&Buscar", "prom_buscar.png", System.Drawing.Color.FromArgb(30, 64, 175), Sub() Buscar()))
        _barra.Items.Add(Boton("E&xportar", "prom_exportar.png", System.Drawing.Color.FromArgb(30, 64, 175), AddressOf Exportar))
        _barra.Items.Add(New ToolStripSeparator())
        _barra.Items.Add(Boton("&Cerrar", "prom_cerrar.png", System.Drawing.Color.FromArgb(120, 120, 120), Sub() Me.Close()))

        ' Los botones del panSearch quedan redundantes con el toolbar; se ocultan.
        CmdNuevo.Visible = False
        CmdBuscar.Visible = False
        CmdExportar.Visible = False
        CmdSalir.Visible = False
        panSearch.Height = 62

        Me.Controls.Add(_barra)
        _barra.BringToFront()
        OCStandards.AplicarEstandarToolbar(_barra)

        ' WinForms docks controls from the back of the z-order forward, so the toolbar is brought
        ' front before panSearch, and LstDetalle, brought front last, fills whatever space is
        ' left.
        panSearch.BringToFront()
        LstDetalle.Dock = DockStyle.Fill
        LstDetalle.BringToFront()
        LstDetalle.View = View.Details
        LstDetalle.FullRowSelect = True
        LstDetalle.GridLines = False
        LstDetalle.Font = New System.Drawing.Font("Segoe UI", 9.0!)

        _bitacora = New PanelActividad(Me, 96)
        _bitacora.Info("Modulo", "Ofertas y promociones abierta.")
    End Sub

    Private Function Boton(texto As String, icono As String, color As System.Drawing.Color, accion As Action) As ToolStripButton
        Dim b As New ToolStripButton(texto) With {
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
            .TextImageRelation = TextImageRelation.ImageBeforeText,
            .AutoSize = True,
            .ForeColor = color,
            .Image = OCStandards.Icono(icono)
        }
        ' When OCStandards.Icono finds no image for the file name, the button shows text only
        ' instead of an empty image slot.
        If b.Image Is Nothing Then b.DisplayStyle = ToolStripItemDisplayStyle.Text
        ' Sender and event args are ignored; each toolbar button just runs the action it was
        ' given.
        AddHandler b.Click, Sub() accion.Invoke()
        Return b
    End Function

    Private Sub Exportar()
        Try
            ' An empty list produces no file; a warning goes to the activity panel instead.
            If LstDetalle.Items.Count = 0 Then
                _bitacora.Aviso("Exportar", "No hay promociones en la lista para exportar.")
                Return
            End If
            Dim export As New xmlClassExport()
            ' The string returned by ExportListView is the file that is opened in the spreadsheet
            ' app and logged as the success message.
            Dim archivo As String = export.ExportListView(LstDetalle)
            ExcelXmlExporter.OpenWithSpreadsheetApp(archivo)
            _bitacora.Exito("Exportar", archivo)
        Catch ex As Exception
            EventLogHelper.LogError("Promociones.Exportar", ex, Nothing)
            _bitacora.Falla("Exportar", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares text for a single-quoted SQL literal: Nothing becomes an empty string, and every
    ''' backslash and single quote is doubled, so CAFE' A\B becomes CAFE'' A\\B. Only the type and
    ''' description filters go through it; dates are rebuilt by Format instead.
    ''' </summary>
    Private Function SqlTexto(valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    Public Sub Buscar()
        Dim querywhere As String
        querywhere = ""
        ' A picker counts as set when its trimmed text is non-empty; the four branches cover
        ' neither, both, only Desde and only Hasta. With both set, only promotions lying wholly
        ' inside the range match: DESDE on or after the start and HASTA on or before the end.
        If Len(TxtDesde.Text.Trim) = 0 And Len(TxtHasta.Text.Trim) = 0 Then
            querywhere = querywhere & IIf(Len(querywhere.Trim) > 0, "AND", "") & "  CURRENT_DATE between DESDE AND  HASTA "
        ElseIf Len(TxtDesde.Text.Trim) > 0 And Len(TxtHasta.Text.Trim) > 0 Then
            ' CDate parses the picker text with the current culture, and Format rewrites it as
            ' yyyy-MM-dd so the SQL literal does not depend on the regional short format.
            querywhere = querywhere & IIf(Len(querywhere.Trim) > 0, "AND", "") & "  DESDE >= '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' AND HASTA<= '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'"
        ElseIf Len(TxtDesde.Text.Trim) > 0 And Len(TxtHasta.Text.Trim) = 0 Then
            querywhere = querywhere & IIf(Len(querywhere.Trim) > 0, "AND", "") & "  DESDE >= '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "'"
        ElseIf Len(TxtDesde.Text.Trim) = 0 And Len(TxtHasta.Text.Trim) > 0 Then
            querywhere = querywhere & IIf(Len(querywhere.Trim) > 0, "AND", "") & "  HASTA <= '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'"

        End If
        If Len(Trim(TxtId.Text)) > 0 Then
            ' The upper-cased text is matched against o.tipo, the column joined to the type id,
            ' through a single-value IN list.
            querywhere = querywhere & IIf(Len(querywhere.Trim) > 0, "AND", "") & " tipo in('" & SqlTexto(TxtId.Text.ToUpper) & "') "
        End If

        If Len(Trim(TxtNom.Text)) > 0 Then
            ' Substring match: the upper-cased text is wrapped in % wildcards, so VERANO finds
            ' OFERTA VERANO 2X1.
            querywhere = querywhere & IIf(Len(querywhere.Trim) > 0, "AND", "") & " o.descripcion like '%" & SqlTexto(TxtNom.Text.ToUpper) & "%' "
        End If


        ' The fixed "WHERE o.ID>0 AND" needs querywhere to be non-empty. The date block gives the
        ' first condition, so it must stay ahead of the type and description filters.
        ' EditarPromocion reads o.id back from the first column.
        ListViewLS(LstDetalle, "select o.id Oferta, t.id idTipo,t.Descripcion Tipo, factor,cast(desde as date) Desde,hasta,hora,o.Descripcion Comentarios  " &
                 " from (tbl_ofertas o inner join tbl_ofertastipo t on o.tipo=t.id) WHERE o.ID>0 AND " & querywhere & "  ORDER BY o.id ", False, "", 0, -1)

    End Sub

    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        EditarPromocion()
    End Sub

    Private Sub EditarPromocion()
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBox.Show("Seleccione una promocion de la lista.", "Promociones", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim id As Integer = 0
        ' If the first column is not numeric, TryParse leaves id at 0 and the check below silently
        ' skips opening the editor.
        Integer.TryParse(LstDetalle.SelectedItems.Item(0).Text, id)
        If id <= 0 Then Return
        Dim oP As New Promocion
        oP.cargar(id)
        ' Load binds the type combo and resets the dates, so Tm_Tick loads the record again once
        ' the form is up; otherwise saving would store today's dates.
        oP.Tm.Enabled = True
        ' The list is reloaded after the dialog closes whether the user saved or cancelled,
        ' because the dialog result is not checked.
        oP.ShowDialog()
        oP.Dispose()
        Buscar()
    End Sub

    Private Sub CmdBuscar_Click(sender As Object, e As EventArgs) Handles CmdBuscar.Click
        Buscar()
    End Sub

    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged

    End Sub

    Private Sub CmdNuevo_Click(sender As Object, e As EventArgs) Handles CmdNuevo.Click
        ' Without a cargar call the dialog opens with no record loaded, which is how a new
        ' promotion is entered.
        Dim oP As New Promocion
        oP.ShowDialog()
        oP.Dispose()
        Buscar()
    End Sub
End Class
