' Edits one promotion record and its related rows. cargar reads the header from tbl_ofertas, the
' detail rows from tbl_ofertasd into DgList and the attached items from tbl_ofertasitem into
' LstAnexos. The detail layout depends on the promotion type. Choosing a type in CboTipo runs
' AplicarTipoSeleccionado, which relabels, shows or hides and resizes the form, and several types
' also swap the lookup list held by Comodin. CmdSave_Click writes the header, then deletes and
' reinserts every detail and attachment row. CmdExportar_Click renders the saved rows to a PDF and
' opens it. LblId.Text is the shared key throughout: the text "Id" marks an unsaved promotion, and
' every query, save and export takes the id from there.
Imports System.IO
Imports System.Text
Imports Qios.DevSuite.Components
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Public Class Promocion

    ''' <summary>
    ''' Fills the form from promotion Id. The header fields come first, and the selected type then
    ''' decides which detail query runs and how its rows map onto the six DgList columns (key, code,
    ''' article text, "::" marker, quantity, price). The attachment list is loaded last.
    ''' </summary>
    Public Sub cargar(ByVal Id As Integer)
        Dim ds As New DataSet
        Dim sSQL As String
        ' Tipo stays "0" when no header row is found, so none of the typed detail branches below
        ' run.
        Dim Tipo As String = 0
        sSQL = "select * from tbl_ofertas where id=" & Id & ""
        ds = BDTools.CargaDS(sSQL)
        ' Only an exact single match fills the controls; zero rows leave every field as it was.
        If ds.Tables(0).Rows.Count = 1 Then
            LblId.Text = ds.Tables(0).Rows(0).Item("id")
            ' Changing SelectedValue raises SelectedIndexChanged, so AplicarTipoSeleccionado runs
            ' here first. It reshapes the form, clears DgList for several types and resets
            ' LstAnexos, all before the detail and attachment rows below are added.
            CboTipo.SelectedValue = ds.Tables(0).Rows(0).Item("tipo")
            Tipo = ds.Tables(0).Rows(0).Item("tipo")
            TxtCodigo.Text = ds.Tables(0).Rows(0).Item("codigo").ToString
            TxtComentarios.Text = ds.Tables(0).Rows(0).Item("descripcion").ToString
            ' factor goes to TxtCant and unidades to TxtPrecio, the same pairing CmdSave_Click
            ' uses when it writes Factor and Unidades.
            TxtCant.Text = ds.Tables(0).Rows(0).Item("factor")
            TxtPrecio.Text = ds.Tables(0).Rows(0).Item("unidades")
            TxtDesde.Value = ds.Tables(0).Rows(0).Item("desde")
            TxtHasta.Value = ds.Tables(0).Rows(0).Item("hasta")
            ' The stored TIME comes back as a TimeSpan; the picker takes it as a value, not as text.
            TxtHora.Value = TxtHora.Value.Date + CType(ds.Tables(0).Rows(0).Item("hora"), TimeSpan)
        End If
        ' Tipo is a String here, so the numeric comparisons below convert it, and "3" matches 3.
        ds.Dispose()

        If Tipo = 3 Then
            ' The empty column x pads the result so that item 2 is the article code and items 3
            ' and 4 are quantity and price, matching the grid order.
            ds = BDTools.CargaDS("select id_padre Id,'' x, id_articulo,cantidad,precio from tbl_ofertasd where id_padre=" & LblId.Text & "")
            If ds.Tables(0).Rows.Count >= 1 Then
                DgList.Columns(2).Width = 400
                DgList.Columns(4).HeaderText = "Cant."
                DgList.Columns(5).HeaderText = "Prec."
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1
                    ' Runs one description lookup per detail row. The code is trimmed so that
                    ' padded codes still match tbl_articulos.id.
                    Dim descr As String = Conexion.BuscarDato("select Descripcion from tbl_articulos where id='" & ds.Tables(0).Rows(i).Item(2).ToString.Trim & "'", Conexion.TI.T)
                    ' Column 2 receives "code - description", for example "A100 - Arroz".
                    ' CmdSave_Click splits that text on "-" and trims the first part back to
                    ' "A100", so the round trip holds only while the code itself has no hyphen.
                    ' Quantity and price are preformatted with "##,#00.00", so 5 shows as "05.00"
                    ' and 1234.5 as "1,234.50".
                    DgList.Rows.Add(ds.Tables(0).Rows(i).Item(0).ToString.Trim, ds.Tables(0).Rows(i).Item(1).ToString.Trim, ds.Tables(0).Rows(i).Item(2).ToString.Trim & " - " & descr, "::", Format(CDbl(ds.Tables(0).Rows(i).Item(3)), "##,#00.00"), Format(CDbl(ds.Tables(0).Rows(i).Item(4)), "##,#00.00"))
                Next
                ' Sets two-decimal display and right alignment for the quantity and price columns
                ' after the rows are in.
                DgList.Columns(4).DefaultCellStyle.Format = "N2"
                DgList.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                DgList.Columns(5).DefaultCellStyle.Format = "N2"
                DgList.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            End If
            ds.Dispose()
        End If

        ' Type 4 stores one detail row per weekday, each with id_articulo in the form "brand|day",
        ' as CmdSave_Click writes them. This branch folds those rows back into day check boxes and
        ' a single grid line.
        If Tipo = 4 Then
            ds = BDTools.CargaDS("select id_padre Id, id_articulo,cantidad,precio from tbl_ofertasd where id_padre=" & LblId.Text & "")
            If ds.Tables(0).Rows.Count >= 1 Then
                DgList.Columns(4).HeaderText = "%."
                DgList.Columns(5).HeaderText = "S/."
                ' Loads the brand/bank list into Comodin with BRAND as its value, so the brand
                ' text taken from "brand|day" can be matched against it.
                CargaDetOpt("BRAND")
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1
                    ' For "X|vie", dato(0) is the brand "X" and dato(1) is the day code "vie".
                    Dim dato() As String = ds.Tables(0).Rows(i).Item(1).ToString.Trim.Split("|")
                    ' From here to the end of cargar, errors are skipped. A value without "|"
                    ' therefore leaves dato(1) out of range, and the day checks simply do nothing
                    ' for that row.
                    On Error Resume Next
                    If dato(1) = "lun" Then
                        ChkLunes.Checked = True
                    End If
                    If dato(1) = "mar" Then
                        ChkMartes.Checked = True
                    End If
                    If dato(1) = "mie" Then
                        ChkMiercoles.Checked = True
                    End If
                    If dato(1) = "jue" Then
                        Chkjueves.Checked = True
                    End If
                    If dato(1) = "vie" Then
                        ChkViernes.Checked = True
                    End If
                    If dato(1) = "sab" Then
                        ChkSabado.Checked = True
                    End If
                    If dato(1) = "dom" Then
                        ChkDomingo.Checked = True
                    End If
                    ' Only the first detail row becomes a grid line. The others differ only in
                    ' their day suffix, which has already ticked its check box.
                    If i = 0 Then
                        DgList.Rows.Add(ds.Tables(0).Rows(0).Item(0).ToString.Trim, dato(0), "", "::", Format(CDbl(ds.Tables(0).Rows(i).Item(2)), "##,#00.00"), Format(CDbl(ds.Tables(0).Rows(i).Item(3)), "##,#00.00"))
                    End If
                Next
                DgList.Columns(4).DefaultCellStyle.Format = "N2"
                DgList.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                DgList.Columns(5).DefaultCellStyle.Format = "N2"
                DgList.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
            ds.Dispose()
        End If

        ' Types 5, 6 and 7 copy id_articulo into column 1 unchanged and leave the article-text
        ' column empty.
        If Tipo = 5 Then
            ds = BDTools.CargaDS("select id_padre Id, id_articulo,cantidad,precio from tbl_ofertasd where id_padre=" & LblId.Text & "")
            If ds.Tables(0).Rows.Count >= 1 Then
                DgList.Columns(4).HeaderText = "%."
                DgList.Columns(5).HeaderText = "S/."
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1
                    DgList.Rows.Add(ds.Tables(0).Rows(i).Item(0).ToString.Trim, ds.Tables(0).Rows(i).Item(1).ToString.Trim, "", "::", Format(CDbl(ds.Tables(0).Rows(i).Item(2)), "##,#00.00"), Format(CDbl(ds.Tables(0).Rows(i).Item(3)), "##,#00.00"))
                Next
                DgList.Columns(4).DefaultCellStyle.Format = "N2"
                DgList.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                DgList.Columns(5).DefaultCellStyle.Format = "N2"
                DgList.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
            ds.Dispose()
        End If
        If Tipo = 6 Then
            ds = BDTools.CargaDS("select id_padre Id, id_articulo,cantidad,precio from tbl_ofertasd where id_padre=" & LblId.Text & "")
            If ds.Tables(0).Rows.Count >= 1 Then
                DgList.Columns(4).HeaderText = "%."
                DgList.Columns(5).HeaderText = "S/."
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1
                    DgList.Rows.Add(ds.Tables(0).Rows(i).Item(0).ToString.Trim, ds.Tables(0).Rows(i).Item(1).ToString.Trim, "", "::", Format(CDbl(ds.Tables(0).Rows(i).Item(2)), "##,#00.00"), Format(CDbl(ds.Tables(0).Rows(i).Item(3)), "##,#00.00"))
                Next
                DgList.Columns(4).DefaultCellStyle.Format = "N2"
                DgList.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                DgList.Columns(5).DefaultCellStyle.Format = "N2"
                DgList.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
            ds.Dispose()
        End If
        If Tipo = 7 Then
            ds = BDTools.CargaDS("select id_padre Id, id_articulo,cantidad,precio from tbl_ofertasd where id_padre=" & LblId.Text & "")
            If ds.Tables(0).Rows.Count >= 1 Then
                DgList.Columns(4).HeaderText = "%."
                DgList.Columns(5).HeaderText = "S/."
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1
                    DgList.Rows.Add(ds.Tables(0).Rows(i).Item(0).ToString.Trim, ds.Tables(0).Rows(i).Item(1).ToString.Trim, "", "::", Format(CDbl(ds.Tables(0).Rows(i).Item(2)), "##,#00.00"), Format(CDbl(ds.Tables(0).Rows(i).Item(3)), "##,#00.00"))
                Next
                DgList.Columns(4).DefaultCellStyle.Format = "N2"
                DgList.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                DgList.Columns(5).DefaultCellStyle.Format = "N2"
                DgList.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
            ds.Dispose()
        End If
        ' Type 8 shows only the part of id_articulo before any "|"; a value without "|" is shown
        ' whole.
        If Tipo = 8 Then
            ds = BDTools.CargaDS("select id_padre Id, id_articulo,cantidad,precio from tbl_ofertasd where id_padre=" & LblId.Text & "")
            If ds.Tables(0).Rows.Count >= 1 Then
                DgList.Columns(2).Width = 400
                DgList.Columns(4).HeaderText = "%."
                DgList.Columns(5).HeaderText = "S/."
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1
                    Dim Dato() As String = ds.Tables(0).Rows(i).Item(1).ToString.Trim.Split("|")
                    DgList.Rows.Add(ds.Tables(0).Rows(i).Item(0).ToString.Trim, Dato(0), "", "::", Format(CDbl(ds.Tables(0).Rows(i).Item(2)), "##,#00.00"), Format(CDbl(ds.Tables(0).Rows(i).Item(3)), "##,#00.00"))
                Next
                DgList.Columns(4).DefaultCellStyle.Format = "N2"
                DgList.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                DgList.Columns(5).DefaultCellStyle.Format = "N2"
                DgList.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
            ds.Dispose()
        End If

        ' Loads the attachments for this id after the type change above has reset LstAnexos, so
        ' the stored attachments are what remain visible.
        ModListview.ListViewLS(LstAnexos, "SELECT Id_pad Id, Cod Id_articulo, tbl_articulos.Descripcion, Cantidad, Precio,''X FROM (tbl_ofertasitem INNER JOIN tbl_articulos ON Cod = tbl_articulos.id) where id_pad=" & LblId.Text & "", False, "", 0, -1)

    End Sub
    ''' <summary>
    ''' Wraps the layout change so that a failure is logged and reported to the user instead of
    ''' escaping the event, and the combo keeps the new selection.
    ''' </summary>
    Private Sub CboTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboTipo.SelectedIndexChanged
        Try
            AplicarTipoSeleccionado()
        Catch ex As Exception
            EventLogHelper.LogError("Promocion.CboTipo_SelectedIndexChanged", ex,
                $"tipo={If(CboTipo.SelectedValue IsNot Nothing, CboTipo.SelectedValue.ToString(), "?")}")
            MessageBox.Show("No se pudo preparar el formulario para ese tipo de oferta:" & vbCrLf & vbCrLf & ex.Message,
                            "Promociones", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Adapts the form to the selected type. Each type has its own independent If block: they are
    ''' not chained with Else, and any type without a block leaves the controls as the previous type
    ''' set them. Types that work with DgList set the height to 615; the others set 357. Type 7
    ''' matches two blocks, and the later one runs last, so its settings stand.
    ''' </summary>
    Private Sub AplicarTipoSeleccionado()

        ' Returns quietly when nothing is selected, as can happen while the combo has no items or
        ' no selection.
        If CboTipo.SelectedValue Is Nothing Then Exit Sub
        Dim tipoSel As Integer = CInt(CboTipo.SelectedValue)

        If tipoSel = 0 Then
            LblCod.Visible = True
            TxtCodigo.Visible = True
            LblCod.Text = "Código de árticulo"
            LblDescripcion.Visible = True
            LblFactor.Text = "Cantidad Minima"
            LblCantidad.Text = "Precio S/."
            LblFactor.Visible = True
            TxtPrecio.Visible = True
            TxtCant.Visible = True
            LblCantidad.Visible = True
            TxtCant.Enabled = True
            TxtPrecio.Enabled = True
            gpodias.Visible = False
            Me.Size = New Size(810, 357)
            ' Types 0 and 1 discard any grid lines, because those types keep all their data in the
            ' header fields.
            DgList.Rows.Clear()
        End If

        If tipoSel = 1 Then
            LblCod.Visible = True
            TxtCodigo.Visible = True
            TxtCant.Visible = True
            LblCantidad.Visible = True
            LblCod.Text = "Código de árticulo"
            LblDescripcion.Visible = True
            LblCantidad.Text = "Precio S/."
            TxtCant.Enabled = True
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            Me.Size = New Size(810, 357)
            DgList.Rows.Clear()
            gpodias.Visible = False
        End If

        If tipoSel = 7 Then
            LblCod.Visible = True
            TxtCodigo.Visible = True
            TxtCant.Visible = True
            LblCantidad.Visible = True
            LblCod.Text = "Código de árticulo"
            LblDescripcion.Visible = True
            LblCantidad.Text = "Descuento %"
            TxtCant.Enabled = True
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            Me.Size = New Size(810, 357)
            DgList.Rows.Clear()
            gpodias.Visible = False
        End If

        ' Type 3 lists articles to bonify in column 2 with quantity and price. It hides the code
        ' column and shows the Buscar control, and it unbinds Comodin.
        If tipoSel = 3 Then
            LblCod.Visible = True
            TxtCodigo.Visible = True
            LblCod.Text = "Árticulo/Oferta a bonificar"
            LblDescripcion.Visible = True
            LblCantidad.Visible = False
            TxtCant.Visible = False
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            Me.Size = New Size(810, 615)
            DgList.Rows.Clear()
            Comodin.DataSource = Nothing
            gpodias.Visible = False
            DgList.Columns(1).Visible = False
            DgList.Columns(2).Visible = True
            Buscar.Visible = True
            DgList.Columns(4).Visible = True
            DgList.Columns(5).Visible = True
        End If

        ' Type 4 has no code field. The brand goes in grid column 1, and the discount factor goes
        ' in TxtCant; the weekday group gpodias appears only for this type.
        If tipoSel = 4 Then
            LblCod.Text = ""
            LblCod.Visible = False
            TxtCodigo.Visible = False
            LblCantidad.Text = "Factor de Dcto."
            LblCantidad.Visible = True
            LblDescripcion.Visible = False
            TxtCant.Visible = True
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            Me.Size = New Size(810, 615)
            CargaDetOpt("BRAND")
            gpodias.Visible = True
            DgList.Columns(1).Visible = True
            DgList.Columns(2).Visible = False
            Buscar.Visible = False
            DgList.Columns(4).Visible = False
            DgList.Columns(5).Visible = False
        End If

        If tipoSel = 5 Then
            LblCod.Text = "Marca (solo si no es en toda la tienda)"
            TxtCodigo.Visible = True
            LblCantidad.Visible = True
            LblDescripcion.Visible = True
            TxtCant.Visible = True
            LblCantidad.Text = "Factor de Dcto."
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            Me.Size = New Size(810, 615)
            CargaDetOpt("BRAND")
            gpodias.Visible = False
            DgList.Columns(1).Visible = True
            DgList.Columns(2).Visible = False
            Buscar.Visible = False
            DgList.Columns(4).Visible = False
            DgList.Columns(5).Visible = False
        End If

        ' Type 6 fills Comodin from active tbl_marcas rows (ID / MARCA) instead of the brand/bank
        ' union used by the other grid types.
        If tipoSel = 6 Then
            LblCod.Visible = True
            TxtCodigo.Visible = True
            LblCod.Text = "Marca"
            LblDescripcion.Visible = True
            LblCantidad.Text = "Factor Dcto. %"
            LblFactor.Text = ""
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            TxtCant.Visible = True
            LblCantidad.Visible = True
            TxtCant.Enabled = True
            TxtPrecio.Enabled = False
            gpodias.Visible = False
            Me.Size = New Size(810, 615)
            gpodias.Visible = False
            CargaDetLin("MARCA")
            DgList.Columns(1).Visible = True
            DgList.Columns(2).Visible = False
            Buscar.Visible = False
            DgList.Columns(4).Visible = False
            DgList.Columns(5).Visible = False
        End If

        If tipoSel = 7 Then
            LblCod.Visible = True
            TxtCodigo.Visible = True
            TxtCant.Visible = True
            LblCantidad.Visible = True
            LblDescripcion.Visible = True
            LblCod.Text = "Marca"
            LblCantidad.Text = "Descuento %"
            TxtCant.Enabled = True
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            Me.Size = New Size(810, 615)
            CargaDetOpt("BRAND")
            DgList.Rows.Clear()
            gpodias.Visible = False
            DgList.Columns(1).Visible = True
            DgList.Columns(2).Visible = False
            Buscar.Visible = False
            DgList.Columns(4).Visible = True
            DgList.Columns(5).Visible = False
        End If
        ' LblDescripcion is hidden and then shown again a few statements later, so it ends up
        ' visible for type 9.
        If tipoSel = 9 Then
            LblCod.Visible = True
            TxtCodigo.Visible = True
            TxtCant.Visible = True
            LblCantidad.Visible = True
            LblDescripcion.Visible = False
            LblCod.Text = "Linea de produccón o Marca"
            LblDescripcion.Visible = True
            LblCantidad.Text = "Descuento %"
            CargaDetOpt("BRAND")
            TxtCant.Enabled = True
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            Me.Size = New Size(810, 357)
            DgList.Rows.Clear()
            gpodias.Visible = False

        End If
        If tipoSel = 8 Then
            LblCod.Visible = False
            TxtCodigo.Visible = False
            LblDescripcion.Visible = False
            LblCantidad.Text = "Factor Dcto. %"
            LblCantidad.Visible = True
            TxtCant.Visible = True
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            Me.Size = New Size(810, 615)
            CargaDetOpt("BRAND")
            DgList.Rows.Clear()
            gpodias.Visible = False
            DgList.Columns(1).Visible = True
            DgList.Columns(2).Visible = False
            Buscar.Visible = False
            DgList.Columns(4).Visible = False
            DgList.Columns(5).Visible = False
        End If

        If tipoSel = 10 Then
            LblCod.Visible = True
            TxtCodigo.Visible = True
            TxtCant.Visible = False
            LblCantidad.Visible = False
            LblCod.Text = "Código linea"
            LblDescripcion.Visible = True
            LblCantidad.Text = "Precio S/."
            TxtCant.Enabled = False
            LblFactor.Visible = False
            TxtPrecio.Visible = False
            Me.Size = New Size(810, 357)
            DgList.Rows.Clear()
            gpodias.Visible = False
        End If

        ' Runs the attachment query with id_pad=0 on every type change. When cargar is running, it
        ' reloads the real attachments afterwards.
        ModListview.ListViewLS(LstAnexos, "SELECT Id_pad Id, Cod Id_articulo, tbl_articulos.Descripcion, Cantidad, Precio,''X FROM (tbl_ofertasitem INNER JOIN tbl_articulos ON Cod = tbl_articulos.id) where id_pad=0", False, "", 0, -1)
    End Sub

    Private Sub Promocion_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Disposes the form as soon as it closes, so a closed instance cannot be shown again.
        Me.Dispose()
    End Sub

    Private Sub Promocion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Any failure while preparing the form is logged and shown, and the form still opens
            ' in whatever state was reached.
            PrepararFormulario()
        Catch ex As Exception
            EventLogHelper.LogError("Promocion.Load", ex, Nothing)
            MessageBox.Show("No se pudo abrir el editor de promociones:" & vbCrLf & vbCrLf & ex.Message,
                            "Promociones", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' --------------------- BARRA ---------------------

    Private _barra As System.Windows.Forms.ToolStrip

    ''' <summary>
    ''' This builds the visible toolbar. Each button calls the Click handler of a designer button,
    ''' so those handlers remain the only place the work is done. The designer buttons are hidden,
    ''' and PerformClick does nothing on a hidden button.
    ''' </summary>
    Private Sub ArmarBarra()
        ' The toolbar docks at the top with its grip hidden, so it cannot be dragged.
        _barra = New System.Windows.Forms.ToolStrip() With {.Dock = System.Windows.Forms.DockStyle.Top, .GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden}

        ' Save and Export call their Click handlers directly and pass the designer button as
        ' sender.
        _barra.Items.Add(BotonBarra("&Guardar", "prom_guardar.png", System.Drawing.Color.FromArgb(13, 110, 106), Sub() CmdSave_Click(CmdSave, EventArgs.Empty)))
        _barra.Items.Add(New System.Windows.Forms.ToolStripSeparator())
        _barra.Items.Add(BotonBarra("&Anexar lista", "prom_anexar.png", System.Drawing.Color.FromArgb(30, 64, 175), Sub() CmdAnexar.PerformClick()))
        _barra.Items.Add(BotonBarra("&Bonificar", "prom_bonificar.png", System.Drawing.Color.FromArgb(124, 58, 180), Sub() Cmdbonif.PerformClick()))
        _barra.Items.Add(BotonBarra("E&xportar", "prom_exportar.png", System.Drawing.Color.FromArgb(30, 64, 175), Sub() CmdExportar_Click(CmdExportar, EventArgs.Empty)))
        _barra.Items.Add(New System.Windows.Forms.ToolStripSeparator())
        ' Closing through the toolbar also reaches Promocion_FormClosed, which disposes the form.
        _barra.Items.Add(BotonBarra("&Cerrar", "prom_cerrar.png", System.Drawing.Color.FromArgb(120, 120, 120), Sub() Me.Close()))

        CmdSave.Visible = False
        CmdAnexar.Visible = False
        Cmdbonif.Visible = False
        CmdExportar.Visible = False

        ' Moves every undocked control down 27 pixels and grows the form by the same amount, so
        ' the top toolbar does not cover them. Later type changes set Me.Size to fixed heights,
        ' which replace this extra height.
        For Each c As System.Windows.Forms.Control In Me.Controls
            If c.Dock = System.Windows.Forms.DockStyle.None Then c.Top += 27
        Next
        Me.Height += 27

        ' The toolbar is added only after the loop, so the loop does not move it and the control
        ' collection is not changed while it is being enumerated.
        Me.Controls.Add(_barra)
        _barra.BringToFront()
        OCStandards.AplicarEstandarToolbar(_barra)
    End Sub

    ''' <summary>
    ''' Builds one toolbar button with icon, text and colour. Clicking it invokes accion.
    ''' </summary>
    Private Function BotonBarra(texto As String, icono As String, color As System.Drawing.Color, accion As System.Action) As System.Windows.Forms.ToolStripButton
        Dim b = New System.Windows.Forms.ToolStripButton(texto) With {
                .DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText,
                .TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText,
                .AutoSize = True,
                .ForeColor = color,
                .Image = OCStandards.Icono(icono)
        }
        ' Falls back to a text-only button when no icon image is available.
        If b.Image Is Nothing Then b.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        AddHandler b.Click, Sub() accion.Invoke()
        Return b
    End Function

    ''' <summary>
    ''' Order matters here. The type combo is filled first and CargaDetLin then sets Comodin's list.
    ''' The dates start at today and the time shows as HH:mm. ArmarBarra runs last, so its 27-pixel
    ''' shift applies to the final 810x357 layout and the form opens at 384 pixels high.
    ''' </summary>
    Private Sub PrepararFormulario()
        Conexion.Cargar_Combo(CboTipo, "select ID, DESCRIPCION from tbl_ofertastipo order by ID")
        CargaDetLin()
        TxtHora.Format = DateTimePickerFormat.Custom
        TxtHora.CustomFormat = "HH:mm"
        TxtDesde.Value = Now.Date
        TxtHasta.Value = Now.Date
        Me.Size = New Size(810, 357)
        ArmarBarra()
    End Sub

    ''' <summary>
    ''' Fills Comodin with brands and banks combined, both exposed as ID and BRAND. UNION also drops
    ''' duplicate pairs. Id chooses the value member; every caller here passes "BRAND", so a
    ''' selection yields the brand text rather than its ID.
    ''' </summary>
    Private Sub CargaDetOpt(Optional Id As String = "Id")
        Dim ds As New DataSet
        Dim sSQL As String
        sSQL = "select ID, BRAND from tbl_brands union select id, descripcion BRAND from tbl_bancos" 'DE MOMENTO TOMAMOS LOS BRAND QUE TIENE EL PRODUCTO PARA LO QUE SE REQUIERA
        ds = BDTools.CargaDS(sSQL)
        Comodin.DataSource = ds.Tables(0)
        Comodin.ValueMember = Id
        Comodin.DisplayMember = "BRAND"
    End Sub

    ''' <summary>
    ''' Lists only active brands; a NULL Estado counts as active through IFNULL(Estado,1). Each
    ''' entry displays "id - Descripcion", for example "12 - Gloria", and its value is the ID.
    ''' </summary>
    Private Sub CargaDetLin(Optional Id As String = "Id")
        Dim ds As New DataSet
        Dim sSQL As String = "select id AS ID, CONCAT(id, ' - ', Descripcion) AS MARCA   from tbl_marcas where IFNULL(Estado,1) = 1 order by Descripcion"

        ds = BDTools.CargaDS(sSQL)
        ' If no table comes back, Comodin keeps whatever list it had before.
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Exit Sub

        Comodin.DataSource = ds.Tables(0)
        Comodin.ValueMember = "ID"
        Comodin.DisplayMember = "MARCA"

    End Sub
    ''' <summary>
    ''' Fills Comodin with banks only; the value member is chosen by Id.
    ''' </summary>
    Private Sub CargaBancos(Optional Id As String = "Id")
        Dim ds As New DataSet
        Dim sSQL As String
        sSQL = "select id, descripcion banco from tbl_bancos"
        ds = BDTools.CargaDS(sSQL)
        Comodin.DataSource = ds.Tables(0)
        Comodin.ValueMember = Id
        Comodin.DisplayMember = "Banco"
    End Sub
    ''' <summary>
    ''' Each time the code changes, the description label is cleared and looked up again according
    ''' to the type. Type 3 matches the first block (&lt;= 3) and its own block further down, and
    ''' the later block's result stands.
    ''' </summary>
    Private Sub TxtCodigo_TextChanged(sender As Object, e As EventArgs) Handles TxtCodigo.TextChanged
        LblDescripcion.Text = ""
        LblDescripcion.BackColor = Me.BackColor
        ' SI ES UN PRODUCTO ESPECIFICO Ó EN TODA LA TIENDA COLOCAMOS LA DESCRIPCION DEL PRODUCTO DE ACUERDO AL CODIGO
        'Y SI ES UN DESCUENTO A UN PRODUCTO TOMAMOS EL PRODUCTO AL QUE VA DIRIGIDA LA PROMO
        If CboTipo.SelectedValue <= 3 Then
            LblDescripcion.Text = Conexion.BuscarRegistro("select Descripcion from tbl_articulos where id='" & SqlTexto(TxtCodigo.Text) & "'", LblDescripcion)
        End If

        ' For types 5, 6 and 7, the label shows the brand code itself, and only when at least one
        ' active article carries it.
        If CboTipo.SelectedValue = 7 Or CboTipo.SelectedValue = 6 Or CboTipo.SelectedValue = 5 Then
            LblDescripcion.Text = Conexion.BuscarRegistro("SELECT id_marcas FROM tbl_articulos where Estado=1 and IFNULL(id_marcas,0)<>0 and id_marcas='" & SqlTexto(TxtCodigo.Text) & "' group by id_marcas order by id_marcas", LblDescripcion)
        End If

        ' Type 3 can bonify another promotion or a brand. A numeric code such as "15" shows the
        ' description of promotion 15, while "GLO" is checked as a brand code. Yellow marks
        ' exactly one match.
        If CboTipo.SelectedValue = 3 Then
            Dim ds As New DataSet
            Dim sSQL As String

            If IsNumeric(TxtCodigo.Text) Then
                sSQL = "select descripcion from tbl_ofertas where id=" & TxtCodigo.Text & ""
                ds = BDTools.CargaDS(sSQL)
            Else
                sSQL = "SELECT id_marcas FROM tbl_articulos where Estado=1 and IFNULL(id_marcas,0)<>0 and id_marcas='" & SqlTexto(TxtCodigo.Text) & "' group by id_marcas order by id_marcas"
                ds = BDTools.CargaDS(sSQL)
            End If
            If ds.Tables(0).Rows.Count = 1 Then
                LblDescripcion.Text = ds.Tables(0).Rows(0).Item(0)
                LblDescripcion.BackColor = Color.Yellow
            Else
                LblDescripcion.BackColor = Me.BackColor
            End If
            ds.Dispose()
        End If

        ' For types 9 and 10, a numeric code is a tbl_marcas id and shows its marca; other text is
        ' checked as a brand code on active articles. Yellow again marks exactly one match.
        If CboTipo.SelectedValue = 9 Or CboTipo.SelectedValue = 10 Then
            Dim ds As New DataSet
            Dim sSQL As String
            If IsNumeric(TxtCodigo.Text) Then
                sSQL = "SELECT marca FROM tbl_marcas where id=" & TxtCodigo.Text & ""
                ds = BDTools.CargaDS(sSQL)
            Else
                sSQL = "SELECT id_marcas FROM tbl_articulos where Estado=1 and IFNULL(id_marcas,0)<>0 and id_marcas='" & SqlTexto(TxtCodigo.Text) & "' group by id_marcas order by id_marcas"
                ds = BDTools.CargaDS(sSQL)
            End If

            If ds.Tables(0).Rows.Count = 1 Then
                LblDescripcion.Text = ds.Tables(0).Rows(0).Item(0)
                LblDescripcion.BackColor = Color.Yellow
            Else
                LblDescripcion.BackColor = Me.BackColor
            End If
            ds.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Loads the promotion once and then stops the timer. LblId must already hold a numeric id,
    ''' because the text converts implicitly to the Integer parameter.
    ''' </summary>
    Private Sub Tm_Tick(sender As Object, e As EventArgs) Handles Tm.Tick
        cargar(LblId.Text)
        Tm.Enabled = False
    End Sub

    ''' <summary>
    ''' Saves in this order: the header (inserted first when LblId reads "Id"), then a full rewrite
    ''' of the detail rows, then the attachments, then a final update of the header. Every statement
    ''' depends on LblId holding the new or existing id.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        Dim sql As String

        Dim tipoSel As Integer = CboTipo.SelectedValue
        ' SERIE is the text of CboTipoTienda up to its first "-": "001-Principal" gives "001", and
        ' text without a hyphen is used whole.
        Dim SerieSN() As String = CboTipoTienda.Text.Split("-")

        If LblId.Text = "Id" Then
            ' Numbers are parsed in the current culture and written with the invariant "." decimal
            ' point, so 2.5 typed as "2,5" under a comma-decimal culture is stored as 2.5. Dates
            ' use yyyy-MM-dd, and the time keeps hours and minutes with the seconds set to 00.
            sql = "INSERT INTO tbl_ofertas ( tipo, Codigo, Descripcion, Factor, Unidades, Desde, Hasta, HORA, SERIE) VALUES (" & CInt(CboTipo.SelectedValue) & ", '" & SqlTexto(TxtCodigo.Text) & "', '" & SqlTexto(TxtComentarios.Text) & "', " & CDbl(TxtCant.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(TxtPrecio.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", '" & Format(TxtDesde.Value, "yyyy-MM-dd") _
                & "', '" & Format(TxtHasta.Value, "yyyy-MM-dd") & "','" & Format(CDate(TxtHora.Text), "HH:mm:00") & "', '" & SerieSN(0) & "')"
            BDTools.UpdateRegistrosC(sql)
            ' LAST_INSERT_ID() returns the id generated by the most recent insert on the
            ' connection, and it becomes the key for every later statement.
            LblId.Text = Conexion.BuscarDato("SELECT LAST_INSERT_ID()", Conexion.TI.T)
        End If
        'borro el detalle
        BDTools.UpdateRegistrosS("DELETE FROM tbl_ofertasd where id_padre=" & LblId.Text & "")
        ' Clears the detail and attachment rows so they can be rebuilt from the form. Lines
        ' removed from the grid or the list disappear from the database this way.
        BDTools.UpdateRegistrosS("DELETE FROM tbl_ofertasitem where id_pad=" & LblId.Text & "")
        For Each Row As DataGridViewRow In DgList.Rows
            ' A grid row is saved when any of its first three cells holds a value. The empty
            ' new-row line has none, so it is skipped.
            If Row.Cells(0).Value <> Nothing Or Row.Cells(1).Value <> Nothing Or Row.Cells(2).Value <> Nothing Then

                If tipoSel = 3 Then
                    ' Splits "A100 - Arroz" on "-" and stores the trimmed "A100".
                    Dim dato() As String = Row.Cells(2).Value.ToString.Split("-")
                    BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasd (id_padre, id_articulo, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(dato(0).Trim) & "', " & CDbl(Row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Row.Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                ElseIf tipoSel = 4 Then
                    ' Type 4 writes one detail row per checked day, all with the same amounts.
                    ' Brand "X" with Monday and Friday checked yields "X|lun" and "X|vie", and
                    ' cargar folds them back. With no day checked, nothing is written for the row.
                    If ChkLunes.Checked = True Then
                        BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasd (id_padre, id_articulo, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(Row.Cells(1).Value) & "|lun" & "', " & CDbl(Row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Row.Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                    End If
                    If ChkMartes.Checked = True Then
                        BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasd (id_padre, id_articulo, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(Row.Cells(1).Value) & "|mar" & "', " & CDbl(Row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Row.Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                    End If
                    If ChkMiercoles.Checked = True Then
                        BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasd (id_padre, id_articulo, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(Row.Cells(1).Value) & "|mie" & "', " & CDbl(Row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Row.Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                    End If
                    If Chkjueves.Checked = True Then
                        BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasd (id_padre, id_articulo, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(Row.Cells(1).Value) & "|jue" & "', " & CDbl(Row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Row.Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                    End If
                    If ChkViernes.Checked = True Then
                        BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasd (id_padre, id_articulo, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(Row.Cells(1).Value) & "|vie" & "', " & CDbl(Row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Row.Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                    End If
                    If ChkSabado.Checked = True Then
                        BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasd (id_padre, id_articulo, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(Row.Cells(1).Value) & "|sab" & "', " & CDbl(Row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Row.Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                    End If
                    If ChkDomingo.Checked = True Then
                        BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasd (id_padre, id_articulo, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(Row.Cells(1).Value) & "|dom" & "', " & CDbl(Row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Row.Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                    End If

                Else
                    ' Every other type stores column 1 as the code, unchanged.
                    BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasd (id_padre, id_articulo, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(Row.Cells(1).Value) & "', " & CDbl(Row.Cells(4).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Row.Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                End If


            End If
        Next


        'guardo los anexos.
        If LstAnexos.Items.Count > 0 Then
            BDTools.UpdateRegistrosS("DELETE FROM tbl_ofertasitem where id_pad=" & LblId.Text & "")
            For Each Item As ListViewItem In LstAnexos.Items
                If Item.Text <> Nothing Then
                    ' The subitems follow the attachment query's column order: 1 is the article
                    ' code, 3 the quantity and 4 the price.
                    BDTools.UpdateRegistrosS("INSERT INTO tbl_ofertasitem (id_pad, cod, Cantidad, Precio) VALUES('" & CInt(LblId.Text) & "', '" & SqlTexto(Item.SubItems(1).Text) & "', " & CDbl(Item.SubItems(3).Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(Item.SubItems(4).Text).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                End If
            Next
        End If

        ' Inserts only when the id has no header row; otherwise it updates. For a new promotion
        ' this updates the row inserted above and stores the comments in upper case.
        If Conexion.VerificarRegistro("select id from tbl_ofertas where id=" & LblId.Text & "") = False Then
            sql = "INSERT INTO tbl_ofertas ( tipo, Codigo, Descripcion, Factor, Unidades, Desde, Hasta, HORA, SERIE) VALUES (" & CInt(CboTipo.SelectedValue) & ", '" & SqlTexto(TxtCodigo.Text) & "', '" & SqlTexto(TxtComentarios.Text.ToUpper()) & "', " & CDbl(TxtCant.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(TxtPrecio.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", '" & Format(TxtDesde.Value, "yyyy-MM-dd") _
                    & "', '" & Format(TxtHasta.Value, "yyyy-MM-dd") & "','" & Format(CDate(TxtHora.Text), "HH:mm:00") & "', '" & SerieSN(0) & "')"
            BDTools.UpdateRegistrosC(sql)
        Else
            BDTools.UpdateRegistrosC("update tbl_ofertas set tipo=" & CInt(CboTipo.SelectedValue) & ", codigo='" & SqlTexto(TxtCodigo.Text.Trim) & "',descripcion='" & SqlTexto(TxtComentarios.Text.ToUpper()) & "',factor=" & CDbl(TxtCant.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ",unidades=" & CDbl(TxtPrecio.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", desde='" & Format(TxtDesde.Value, "yyyy-MM-dd") & "', hasta='" & Format(TxtHasta.Value, "yyyy-MM-dd") & "',hora='" & Format(CDate(TxtHora.Text), "HH:mm:00") & "', SERIE='" & SerieSN(0) & "' where id=" & LblId.Text & "")
        End If


        ' The attach and bonify actions are enabled once the promotion has an id.
        CmdAnexar.Enabled = True
        Cmdbonif.Enabled = True

    End Sub

    ''' <summary>
    ''' Escapes text for a single-quoted SQL literal: backslashes are doubled and quotes doubled, so
    ''' O'Brien\x becomes O''Brien\\x. Nothing becomes an empty string.
    ''' </summary>
    Private Function SqlTexto(ByVal valor As Object) As String
        Return Convert.ToString(valor).Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub LstAnexos_KeyDown(sender As Object, e As KeyEventArgs) Handles LstAnexos.KeyDown
        ' Delete removes only the first selected attachment, after the user confirms, even when
        ' several are selected.
        If e.KeyCode = Keys.Delete AndAlso LstAnexos.SelectedItems.Count > 0 Then
            Dim result As DialogResult = MessageBox.Show("¿Desea eliminar el elemento de la lista?", "Confirmar eliminación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.Yes Then LstAnexos.SelectedItems(0).Remove()
        End If
    End Sub

    Private Sub LstAnexos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstAnexos.SelectedIndexChanged

    End Sub


    ''' <summary>
    ''' Exports the saved promotion to a PDF under Declaraciones.Ruta and opens it with the shell's
    ''' default viewer.
    ''' </summary>
    Private Sub CmdExportar_Click(sender As Object, e As EventArgs) Handles CmdExportar.Click

        ' Export needs a saved positive id, because the PDF is read from the database.
        If Not IsNumeric(LblId.Text) OrElse Val(LblId.Text) <= 0 Then
            MessageBox.Show("Guarda la promoción antes de exportarla.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try

            ' Nombre del archivo: "Promo 1-VERANO DORADO.pdf" (sin caracteres inválidos en Windows)
            Dim sb As New StringBuilder
            ' Characters Windows does not allow in file names are dropped. Id 12 with the comments
            ' "Verano: 2x1" gives "Promo 12-VERANO 2X1", because the colon is removed.
            For Each c As Char In ("Promo " & LblId.Text.Trim & "-" & TxtComentarios.Text.Trim.ToUpper())
                If Array.IndexOf(IO.Path.GetInvalidFileNameChars(), c) < 0 Then sb.Append(c)
            Next
            Dim nombreBase As String = sb.ToString()
            ' Names are cut to 80 characters, and any trailing spaces left by the cut are removed.
            If nombreBase.Length > 80 Then nombreBase = nombreBase.Substring(0, 80).TrimEnd
            If Not IO.Directory.Exists(Declaraciones.Ruta) Then IO.Directory.CreateDirectory(Declaraciones.Ruta)
            Dim rutaPdf As String = IO.Path.Combine(Declaraciones.Ruta, nombreBase & ".pdf")

            ' Construye el PDF con iTextSharp (ya referenciado en el proyecto).
            GenerarPdfPromocion(rutaPdf)

            ' Abre el PDF con el visor predeterminado del sistema.
            Process.Start(New ProcessStartInfo(rutaPdf) With {.UseShellExecute = True})

        Catch ex As Exception
            EventLogHelper.LogError("Promocion.Exportar", ex, Nothing)
            MessageBox.Show("No se pudo exportar la promoción: " & ex.Message, "NANO Invoice",
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' The PDF is built from the database, not from the form, so unsaved edits do not appear.
    ''' FileMode.Create overwrites an earlier export with the same name; the file stream is closed
    ''' after the document.
    ''' </summary>
    Private Sub GenerarPdfPromocion(ByVal rutaPdf As String)
        Dim doc As New Document(PageSize.A4)
        Dim fs As New FileStream(rutaPdf, FileMode.Create)
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)
        doc.Open()
        Try
            Dim borde As Double = 0.2
            Dim fuente As New iTextSharp.text.Font(iTextSharp.text.Font.HELVETICA, 7, iTextSharp.text.Font.BOLD, BaseColor.BLACK)
            Dim fuente2 As New iTextSharp.text.Font(iTextSharp.text.Font.COURIER, 6, iTextSharp.text.Font.NORMAL, BaseColor.BLACK)
            'CABECERA DEL PDF
            Dim ds As New DataSet
            Dim sql As String

            ' The header block is built only when exactly one promotion row matches. It is a
            ' two-column table with relative widths 75:500 under a title cell that spans both
            ' columns.
            ds = BDTools.CargaDS("SELECT tipo,descripcion,desde,hasta,hora FROM TBL_ofertas where id=" & LblId.Text & "")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim celda As New PdfPCell(New Phrase("PROMOCIÓN " & LblId.Text, fuente))
                celda.BorderWidth = borde
                celda.HorizontalAlignment = Element.ALIGN_CENTER
                celda.BackgroundColor = BaseColor.LightGray
                celda.Colspan = 2
                'CREA TABLA
                Dim tablaCabe As New PdfPTable(2)
                tablaCabe.WidthPercentage = 100.0F
                ' ANIADIMOS LAS CELDAS A LA TABLA
                tablaCabe.AddCell(celda)
                Dim anchoCelda() As Single = New Single(1) {}
                anchoCelda(0) = 75.0F
                anchoCelda(1) = 500.0F
                tablaCabe.SetWidths(anchoCelda)
                Dim celda1c As New PdfPCell(New Phrase("Nro. Oferta", fuente))
                celda1c.BorderWidth = 0
                celda1c.HorizontalAlignment = Element.ALIGN_RIGHT
                Dim celda2c As New PdfPCell(New Phrase(LblId.Text, fuente2))
                celda2c.BorderWidth = 0
                celda2c.HorizontalAlignment = Element.ALIGN_LEFT
                Dim celda3c As New PdfPCell(New Phrase("Descripción", fuente))
                celda3c.BorderWidth = 0
                celda3c.HorizontalAlignment = Element.ALIGN_RIGHT
                Dim celda4c As New PdfPCell(New Phrase(ds.Tables(0).Rows(0).Item(1).ToString, fuente2))
                celda4c.BorderWidth = 0
                celda4c.HorizontalAlignment = Element.ALIGN_LEFT

                Dim celda1a As New PdfPCell(New Phrase("Fecha de Inicio", fuente))
                celda1a.BorderWidth = 0
                celda1a.HorizontalAlignment = Element.ALIGN_RIGHT
                Dim celda2a As New PdfPCell(New Phrase(Format(ds.Tables(0).Rows(0).Item(2), "dd/MM/yyyy"), fuente2))
                celda2a.BorderWidth = 0
                celda2a.HorizontalAlignment = Element.ALIGN_LEFT
                Dim celda3a As New PdfPCell(New Phrase("Fecha de Finalización", fuente))
                celda3a.BorderWidth = 0
                celda3a.HorizontalAlignment = Element.ALIGN_RIGHT
                Dim celda4a As New PdfPCell(New Phrase(Format(ds.Tables(0).Rows(0).Item(3), "dd/MM/yyyy"), fuente2))
                celda4a.BorderWidth = 0
                celda4a.HorizontalAlignment = Element.ALIGN_LEFT

                Dim celda1d As New PdfPCell(New Phrase("Hora de Inicio", fuente))
                celda1d.BorderWidth = 0
                celda1d.HorizontalAlignment = Element.ALIGN_RIGHT
                ' The stored time is turned into text and parsed back as a date, so "08:30:00"
                ' prints as 08:30.
                Dim celda2d As New PdfPCell(New Phrase(Format(CDate(ds.Tables(0).Rows(0).Item(4).ToString), "HH:mm"), fuente2))
                celda2d.BorderWidth = 0
                celda2d.HorizontalAlignment = Element.ALIGN_LEFT
                Dim celda3d As New PdfPCell(New Phrase("Usuario que generó reporte", fuente))
                celda3d.BorderWidth = 0
                celda3d.HorizontalAlignment = Element.ALIGN_RIGHT
                Dim celda4d As New PdfPCell(New Phrase(BDTools._usuarioLogueado, fuente2))
                celda4d.BorderWidth = 0
                celda4d.HorizontalAlignment = Element.ALIGN_LEFT

                tablaCabe.AddCell(celda1c)
                tablaCabe.AddCell(celda2c)
                tablaCabe.AddCell(celda3c)
                tablaCabe.AddCell(celda4c)
                tablaCabe.AddCell(celda1a)
                tablaCabe.AddCell(celda2a)
                tablaCabe.AddCell(celda3a)
                tablaCabe.AddCell(celda4a)
                tablaCabe.AddCell(celda1d)
                tablaCabe.AddCell(celda2d)
                tablaCabe.AddCell(celda3d)
                tablaCabe.AddCell(celda4d)
                doc.Add(tablaCabe)
                doc.Add(New Paragraph("--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------", FontFactory.GetFont("Times", 7, iTextSharp.text.Font.NORMAL)))

            End If
            ds.Dispose()

            'DETALLE EN MODO DE COMPONENTE PRINCIPAL
            Dim celdaa As New PdfPCell(New Phrase("CONDICIONES DE LA PROMOCION", fuente))
            celdaa.BorderWidth = borde
            celdaa.HorizontalAlignment = Element.ALIGN_CENTER
            celdaa.BackgroundColor = BaseColor.CYAN
            celdaa.Colspan = 3
            'CREAMOS LA TABLA
            Dim tabladet As New PdfPTable(3)
            tabladet.WidthPercentage = 100.0F
            ' AÑADIMOS LAS CELDAS A LA TABLA
            tabladet.AddCell(celdaa)
            ' ANCHO DE LAS CELDAS
            Dim anchoCel() As Single = New Single(2) {}
            anchoCel(0) = 100.0F
            anchoCel(1) = 50.0F
            anchoCel(2) = 50.0F
            tabladet.SetWidths(anchoCel)
            'DESCRIPCION
            sql = "SELECT * FROM TBL_ofertasd where id_padre=" & LblId.Text & ""
            ds = New DataSet
            ds = BDTools.CargaDS(sql)
            ' The column headings and the table are added only when detail rows exist; otherwise
            ' the document skips this section.
            If ds.Tables(0).Rows.Count > 0 Then
                Dim celda1 As New PdfPCell(New Phrase("DESCRIPCION", fuente))
                celda1.BackgroundColor = BaseColor.LightGray
                celda1.BorderWidth = borde

                Dim celda3 As New PdfPCell(New Phrase("Cant.", fuente))
                celda3.BackgroundColor = BaseColor.LightGray
                celda3.HorizontalAlignment = Element.ALIGN_RIGHT
                celda3.BorderWidth = borde
                Dim celda4 As New PdfPCell(New Phrase("Prec.", fuente))
                celda4.BackgroundColor = BaseColor.LightGray
                celda4.HorizontalAlignment = Element.ALIGN_RIGHT
                celda4.BorderWidth = borde

                tabladet.AddCell(celda1)
                tabladet.AddCell(celda3)
                tabladet.AddCell(celda4)
                For Each dr In ds.Tables(0).Rows
                    Dim ccell1 As New PdfPCell(New Phrase(dr.Item("ID_articulo").ToString, fuente2))
                    ccell1.BorderWidth = borde

                    ' "###,##0.00" prints 0.5 as "0.50" and 1234 as "1,234.00".
                    Dim ccell2 As New PdfPCell(New Phrase(Format(CDbl(dr.Item("Cantidad")), "###,##0.00"), fuente2))
                    ccell2.BorderWidth = borde
                    ccell2.HorizontalAlignment = Element.ALIGN_RIGHT

                    Dim ccell3 As New PdfPCell(New Phrase(Format(CDbl(dr.Item("precio")), "###,##0.00"), fuente2))
                    ccell3.BorderWidth = borde
                    ccell3.HorizontalAlignment = Element.ALIGN_RIGHT

                    tabladet.AddCell(ccell1)
                    tabladet.AddCell(ccell2)
                    tabladet.AddCell(ccell3)
                Next
                doc.Add(tabladet)
            End If
            ds.Dispose()


            ' ANEXOS
            celdaa = New PdfPCell(New Phrase("ANEXOS DE LA PROMOCIÓN", fuente))
            celdaa.BorderWidth = borde
            celdaa.HorizontalAlignment = Element.ALIGN_CENTER
            celdaa.BackgroundColor = BaseColor.CYAN
            celdaa.Colspan = 10
            'CREAMOS LA TABLA
            Dim tabla As New PdfPTable(4)
            tabla.WidthPercentage = 100.0F
            ' AÑADIMOS LAS CELDAS A LA TABLA
            tabla.AddCell(celdaa)
            ' ANCHO DE LAS CELDAS
            Dim anchoCol() As Single = New Single(3) {}
            anchoCol(0) = 250.0F
            anchoCol(1) = 75.0F
            anchoCol(2) = 50.0F
            anchoCol(3) = 50.0F
            tabla.SetWidths(anchoCol)
            'DESCRIPCION
            sql = "SELECT CONCAT(TRIM(a.id), ' - ', a.Descripcion) DESCRIPCION, i.Cantidad, i.Precio, a.id_marcas MARCA   FROM tbl_ofertasitem i INNER JOIN tbl_articulos a ON i.Cod = a.id WHERE i.id_pad=" & LblId.Text & ""
            ds = BDTools.CargaDS(sql)
            If ds.Tables(0).Rows.Count > 0 Then
                Dim celda1 As New PdfPCell(New Phrase("DESCRIPCION", fuente))
                celda1.BackgroundColor = BaseColor.LightGray
                celda1.BorderWidth = borde
                Dim celda2 As New PdfPCell(New Phrase("MARCA", fuente))
                celda2.BackgroundColor = BaseColor.LightGray
                celda2.BorderWidth = borde
                Dim celda3 As New PdfPCell(New Phrase("Cant.", fuente))
                celda3.BackgroundColor = BaseColor.LightGray
                celda3.HorizontalAlignment = Element.ALIGN_RIGHT
                celda3.BorderWidth = borde
                Dim celda4 As New PdfPCell(New Phrase("Prec.", fuente))
                celda4.BackgroundColor = BaseColor.LightGray
                celda4.HorizontalAlignment = Element.ALIGN_RIGHT
                celda4.BorderWidth = borde
                tabla.AddCell(celda1)
                tabla.AddCell(celda2)
                tabla.AddCell(celda3)
                tabla.AddCell(celda4)
                For Each dr In ds.Tables(0).Rows
                    Dim cell1 As New PdfPCell(New Phrase(dr.Item("DESCRIPCION").ToString, fuente2))
                    cell1.BorderWidth = borde
                    Dim cell2 As New PdfPCell(New Phrase(dr.Item("MARCA").ToString, fuente2))
                    cell2.BorderWidth = borde
                    Dim cell3 As New PdfPCell(New Phrase(Format(CDbl(dr.Item("Cantidad")), "###,##0.00"), fuente2))
                    cell3.BorderWidth = borde
                    cell3.HorizontalAlignment = Element.ALIGN_RIGHT
                    Dim cell4 As New PdfPCell(New Phrase(Format(CDbl(dr.Item("precio")), "###,##0.00"), fuente2))
                    cell4.BorderWidth = borde
                    cell4.HorizontalAlignment = Element.ALIGN_RIGHT
                    tabla.AddCell(cell1)
                    tabla.AddCell(cell2)
                    tabla.AddCell(cell3)
                    tabla.AddCell(cell4)
                Next
                doc.Add(tabla)
            End If
            ds.Dispose()

            ' Sets the document's author, creator, subject and title fields before the document is
            ' closed.
            doc.AddAuthor(BDTools._usuarioLogueado)
            doc.AddCreator("Nano Invoice")
            doc.AddSubject("PROMOCIONES")
            doc.AddTitle("PROMOCIONES")
            doc.AddCreationDate()
        Finally
            ' The document is closed before the file stream is disposed, so the PDF is complete
            ' when the file is released.
            If doc.IsOpen() Then doc.Close()
            doc.Dispose()
            fs.Dispose()
        End Try

    End Sub

    Private Sub DgList_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgList.CellContentClick

    End Sub

    ''' <summary>
    ''' Empties the attachment list on screen. The next save then leaves no tbl_ofertasitem rows,
    ''' because CmdSave_Click deletes them before checking the list.
    ''' </summary>
    Private Sub mnulimpiatodo_MenuItemActivated(ByVal sender As Object, ByVal e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnulimpiatodo.MenuItemActivated
        For Each Item As ListViewItem In LstAnexos.Items
            Item.Remove()
        Next
    End Sub

End Class
