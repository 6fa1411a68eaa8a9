' Windows Forms editor for one article record in MySQL. It loads a row by code, checks each
' catalogue code against its lookup table, and saves the article with its price-list membership,
' restaurant areas, modifier groups, POS menu rows and storage zones. Load runs
' loadprecargasMateriales before ReorganizarLayout regroups the designer controls into tabs, and
' Shown then calls Cargar for the code in TxtCodigo. CmdSave_Click validates, inserts or updates
' by Me.Tag, then syncs child tables in a fixed order. _areasIds and _modificadoresIds map
' checked-list positions to database ids between load and save.
Imports MySql.Data.MySqlClient
Public Class Articulo

    Private WithEvents lstSugerencias As ListBox = New ListBox()
    Private sugerenciasTable As DataTable
    ''' <summary>
    ''' Set True only after ReorganizarLayout finishes every step. It keeps the rebuild to a single
    ''' run and tells Articulo_Load whether to toggle the Restaurante group boxes or fall back to
    ''' toggling the designer's own tabs.
    ''' </summary>
    Private _layoutAplicado As Boolean = False

    ''' <summary>
    ''' Builds one section frame that auto-sizes to its content and fills its cell in the outer
    ''' grid. Sections that host a list, picture or text area set AutoSize back to False, so their
    ''' Fill-docked child gets the whole cell instead of shrinking to its preferred size.
    ''' </summary>
    Private Function Gb(ByVal titulo As String) As GroupBox
        Return New GroupBox() With {
            .Text = titulo,
            .AutoSize = True,
            .AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink,
            .Dock = DockStyle.Fill,
            .Padding = New Padding(8, 4, 8, 8),
            .Margin = New Padding(6)}
    End Function

    ''' <summary>
    ''' Creates the inner grid of a section with cols auto-sized columns, docked at the top so it
    ''' grows with each added row. Rows that carry a catalogue description label need column 2, so
    ''' those sections use Tlp(3); sections with only caption and field use Tlp(2).
    ''' </summary>
    Private Function Tlp(ByVal cols As Integer) As TableLayoutPanel
        Dim t As New TableLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink, .ColumnCount = cols, .Margin = New Padding(0)}

        For i As Integer = 1 To cols
            t.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next
        Return t
    End Function

    ''' <summary>
    ''' Appends one row: caption in column 0, field in column 1 and the optional extra control in
    ''' column 2. The row index is RowCount read before the increment, so on a fresh panel the first
    ''' call writes row 0 and the second row 1. Only TextBox and ComboBox fields get the anchoCampo
    ''' width; other controls keep their own size. Passing extra needs a table of at least three
    ''' columns, which is why callers using Tlp(2) pass Nothing.
    ''' </summary>
    Private Sub Fila(ByVal t As TableLayoutPanel,
                     ByVal cap As Control,
                     ByVal campo As Control,
                     Optional ByVal extra As Control = Nothing,
                     Optional ByVal anchoCampo As Integer = 200)
        Dim r As Integer = t.RowCount
        t.RowCount += 1
        t.RowStyles.Add(New RowStyle(SizeType.AutoSize))

        If cap IsNot Nothing Then
            cap.AutoSize = True
            cap.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            cap.Margin = New Padding(3, 7, 10, 3)
            t.Controls.Add(cap, 0, r)
        End If

        If campo IsNot Nothing Then
            If TypeOf campo Is TextBox OrElse TypeOf campo Is ComboBox Then
                campo.Width = anchoCampo
                campo.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            End If
            campo.Margin = New Padding(0, 3, 6, 3)
            t.Controls.Add(campo, 1, r)
        End If

        If extra IsNot Nothing Then
            extra.AutoSize = True
            extra.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            extra.Margin = New Padding(6, 7, 3, 3)
            t.Controls.Add(extra, 2, r)
        End If
    End Sub

    ''' <summary>
    ''' Adds a row holding a single control stretched across every column of t. It is used for the
    ''' caption-less check boxes ChkEstado, ChkInvent and ChkPOS.
    ''' </summary>
    Private Sub FilaSpan(ByVal t As TableLayoutPanel, ByVal c As Control)
        Dim r As Integer = t.RowCount
        t.RowCount += 1
        t.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        c.AutoSize = True
        c.Anchor = AnchorStyles.Left
        c.Margin = New Padding(3, 6, 3, 3)
        t.Controls.Add(c, 0, r)
        t.SetColumnSpan(c, t.ColumnCount)
    End Sub

    ''' <summary>
    ''' Moves the designer controls into new group boxes and rebuilds TabControl1 in the order
    ''' General, Precios, Restaurante, Logística, Multimedia y notas. TabControl1_Click depends on
    ''' this order through its fixed indices 2 and 4. Any exception is logged and leaves
    ''' _layoutAplicado False, and layout is resumed in Finally in every case.
    ''' </summary>
    Private Sub ReorganizarLayout()
        ' Reparenting the same controls a second time would pull them out of the sections built on
        ' the first pass, so the rebuild runs only once.
        If _layoutAplicado Then Return
        Try
            Me.TabControl1.SuspendLayout()
            Me.TabPropiedades.Text = "General"

            'Identificación
            Dim gbIdent As GroupBox = Gb("Identificación")
            Dim tid As TableLayoutPanel = Tlp(3)
            Fila(tid, Me.LblId, Me.TxtCodigo, Nothing, 200)
            Fila(tid, Me.Label3, Me.TxtEan, Nothing, 200)
            Fila(tid, Me.Label1, Me.TxtDescripcion, Nothing, 460)
            FilaSpan(tid, Me.ChkEstado)
            Me.ToolStrip4.Dock = DockStyle.Top
            gbIdent.Controls.Add(tid)
            ' Both the grid and ToolStrip4 dock to the top. WinForms docks the last-added control
            ' first, so the strip takes the top edge and the grid sits under it.
            gbIdent.Controls.Add(Me.ToolStrip4)

            'Clasificación
            Dim gbClas As GroupBox = Gb("Clasificación")
            Dim tcla As TableLayoutPanel = Tlp(3)
            Fila(tcla, Me.Label10, Me.TxtTipo, Me.LblTipoDescripcion, 200)
            Fila(tcla, Me.Label7, Me.TxtCategoria, Me.LblCategoriaDescripcion, 200)
            Fila(tcla, Me.Label17, Me.TxtSubcategoria, Me.LblSubCategoria, 200)
            Fila(tcla, Me.Label8, Me.TxtMarca, Me.LblMarcaDescripcion, 200)
            Fila(tcla, Me.Label12, Me.TxtModelo, Me.LblModeloDescripcion, 200)
            Fila(tcla, Me.Label2, Me.TxtUmedida, Me.LblUmedidaDescripcion, 200)
            Fila(tcla, Me.Label9, Me.TxtTax, Me.LblTaxDescripcion, 200)
            gbClas.Controls.Add(tcla)

            'Inventario
            Dim gbInv As GroupBox = Gb("Inventario")
            Dim tinv As TableLayoutPanel = Tlp(3)
            FilaSpan(tinv, Me.ChkInvent)
            Fila(tinv, Me.Label16, Me.Txtentrada, Me.LblEntradaDescripcion, 200)
            gbInv.Controls.Add(tinv)

            'Venta / POS
            Dim gbVenta As GroupBox = Gb("Venta / POS")
            Dim tven As TableLayoutPanel = Tlp(2)
            FilaSpan(tven, Me.ChkPOS)
            Fila(tven, Me.Label6, Me.TxtComis, Nothing, 200)
            gbVenta.Controls.Add(tven)

            'Medidas físicas
            Dim gbMed As GroupBox = Gb("Medidas físicas")
            Dim tmed As TableLayoutPanel = Tlp(2)
            Fila(tmed, Me.Label13, Me.Txtlargo, Nothing, 200)
            Fila(tmed, Me.Label5, Me.TxtAncho, Nothing, 200)
            Fila(tmed, Me.Label4, Me.TxtAlto, Nothing, 200)
            Fila(tmed, Me.Label14, Me.TxtPeso, Nothing, 200)
            Fila(tmed, Me.Label11, Me.TxtVolumen, Nothing, 200)
            gbMed.Controls.Add(tmed)

            'Armar pestaña General
            Dim tGen As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 3, .AutoScroll = True}
            ' Outer grid of the General tab has two equal-width columns and three auto-sized rows,
            ' and it scrolls when the sections exceed the tab.
            tGen.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
            tGen.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
            tGen.RowStyles.Add(New RowStyle(SizeType.AutoSize))
            tGen.RowStyles.Add(New RowStyle(SizeType.AutoSize))
            tGen.RowStyles.Add(New RowStyle(SizeType.AutoSize))
            tGen.Controls.Add(gbIdent, 0, 0)
            tGen.Controls.Add(gbInv, 1, 0)
            tGen.Controls.Add(gbClas, 0, 1)
            tGen.Controls.Add(gbVenta, 1, 1)
            ' Clasificación spans rows 1 and 2 of the left column. The right column stacks
            ' Inventario, Venta / POS and Medidas físicas beside Identificación and Clasificación.
            tGen.SetRowSpan(gbClas, 2)
            tGen.Controls.Add(gbMed, 1, 2)
            Me.TabPropiedades.Controls.Add(tGen)
            ' Moving the new grid to the front of the z-order makes it dock last. It then fills
            ' whatever space other children still on TabPropiedades leave, and it draws above
            ' them.
            tGen.BringToFront()

            'Pestaña Restaurante
            Dim tabRest As New TabPage("Restaurante")
            Dim gbComp As GroupBox = Gb("Componentes")
            gbComp.AutoSize = False
            Me.ToolStrip2.Dock = DockStyle.Top
            Me.LstDetalle.Dock = DockStyle.Fill
            ' The Fill-docked list is added before its Top-docked toolbar, so the toolbar claims
            ' the top edge and the list takes the rest. The same order holds in the other
            ' non-auto-sized boxes. In Modificadores, the strip from ToolMant docks above the help
            ' label, which docks above the list.
            gbComp.Controls.Add(Me.LstDetalle)
            gbComp.Controls.Add(Me.ToolStrip2)

            'Áreas de atención
            Dim gbAreas As GroupBox = Gb("Áreas de atención")
            gbAreas.AutoSize = False
            Me.ChkLstAreasAtencion.Dock = DockStyle.Fill
            gbAreas.Controls.Add(Me.ChkLstAreasAtencion)
            gbAreas.Controls.Add(ToolMant("Administrar áreas…", AddressOf MantAreas_Click))

            'Modificadores
            Dim gbModif As GroupBox = Gb("Modificadores")
            gbModif.AutoSize = False
            Me.LblModificadoresAyuda.Dock = DockStyle.Top
            Me.ChkLstModificadores.Dock = DockStyle.Fill
            gbModif.Controls.Add(Me.ChkLstModificadores)
            gbModif.Controls.Add(Me.LblModificadoresAyuda)
            gbModif.Controls.Add(ToolMant("Administrar modificadores…", AddressOf MantModif_Click))

            'Referencias para el mostrar/ocultar según ModoTrabajo
            _gbAreas = gbAreas
            ' Kept so Articulo_Load can show these two boxes only when ModoTrabajo is 1, once the
            ' layout has been applied.
            _gbModif = gbModif

            ' Restaurante tab widths are 40% for components, 30% for areas and 30% for modifiers.
            Dim tRest As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 1}
            tRest.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))
            tRest.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))
            tRest.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))
            tRest.Controls.Add(gbComp, 0, 0)
            tRest.Controls.Add(gbAreas, 1, 0)
            tRest.Controls.Add(gbModif, 2, 0)
            tabRest.Controls.Add(tRest)

            'Pestaña Multimedia y notas
            Dim tabMult As New TabPage("Multimedia y notas")
            Dim gbImag As GroupBox = Gb("Imagen")
            gbImag.AutoSize = False
            Me.ToolStrip3.Dock = DockStyle.Top
            Me.pic_foto.Dock = DockStyle.Fill
            gbImag.Controls.Add(Me.pic_foto)
            gbImag.Controls.Add(Me.ToolStrip3)

            Dim gbComent As GroupBox = Gb("Comentarios")
            gbComent.AutoSize = False
            Me.TxtComentarios.Dock = DockStyle.Fill
            gbComent.Controls.Add(Me.TxtComentarios)

            Dim tMult As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1}
            tMult.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
            tMult.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
            tMult.Controls.Add(gbImag, 0, 0)
            tMult.Controls.Add(gbComent, 1, 0)
            tabMult.Controls.Add(tMult)

            ' Clearing and re-adding fixes the tab order. Any designer tab that is not re-added
            ' below no longer appears in the control.
            Me.TabControl1.TabPages.Clear()
            Me.TabPrecios.Text = "Precios"
            Me.TabLogisticaZona.Text = "Logística"
            Me.TabControl1.TabPages.Add(Me.TabPropiedades)
            Me.TabControl1.TabPages.Add(Me.TabPrecios)
            Me.TabControl1.TabPages.Add(tabRest)
            Me.TabControl1.TabPages.Add(Me.TabLogisticaZona)
            Me.TabControl1.TabPages.Add(tabMult)
            ' Set last, so a failure in any earlier step leaves the flag False.
            _layoutAplicado = True
        Catch ex As Exception
            ' Errors are only logged. The form stays open with whatever partial layout was
            ' reached.
            EventLogHelper.LogError("Articulo.ReorganizarLayout", ex, Nothing)
        Finally
            Try
                ' The inner Try keeps a failure in ResumeLayout from escaping the Finally block.
                Me.TabControl1.ResumeLayout()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' A disposed form cannot be shown again, so a new Articulo instance is needed after this one
    ''' closes.
    ''' </summary>
    Private Sub Articulo_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Checks the form top to bottom and stops at the first problem, focusing that field and
    ''' posting a message to Main.LblMensaje. Each catalogue code must be non-empty and found by
    ''' BDTools.ExisteEnTabla, where an empty result counts as not found. On success the returned
    ''' text goes into the matching description label, which is why Cargar calls this just to fill
    ''' labels. Any exception is reported and yields False.
    ''' </summary>
    Private Function ValidarDatosFormulario() As Boolean
        Try
            ' Validar el código
            If String.IsNullOrEmpty(Me.TxtCodigo.Text) Then
                Me.TxtCodigo.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe indicar un código para el artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            ' Validar la descripción
            If String.IsNullOrEmpty(Me.TxtDescripcion.Text) Then
                Me.TxtDescripcion.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe indicar una descripción para el artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            ' Validar Tipo de artículo
            If String.IsNullOrEmpty(Me.TxtTipo.Text) Then
                Me.TxtTipo.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar el tipo de artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            Dim descTipo As String = BDTools.ExisteEnTabla("tbl_tipart", "id", Me.TxtTipo.Text, "Descripcion")

            If String.IsNullOrEmpty(descTipo) Then
                Me.TxtTipo.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El tipo de artículo seleccionado no existe en el catálogo.", MessageBoxEffects.MessageType.ErrorType)
                Return False
            End If
            Me.LblTipoDescripcion.Text = descTipo
            ' Validar unidad de medida
            If String.IsNullOrEmpty(Me.TxtUmedida.Text) Then
                Me.TxtUmedida.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar la unidad de medida del artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            Dim descUmedida As String = BDTools.ExisteEnTabla("tbl_umedida", "id", Me.TxtUmedida.Text, "Medida")

            If String.IsNullOrEmpty(descUmedida) Then
                Me.TxtUmedida.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La unidad de medida seleccionada no existe en el catálogo.", MessageBoxEffects.MessageType.ErrorType)
                Return False
            End If

            ' Validar si la UDM seleccionada requiere las dimensiones de volumen
            Dim Obligarvolumen As Boolean = CBool(Conexion.BuscarDato(String.Format("SELECT ObligarVolumen FROM tbl_umedida WHERE id ='{0}'", MySqlHelper.EscapeString(Me.TxtUmedida.Text)), 0))

            ' The unit's ObligarVolumen and Obligarpeso flags are read with a default of 0 and
            ' decide whether volume and weight must be non-zero. The text is compared with the
            ' number 0 through Visual Basic conversion, so "0" and "0.0" both count as zero.
            ' Because And evaluates both sides, non-numeric text throws even when the flag is
            ' False, and it ends in the Catch's generic error.
            If Obligarvolumen = True And Me.TxtVolumen.Text = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La unidad de medida seleccionada requiere que ingrese las dimensiones de volumen.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            Dim Obligarpeso As Boolean = CBool(Conexion.BuscarDato(String.Format("SELECT Obligarpeso FROM tbl_umedida WHERE id ='{0}'", MySqlHelper.EscapeString(Me.TxtUmedida.Text)), 0))

            If Obligarpeso = True And Me.TxtPeso.Text = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La unidad de medida seleccionada requiere que ingrese el peso del artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            ' The unit label is updated only after both the weight and the volume checks pass.
            Me.LblUmedidaDescripcion.Text = descUmedida

            ' Validar categoría
            If String.IsNullOrEmpty(Me.TxtCategoria.Text) Then
                Me.TxtCategoria.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar la categoría del artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            Dim descCategoria As String = BDTools.ExisteEnTabla("tbl_categorias", "id", Me.TxtCategoria.Text, "Descripcion")

            If String.IsNullOrEmpty(descCategoria) Then
                Me.TxtCategoria.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La categoría seleccionada no existe en el catálogo.", MessageBoxEffects.MessageType.ErrorType)
                Return False
            End If
            Me.LblCategoriaDescripcion.Text = descCategoria

            'Validar subcategoria

            If String.IsNullOrEmpty(Me.TxtSubcategoria.Text) Then
                Me.TxtSubcategoria.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar la subcategoría del artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            Dim descSubcategoria As String = BDTools.ExisteEnTabla("tbl_subcategorias", "id", Me.TxtSubcategoria.Text, "Descripcion")

            If String.IsNullOrEmpty(descSubcategoria) Then
                Me.TxtSubcategoria.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La subcategoría seleccionada no existe en el catálogo.", MessageBoxEffects.MessageType.ErrorType)
                Return False
            End If
            Me.LblSubCategoria.Text = descSubcategoria

            ' Validar marca
            If String.IsNullOrEmpty(Me.TxtMarca.Text) Then
                Me.TxtMarca.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar la marca del artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            Dim descMarca As String = BDTools.ExisteEnTabla("tbl_marcas", "id", Me.TxtMarca.Text, "Descripcion")

            If String.IsNullOrEmpty(descMarca) Then
                Me.TxtMarca.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La marca seleccionada no existe en el catálogo.", MessageBoxEffects.MessageType.ErrorType)
                Return False
            End If
            Me.LblMarcaDescripcion.Text = descMarca

            ' Validar modelo
            If String.IsNullOrEmpty(Me.TxtModelo.Text) Then
                Me.TxtModelo.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar el modelo del artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            Dim descModelo As String = BDTools.ExisteEnTabla("tbl_modelos", "id", Me.TxtModelo.Text, "Descripcion")

            If String.IsNullOrEmpty(descModelo) Then
                Me.TxtModelo.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El modelo seleccionado no existe en el catálogo.", MessageBoxEffects.MessageType.ErrorType)
                Return False
            End If
            Me.LblModeloDescripcion.Text = descModelo

            ' Validar tax
            If String.IsNullOrEmpty(Me.TxtTax.Text) Then
                Me.TxtTax.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar el indicador de impuestos del artículo.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            Dim descTax As String = BDTools.ExisteEnTabla("tbl_tax", "id", Me.TxtTax.Text, "Descripcion")

            If String.IsNullOrEmpty(descTax) Then
                Me.TxtTax.Focus()
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El indicador de impuestos seleccionado no existe en el catálogo.", MessageBoxEffects.MessageType.ErrorType)
                Return False
            End If
            Me.LblTaxDescripcion.Text = descTax

            ' Processes pending window messages so the description labels set above can repaint
            ' before the remaining lookups run.
            My.Application.DoEvents()

            'Validacion de entrada

            If Not String.IsNullOrEmpty(Me.Txtentrada.Text) Then

                ' Validar paquete
                Dim descEntrada As String = BDTools.ExisteEnTabla("tbl_um_conversion", "id", Me.Txtentrada.Text, "nombre")

                ' The package-size checks apply only when Txtentrada is filled and names a row of
                ' tbl_um_conversion. A code that is not found is passed over without a message.
                If Not String.IsNullOrEmpty(descEntrada) Then

                    Me.LblEntradaDescripcion.Text = descEntrada

                    ' These checks compare trimmed text, so blank and "0" fail while "0.0" or "00"
                    ' pass.
                    If String.IsNullOrWhiteSpace(Me.TxtAlto.Text) OrElse Me.TxtAlto.Text.Trim() = "0" Then
                        Me.TxtAlto.Focus()
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe indicar el alto del bulto (no puede estar vacío ni ser cero).", MessageBoxEffects.MessageType.Warning)
                        Return False
                    End If

                    If String.IsNullOrWhiteSpace(Me.TxtAncho.Text) OrElse Me.TxtAncho.Text.Trim() = "0" Then
                        Me.TxtAncho.Focus()
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe indicar el ancho del bulto (no puede estar vacío ni ser cero).", MessageBoxEffects.MessageType.Warning)
                        Return False
                    End If

                    If String.IsNullOrWhiteSpace(Me.Txtlargo.Text) OrElse Me.Txtlargo.Text.Trim() = "0" Then
                        Me.Txtlargo.Focus()
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe indicar el largo del bulto (no puede estar vacío ni ser cero).", MessageBoxEffects.MessageType.Warning)
                        Return False
                    End If

                    If String.IsNullOrWhiteSpace(Me.TxtVolumen.Text) OrElse Me.TxtVolumen.Text.Trim() = "0" Then
                        Me.Txtlargo.Focus()
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe indicar el volumen (no puede estar vacío ni ser cero).", MessageBoxEffects.MessageType.Warning)
                        Return False
                    End If

                End If

            End If

            My.Application.DoEvents()

            Return True ' Todos los datos son válidos
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error inesperado al validar los datos: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row matching id, or an empty string when nothing
    ''' matches. Only id is escaped. nombreTabla and campoDescripcion go into the SQL as written, so
    ''' they must be fixed names chosen in code.
    ''' </summary>
    Public Function ObtenerDescripcionPorId(ByVal nombreTabla As String, ByVal id As String, Optional ByVal campoDescripcion As String = "Descripcion") As String
        Dim consultaSQL As String = String.Format("SELECT {0} FROM {1} WHERE id = '{2}'", campoDescripcion, nombreTabla, MySqlHelper.EscapeString(id))

        ' Cargar los datos utilizando la función existente en BDTools
        Dim ds As DataSet = BDTools.CargaDS(consultaSQL)

        ' Verificar si el conjunto de datos contiene resultados
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            Return ds.Tables(0).Rows(0)(0).ToString()
        End If

        ' Retorna una cadena vacía si no se encuentra el dato
        Return String.Empty
    End Function

    ''' <summary>
    ''' Fills the price-list grid, then attaches autocomplete to each catalogue code box with its
    ''' table and row filter. The filter is Estado=1 for most catalogues, Defecto=1 for tax and
    ''' activo=1 for conversion units.
    ''' </summary>
    Private Sub loadprecargasMateriales()

        CargaListas()

        ' Configuracion Auto Complete de Unidad de tbl_TipArt
        ConfigurarAutoComplete(TxtTipo, LblTipoDescripcion, "tbl_tipart", "Descripcion", Nothing, Nothing, Nothing, Nothing, 4, False, False)

        ' Configuracion Auto Complete de Unidad de UM Base
        ConfigurarAutoComplete(TxtUmedida, LblUmedidaDescripcion,
                               "tbl_umedida", "Descripcion",
            {"id", "Medida"}, Nothing, Nothing, "Estado=1", 4, False, False)

        ' Configuracion Auto Complete de Unidad de Categorias
        ConfigurarAutoComplete(TxtCategoria, LblCategoriaDescripcion,
                               "tbl_categorias", "Descripcion",
            {"id", "Descripcion"}, Nothing, Nothing, "Estado=1", 4, False, False)

        ' Configuracion Auto Complete de Unidad de Subcategorias
        ConfigurarAutoComplete(TxtSubcategoria, LblSubCategoria,
                               "tbl_subcategorias", "Descripcion",
            {"id", "Descripcion"}, Nothing, Nothing, "Estado=1", 4, False, False)

        ' Configuracion Auto Complete de Unidad de tbl_Marcas
        ConfigurarAutoComplete(TxtMarca, LblMarcaDescripcion,
                               "tbl_marcas", "Descripcion",
            {"id", "Descripcion"}, Nothing, Nothing, "Estado=1", 4, False, False)

        ' Configuracion Auto Complete de Unidad de Modelo
        ConfigurarAutoComplete(TxtModelo, LblModeloDescripcion,
                               "tbl_modelos", "Descripcion",
            {"id", "Descripcion"}, Nothing, Nothing, "Estado=1", 4, False, False)

        ' Configuracion Auto Complete de Unidad de tbl_Tax
        ConfigurarAutoComplete(TxtTax, LblTaxDescripcion,
                               "tbl_tax", "Descripcion",
            {"id", "Descripcion"}, Nothing, Nothing, "Defecto=1", 4, False, False)

        'Configuracion Auto Complete de Unidades de entrada y salida
        ConfigurarAutoComplete(Txtentrada, LblEntradaDescripcion, "tbl_um_conversion", "Descripcion", {"id", "Descripcion"}, Nothing, Nothing, "activo=1", 4, False, False)
    End Sub

    ' Áreas de atención / Modificadores sólo para PuntoVenta y Restaurante
    Private _gbAreas As GroupBox
    Private _gbModif As GroupBox

    ''' <summary>
    ''' Adds or removes a tab only when needed, so repeated calls are harmless. A re-added tab goes
    ''' to the end of the list. Articulo_Load uses this only when the layout rebuild failed.
    ''' </summary>
    Private Sub MostrarPestana(ByVal pagina As TabPage, ByVal mostrar As Boolean)
        If pagina Is Nothing Then Return
        If mostrar Then
            If Not Me.TabControl1.TabPages.Contains(pagina) Then Me.TabControl1.TabPages.Add(pagina)
        Else
            If Me.TabControl1.TabPages.Contains(pagina) Then Me.TabControl1.TabPages.Remove(pagina)
        End If
    End Sub

    ''' <summary>
    ''' Loads the article whose id is codigo. With zero or several matching rows, only focus and
    ''' cursor change. On a hit, the code box and BtnGenerate are disabled because the record
    ''' already exists. Catalogue codes go through EstablecerTextoSilencioso while plain fields set
    ''' .Text directly. A DBNull column interpolates to an empty string.
    ''' </summary>
    Private Sub Cargar(ByVal codigo As String)
        Cursor.Current = Cursors.WaitCursor
        Dim sql As String
        sql = String.Format("SELECT * FROM tbl_articulos WHERE id = '{0}'", MySqlHelper.EscapeString(codigo))

        Dim ds As DataSet = BDTools.CargaDS(sql)

        If ds.Tables(0).Rows.Count = 1 Then
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            Me.TxtCodigo.Text = $"{dr("id")}"
            Me.TxtCodigo.Enabled = False
            Me.BtnGenerate.Enabled = False
            Me.TxtDescripcion.Text = $"{dr("Descripcion")}"
            Me.TxtComentarios.Text = $"{dr("comentarios")}"
            EstablecerTextoSilencioso(Me.TxtUmedida, $"{dr("UMedida")}", Nothing)
            Me.TxtEan.Text = $"{dr("EAN")}"
            EstablecerTextoSilencioso(Me.TxtCategoria, $"{dr("id_categorias")}", Nothing)
            EstablecerTextoSilencioso(Me.TxtSubcategoria, $"{dr("id_subcategoria")}", Nothing)
            EstablecerTextoSilencioso(Me.TxtMarca, $"{dr("id_marcas")}", Nothing)

            'Verificar si el artículo esta definido en el MenuRest de P.V y cargar en el checkbox
            Dim dsm As DataSet = BDTools.CargaDS($"SELECT id_articulo FROM tbl_menurest WHERE id_articulo = '{MySqlHelper.EscapeString(Me.TxtCodigo.Text)}'")
            Me.ChkPOS.Checked = dsm.Tables(0).Rows.Count > 0
            dsm.Dispose()

            EstablecerTextoSilencioso(Me.TxtTax, $"{dr("id_tax")}", Nothing)
            Me.ChkInvent.Checked = Convert.ToBoolean(dr("Inventariable"))
            Me.ChkEstado.Checked = Convert.ToBoolean(dr("estado"))
            EstablecerTextoSilencioso(Me.TxtTipo, $"{dr("id_tipart")}", Nothing)
            EstablecerTextoSilencioso(Me.TxtModelo, $"{dr("id_modelo")}", Nothing)
            Me.TxtComis.Text = $"{dr("comision")}"
            EstablecerTextoSilencioso(Me.Txtentrada, $"{dr("base")}", Nothing)

            ' 🔹 Medidas del paquete o presentación
            Me.TxtAlto.Text = $"{dr("alto")}"
            Me.TxtAncho.Text = $"{dr("ancho")}"
            Me.Txtlargo.Text = $"{dr("largo")}"
            Me.TxtPeso.Text = $"{dr("peso")}"
            Me.TxtVolumen.Text = $"{dr("volumen")}"

            ' The Boolean result is ignored. The call fills every description label from its
            ' catalogue, and with incomplete data it also focuses a field and shows a warning.
            ValidarDatosFormulario()
            ' Must come after TxtCodigo is set, because every detail query filters on that text.
            CargaDetalles()

            Try
                ' A NULL image cannot be cast to Byte(), so it lands in the Catch and clears the
                ' picture, as does any failure to convert the bytes.
                Me.pic_foto.Image = Conexion.Bytes_Imagen(CType(dr("imagen"), Byte()))
            Catch ex As Exception
                Me.pic_foto.Image = Nothing
            End Try
        End If

        ds.Dispose()
        Me.TxtEan.Focus()
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Refreshes everything tied to the current code. That covers the X column of DtListas, the
    ''' component list (tbl_artcomponente rows whose id_padre is this article, item text being the
    ''' component id), the areas and modifiers when ModoTrabajo is 1, and the storage-zone list.
    ''' LstDetalle_KeyDown calls it again after removing a component.
    ''' </summary>
    Public Sub CargaDetalles()
        ' Recorre cada fila en el DataGridView
        For Each row As DataGridViewRow In DtListas.Rows
            ' The list id is inserted into the query unquoted, so the id cell must hold a number.
            If row.Cells("id").Value IsNot Nothing Then
                Dim ds As New DataSet()
                ds = BDTools.CargaDS($"select id_articulo from tbl_listadepreciosdn where id_articulo='{MySqlHelper.EscapeString(Me.TxtCodigo.Text)}' and id={row.Cells("id").Value}")
                ' Checked only when exactly one membership row exists. Zero rows, or duplicates,
                ' leave it unchecked.
                If ds.Tables(0).Rows.Count = 1 Then
                    row.Cells("X").Value = True
                Else
                    row.Cells("X").Value = False
                End If
                ds.Dispose()
            End If
        Next
        ' =======================================================
        ModListview.ListViewLS(LstDetalle, $"SELECT id, descripcion,cantidad FROM (tbl_articulos inner join tbl_artcomponente on id=id_articulo) where id_padre='{MySqlHelper.EscapeString(Me.TxtCodigo.Text)}'", False, "", 0, -1)
        ' =======================================================
        ' Listado de áreas de atención / modificadores
        If BDTools.ModoTrabajo = 1 Then CargarAreasAtencion(Me.TxtCodigo.Text)
        If BDTools.ModoTrabajo = 1 Then CargarModificadores(Me.TxtCodigo.Text)
        ' btneliminarZona_Click reads values back from this column order.
        ModListview.ListViewLS(lstZona, $"SELECT id_Almacen, Almacen, id_Zona, Zona from vw_articulo_zona WHERE id_material='{MySqlHelper.EscapeString(Me.TxtCodigo.Text)}'", False, "", 0, -1)
    End Sub

    ''' <summary>
    ''' Saves in a fixed order: the article row (insert when Tag is "Nuevo", update otherwise),
    ''' price-list membership, removal of the article as its own component, areas and modifiers in
    ''' mode 1, then the POS menu. SincronizarMostrarEnPOS builds menu rows from the areas saved
    ''' just before it, so that order must stay. A failed insert or update shows the error,
    ''' re-enables the button and returns before any child table is touched.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        If ValidarDatosFormulario() Then
            ' Disabled for the duration of the save to block a second click. It is re-enabled at the
            ' end of this block, or when the insert or update fails.
            Me.CmdSave.Enabled = False

            If Me.Tag = "Nuevo" Then
                Try
                    Dim query As String = "INSERT INTO tbl_articulos (id, Descripcion, Comentarios, UMedida, EAN, id_categorias, id_subcategoria, id_marcas, id_tax, Inventariable, Estado, id_tipart, id_modelo, Imagen, comision, base, alto, largo, ancho, volumen, peso) " &
                                          "VALUES (@id, @Descripcion, @Comentarios, @UMedida, @EAN, @id_categorias, @id_subcategoria, @id_marcas, @tax, @Inventariable, @Estado, @id_tipart, @id_modelo, @Imagen, @comision, @base, @alto, @largo, @ancho, @volumen, @peso)"

                    Dim miComm As New MySql.Data.MySqlClient.MySqlCommand()
                    With miComm
                        .CommandText = query
                        .Connection = BDTools.cnMySQL
                        .Parameters.AddWithValue("@id", Me.TxtCodigo.Text.Trim.ToUpper)
                        .Parameters.AddWithValue("@Descripcion", Me.TxtDescripcion.Text.Trim.ToUpper)
                        .Parameters.AddWithValue("@Comentarios", Me.TxtComentarios.Text.Trim)
                        .Parameters.AddWithValue("@UMedida", Me.TxtUmedida.Text)
                        ' A blank EAN falls back to the upper-cased code. For example, code "ab12"
                        ' with no EAN stores "AB12" in both id and EAN.
                        .Parameters.AddWithValue("@EAN", If(Me.TxtEan.Text.Trim.Length > 0, Me.TxtEan.Text.Trim.ToUpper, Me.TxtCodigo.Text.Trim.ToUpper))
                        .Parameters.AddWithValue("@id_categorias", Me.TxtCategoria.Text)
                        .Parameters.AddWithValue("@id_subcategoria", Me.TxtSubcategoria.Text)
                        .Parameters.AddWithValue("@id_marcas", Me.TxtMarca.Text)
                        .Parameters.AddWithValue("@tax", Me.TxtTax.Text)
                        .Parameters.AddWithValue("@Inventariable", If(Me.ChkInvent.Checked, 1, 0))
                        .Parameters.AddWithValue("@Estado", If(Me.ChkEstado.Checked, 1, 0))
                        .Parameters.AddWithValue("@id_tipart", Me.TxtTipo.Text)
                        .Parameters.AddWithValue("@id_modelo", Me.TxtModelo.Text)
                        .Parameters.AddWithValue("@Imagen", Conexion.Imagen_Bytes(Me.pic_foto.Image))
                        ' CDbl throws on blank or non-numeric text. That ends in the Catch below,
                        ' which shows the message and re-enables the button before anything is
                        ' written.
                        .Parameters.AddWithValue("@comision", CDbl(Me.TxtComis.Text))
                        .Parameters.AddWithValue("@base", Me.Txtentrada.Text)

                        ' 🔹 Nuevas medidas físicas del paquete o presentación
                        .Parameters.AddWithValue("@alto", CDbl(Me.TxtAlto.Text))
                        .Parameters.AddWithValue("@largo", CDbl(Me.Txtlargo.Text))
                        .Parameters.AddWithValue("@ancho", CDbl(Me.TxtAncho.Text))
                        .Parameters.AddWithValue("@volumen", CDbl(Me.TxtVolumen.Text)) ' Se calcula con CalcularVolumenM3Numerico
                        .Parameters.AddWithValue("@peso", CDbl(Me.TxtPeso.Text))

                        .ExecuteNonQuery()
                        Me.Tag = "Editar" ' Cambia el estado a "Editar" después de guardar el nuevo registro
                    End With
                    miComm.Dispose()
                Catch ex As Exception
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al guardar el artículo: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
                    Me.CmdSave.Enabled = True
                    Return
                End Try
            Else
                Try
                    Dim query As String = "UPDATE tbl_articulos SET Descripcion=@Descripcion,Comentarios=@Comentarios, UMedida=@UMedida, EAN=@EAN,id_categorias=@id_categorias, id_subcategoria=@id_subcategoria, id_marcas=@id_marcas, id_tax=@tax," &
                                      "Inventariable=@Inventariable, Estado=@Estado,id_tipart=@id_tipart, id_modelo=@id_modelo,Imagen=@Imagen, comision=@comision, base=@base, alto=@alto, largo=@largo, ancho=@ancho, volumen=@volumen, peso=@peso WHERE id=@id"

                    Dim miComm As New MySql.Data.MySqlClient.MySqlCommand()
                    With miComm
                        .CommandText = query
                        .Connection = BDTools.cnMySQL
                        .Parameters.AddWithValue("@Descripcion", Me.TxtDescripcion.Text.Trim.ToUpper)
                        .Parameters.AddWithValue("@Comentarios", Me.TxtComentarios.Text.Trim)
                        .Parameters.AddWithValue("@UMedida", Me.TxtUmedida.Text)
                        .Parameters.AddWithValue("@EAN", IIf(Me.TxtEan.Text.Trim.Length > 0, Me.TxtEan.Text.Trim.ToUpper, Me.TxtCodigo.Text.Trim.ToUpper))
                        .Parameters.AddWithValue("@id_categorias", Me.TxtCategoria.Text)
                        .Parameters.AddWithValue("@id_subcategoria", Me.TxtSubcategoria.Text)
                        .Parameters.AddWithValue("@id_marcas", Me.TxtMarca.Text)
                        .Parameters.AddWithValue("@tax", Me.TxtTax.Text)
                        .Parameters.AddWithValue("@Inventariable", IIf(Me.ChkInvent.Checked, 1, 0))
                        .Parameters.AddWithValue("@Estado", IIf(Me.ChkEstado.Checked, 1, 0))
                        .Parameters.AddWithValue("@id_tipart", Me.TxtTipo.Text)
                        .Parameters.AddWithValue("@id_modelo", Me.TxtModelo.Text)
                        .Parameters.AddWithValue("@Imagen", Conexion.Imagen_Bytes(Me.pic_foto.Image))
                        .Parameters.AddWithValue("@comision", CDbl(Me.TxtComis.Text))
                        .Parameters.AddWithValue("@base", Me.Txtentrada.Text)
                        .Parameters.AddWithValue("@alto", CDbl(Me.TxtAlto.Text))
                        .Parameters.AddWithValue("@largo", CDbl(Me.Txtlargo.Text))
                        .Parameters.AddWithValue("@ancho", CDbl(Me.TxtAncho.Text))
                        .Parameters.AddWithValue("@volumen", CDbl(Me.TxtVolumen.Text))
                        .Parameters.AddWithValue("@peso", CDbl(Me.TxtPeso.Text))
                        .Parameters.AddWithValue("@id", Me.TxtCodigo.Text.Trim)
                        .ExecuteNonQuery()
                    End With
                    miComm.Dispose()
                Catch ex As Exception
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al actualizar el artículo: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
                    Me.CmdSave.Enabled = True
                    Return
                End Try
            End If

            ' An inactive article is first removed from every price list in one delete.
            If Me.ChkEstado.Checked = False Then
                BDTools.UpdateRegistrosS("delete from tbl_listadepreciosdn where id_articulo='" & MySqlHelper.EscapeString(Me.TxtCodigo.Text) & "'")
            End If


            ' ======================================================
            For i = 0 To DtListas.Rows.Count - 1
                ' Verifica si la celda de la primera columna existe y tiene un valor
                If DtListas.Rows(i).Cells(0).Value IsNot Nothing Then
                    ' Column 0 holds the list id and X the membership flag. A checked list gets a
                    ' row through INSERT IGNORE, so an existing row and its prices stay as they
                    ' are. An unchecked list loses this article's row.
                    If Convert.ToBoolean(DtListas.Rows(i).Cells(X.Name).Value) Then
                        BDTools.UpdateRegistrosS("insert ignore into tbl_listadepreciosdn values(" & DtListas.Rows(i).Cells(0).Value & ",'" & MySqlHelper.EscapeString(Me.TxtCodigo.Text) & "',0,0," & Conexion.FactorIGV & ",0,0,0,0,0)")
                    Else
                        BDTools.UpdateRegistrosS("delete from tbl_listadepreciosdn where id_articulo='" & MySqlHelper.EscapeString(Me.TxtCodigo.Text) & "' and id='" & DtListas.Rows(i).Cells(0).Value & "'")
                    End If
                End If
            Next
            'Eliminar el artículo como componente de sí mismo
            BDTools.UpdateRegistrosS($"delete FROM tbl_artcomponente WHERE id_padre='{MySqlHelper.EscapeString(Me.TxtCodigo.Text)}' AND id_articulo='{MySqlHelper.EscapeString(Me.TxtCodigo.Text)}'")

            ' Áreas de atención y modificadores sólo en PuntoVenta/Restaurante
            If BDTools.ModoTrabajo = 1 Then GuardarAreasAtencion()
            ' These run before SincronizarMostrarEnPOS because its join reads the areas
            ' GuardarAreasAtencion has just written.
            If BDTools.ModoTrabajo = 1 Then GuardarModificadores()

            'Guardar el artículo y su configuracion para el POS (Restaurante)
            SincronizarMostrarEnPOS(Me.TxtCodigo.Text.Trim, Me.ChkPOS.Checked)

            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Artículo guardado correctamente.", MessageBoxEffects.MessageType.Success)
            ' Reached only after the article row was written. The child-table steps above report
            ' no failure of their own here.
            Me.CmdSave.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the article's POS menu rows from scratch. Existing rows are always deleted. When
    ''' mostrar is True, one row is inserted per tbl_atencion entry whose description matches a
    ''' linked area of tipo 2, comparing trimmed upper-case text. An empty or Nothing id returns
    ''' before any query runs.
    ''' </summary>
    Private Sub SincronizarMostrarEnPOS(ByVal idArticulo As String, ByVal mostrar As Boolean)
        If idArticulo Is Nothing OrElse idArticulo.Length = 0 Then Return
        Dim a As String = MySqlHelper.EscapeString(idArticulo)
        ' Limpieza del menú del restaurante para este artículo
        BDTools.UpdateRegistrosS("DELETE FROM tbl_menurest WHERE id_Articulo='" & a & "'")
        If Not mostrar Then Return
        ' Re-pobla el menú: una fila por cada categoría de atención cuya descripción
        ' coincida con un área de atención marcada para este artículo.
        BDTools.UpdateRegistrosS(
            "INSERT INTO tbl_menurest (id_Articulo, id_Atencion) " &
            "SELECT aa.id_articulo, t.id " &
            "  FROM tbl_articulo_areas_atencion aa " &
            "  JOIN tbl_areas    a ON a.id = aa.id_area AND a.tipo = 2 " &
            "  JOIN tbl_atencion t ON UPPER(TRIM(t.Descripcin)) = UPPER(TRIM(a.Descripcion)) " &
            " WHERE aa.id_articulo='" & a & "'")
        ' Si el artículo queda sin fila en tbl_menurest, se agrega una con la
        ' primera categoría de atención para que aparezca en el menú del restaurante.
        Dim chk As DataSet = BDTools.CargaDS("SELECT 1 FROM tbl_menurest WHERE id_Articulo='" & a & "' LIMIT 1")
        ' When no description matched, or chk came back Nothing, one fallback row is inserted with
        ' the lowest tbl_atencion id, or 1 when that table is empty.
        Dim tieneFila As Boolean = chk IsNot Nothing AndAlso chk.Tables(0).Rows.Count > 0
        If chk IsNot Nothing Then chk.Dispose()
        If Not tieneFila Then
            BDTools.UpdateRegistrosS(
                "INSERT INTO tbl_menurest (id_Articulo, id_Atencion) " &
                "SELECT '" & a & "', COALESCE((SELECT MIN(id) FROM tbl_atencion), 1)")
        End If
    End Sub

    ''' <summary>
    ''' Parallel to ChkLstAreasAtencion.Items: position i holds the tbl_areas id of item i.
    ''' CargarAreasAtencion fills both together and GuardarAreasAtencion reads them by the same
    ''' index, so items must not reach the list by any other path.
    ''' </summary>
    Private _areasIds As List(Of Integer) = New List(Of Integer)

    ''' <summary>Lista las áreas de atención (tipo=2) marcando las que el artículo ya tiene.</summary>
    Private Sub CargarAreasAtencion(ByVal idArticulo As String)
        ' Lists only active areas of tipo 2, ordered by orden, with id used where orden is NULL.
        ' Linked areas are collected as id strings and compared with each area's id text. When
        ' there are no areas, the list stays empty and the article's links are not read.
        Me.ChkLstAreasAtencion.Items.Clear()
        _areasIds.Clear()
        Dim ds As DataSet = BDTools.CargaDS("SELECT id, descripcion FROM tbl_areas WHERE tipo=2 AND activo=1 ORDER BY IFNULL(orden,id)")
        If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Return
        Dim dsSel As DataSet = BDTools.CargaDS($"SELECT id_area FROM tbl_articulo_areas_atencion WHERE id_articulo='{MySqlHelper.EscapeString(idArticulo)}'")
        Dim sel As New HashSet(Of String)
        If dsSel IsNot Nothing Then
            For Each r As DataRow In dsSel.Tables(0).Rows
                sel.Add(r("id_area").ToString())
            Next
        End If
        For Each dr As DataRow In ds.Tables(0).Rows
            Dim idA As String = dr("id").ToString()
            ' Add returns the new item's index, used for the check state, and the id is appended
            ' at the same position in _areasIds.
            Dim i As Integer = Me.ChkLstAreasAtencion.Items.Add(dr("descripcion").ToString())
            _areasIds.Add(CInt(idA))
            Me.ChkLstAreasAtencion.SetItemChecked(i, sel.Contains(idA))
        Next
    End Sub

    ''' <summary>Persiste las Áreas de atención marcadas del artículo.</summary>
    Private Sub GuardarAreasAtencion()
        ' Replaces the article's links by deleting them all, then inserting one per checked item
        ' using the id at the same index in _areasIds. It is called only when ModoTrabajo is 1,
        ' the same mode in which CargarAreasAtencion fills the list.
        Dim idArt As String = Me.TxtCodigo.Text.Trim()
        BDTools.UpdateRegistrosS($"DELETE FROM tbl_articulo_areas_atencion WHERE id_articulo='{MySqlHelper.EscapeString(idArt)}'")
        For i As Integer = 0 To Me.ChkLstAreasAtencion.Items.Count - 1
            If Me.ChkLstAreasAtencion.GetItemChecked(i) Then
                BDTools.UpdateRegistrosS($"INSERT IGNORE INTO tbl_articulo_areas_atencion (id_articulo, id_area) VALUES ('{MySqlHelper.EscapeString(idArt)}', {_areasIds(i)})")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parallel to ChkLstModificadores.Items in the same way _areasIds is to the areas list.
    ''' </summary>
    Private _modificadoresIds As List(Of Integer) = New List(Of Integer)

    ''' <summary>Lista las preguntas (grupos de modificadores) marcando las que el artículo tiene.</summary>
    Private Sub CargarModificadores(ByVal idArticulo As String)
        ' Lists active modifier groups with a count of active options each, and checks those
        ' linked to the article. LblModificadoresAyuda gets either the usage hint or, when no
        ' group exists, the instruction to create them first. In the empty case the article's
        ' links are not read.
        Me.ChkLstModificadores.Items.Clear()
        _modificadoresIds.Clear()
        Dim ds As DataSet = BDTools.CargaDS("SELECT g.id, g.nombre, g.seleccion, g.obligatorio, " &
                                       "       (SELECT COUNT(*) FROM tbl_pos_modificadores m " &
                                       "         WHERE m.id_grupo = g.id AND m.activo = 1) opciones " &
                                       "  FROM tbl_modificador_grupos g WHERE g.activo = 1 " &
                                       "ORDER BY IFNULL(g.orden, g.id)")
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return

        If ds.Tables(0).Rows.Count = 0 Then
            Me.LblModificadoresAyuda.Text =
                "No hay preguntas configuradas todavía." & vbCrLf &
                "Se definen en Maestras → Restaurante → Modificadores; después vuelva a marcarlas acá."
            Return
        End If

        Me.LblModificadoresAyuda.Text =
            "Marque lo que se le debe preguntar al mozo al agregar este artículo." & vbCrLf &
            "Las preguntas y sus respuestas se definen en Maestras → Restaurante → Modificadores."

        Dim ds2 As DataSet = BDTools.CargaDS($"SELECT id_grupo FROM tbl_articulo_modificadores WHERE id_articulo='{MySqlHelper.EscapeString(idArticulo)}'")
        Dim sel As New HashSet(Of String)
        If ds2 IsNot Nothing AndAlso ds2.Tables.Count > 0 Then
            For Each r As DataRow In ds2.Tables(0).Rows
                sel.Add(r("id_grupo").ToString())
            Next
        End If

        For Each dr As DataRow In ds.Tables(0).Rows
            Dim idG As String = dr("id").ToString()
            ' Example: nombre "Salsa", seleccion "VARIAS", obligatorio 1 and opciones 0 give
            ' "Salsa   (elige varias, obligatorio)  ⚠ sin opciones". Any seleccion other than
            ' VARIAS reads as "elige una".
            Dim texto As String = dr("nombre").ToString().Trim() &
                "   (" & If(dr("seleccion").ToString() = "VARIAS", "elige varias", "elige una") &
                If(Val(dr("obligatorio").ToString()) = 1, ", obligatorio", "") & ")"
            If Val(dr("opciones").ToString()) = 0 Then texto &= "  ⚠ sin opciones"
            Dim i As Integer = Me.ChkLstModificadores.Items.Add(texto)
            ' Val turns a non-numeric id into 0 instead of throwing.
            _modificadoresIds.Add(CInt(Val(idG)))
            Me.ChkLstModificadores.SetItemChecked(i, sel.Contains(idG))
        Next
    End Sub

    ''' <summary>Persiste las Preguntas marcadas del artículo.</summary>
    Private Sub GuardarModificadores()
        ' Same delete-then-insert replacement as GuardarAreasAtencion, keyed by _modificadoresIds.
        Dim idArt As String = Me.TxtCodigo.Text.Trim()
        BDTools.UpdateRegistrosS($"DELETE FROM tbl_articulo_modificadores WHERE id_articulo='{MySqlHelper.EscapeString(idArt)}'")
        For i As Integer = 0 To Me.ChkLstModificadores.Items.Count - 1
            If Me.ChkLstModificadores.GetItemChecked(i) Then
                BDTools.UpdateRegistrosS(
                    $"INSERT IGNORE INTO tbl_articulo_modificadores (id_articulo, id_grupo) VALUES ('{MySqlHelper.EscapeString(idArt)}', {_modificadoresIds(i)})")
            End If
        Next
    End Sub

    'Calculo del volumen en Metros Cúbicos
    Private Function CalcularVolumenM3Numerico(ByVal largo As Double,
                                            ByVal ancho As Double,
                                            ByVal alto As Double,
                                            Optional ByVal unidadEntrada As String = "mm") As Double?

        ' Factor de conversión de la unidad de entrada a metros
        Dim factorConversion As Double
        ' Converts three lengths to cubic metres by dividing their product by the cube of the
        ' unit's size in metres. Example: 200 × 100 × 50 mm is 1,000,000 mm³, and dividing by
        ' 1,000,000,000 gives 0.001 m³. Unit matching ignores case and surrounding spaces. It
        ' returns Nothing for an unknown unit, a non-finite input, any side of zero or less, or a
        ' non-finite result.
        Select Case unidadEntrada.Trim().ToLower()
            Case "mm" : factorConversion = 1000000000 ' mm³ → m³
            Case "cm" : factorConversion = 1000000    ' cm³ → m³
            Case "m" : factorConversion = 1           ' m³ → m³
            Case Else : Return Nothing
        End Select

        ' Validar valores
        If Not EsNumeroValido(largo) OrElse Not EsNumeroValido(ancho) OrElse Not EsNumeroValido(alto) Then
            Return Nothing
        End If

        If largo <= 0 OrElse ancho <= 0 OrElse alto <= 0 Then
            Return Nothing
        End If

        ' Calcular volumen y manejar posibles excepciones
        Try
            ' Double arithmetic does not raise OverflowException. An overflowing product becomes
            ' Infinity, which the check below turns into Nothing.
            Dim volumenM3 As Double = (largo * ancho * alto) / factorConversion

            ' Verificar validez del resultado
            If Double.IsInfinity(volumenM3) OrElse Double.IsNaN(volumenM3) Then
                Return Nothing
            End If

            Return volumenM3
        Catch ex As OverflowException
            Return Nothing
        Catch ex As Exception
            ' Manejar otros posibles errores
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' True for any finite Double, including zero and negatives; the sign is checked separately by
    ''' the caller.
    ''' </summary>
    Private Function EsNumeroValido(ByVal valor As Double) As Boolean
        Return Not Double.IsNaN(valor) AndAlso Not Double.IsInfinity(valor)
    End Function

    ''' <summary>
    ''' Refills DtListas with one row per active price list (id &gt; 0, estado = 1). Each row holds
    ''' the list id, its description and the number of membership rows for the current code. When
    ''' the query returns no list, the grid keeps its old rows. At form load this runs before any
    ''' article is loaded, so the count reflects whatever TxtCodigo holds then.
    ''' </summary>
    Private Sub CargaListas()
        ' Puede ser que a un producto nuevo no le crearon el mismo ID de lista de precios
        ' Este proceso corrige la situacion para todos los productos
        Dim dsL As New DataSet
        Dim existencia As Integer

        dsL = BDTools.CargaDS("select id,descripcion,moneda from vw_listapreciosh where id>0 and estado=1")

        If dsL.Tables(0).Rows.Count > 0 Then
            Me.DtListas.Rows.Clear()
            For Each dr As DataRow In dsL.Tables(0).Rows
                ' IFNULL keeps the count from coming back NULL. The list id is inserted unquoted.
                existencia = Conexion.BuscarDato("select IFNULL((SELECT COUNT(id) FROM tbl_listadepreciosdn WHERE id_articulo='" & MySqlHelper.EscapeString(Me.TxtCodigo.Text) & "' AND id=" & dr.Item(0) & "),0) s", 0)
                Me.DtListas.Rows.Add(dr.Item(0), dr.Item(1), existencia)
            Next
        End If
        dsL.Dispose()
    End Sub

    ''' <summary>
    ''' Delete removes the selected component link, using the item text as the component id, then
    ''' reloads every detail list.
    ''' </summary>
    Private Sub LstDetalle_KeyDown(sender As Object, e As KeyEventArgs) Handles LstDetalle.KeyDown
        If e.KeyCode = Keys.Delete AndAlso Me.LstDetalle.SelectedItems.Count > 0 Then
            BDTools.UpdateRegistrosS("DELETE FROM tbl_artcomponente WHERE  id_padre='" & MySqlHelper.EscapeString(Me.TxtCodigo.Text) & "' AND id_articulo='" & MySqlHelper.EscapeString(Me.LstDetalle.SelectedItems(0).Text) & "';")
            CargaDetalles()
        End If
    End Sub

    ''' <summary>
    ''' Opens the component editor on the selected component. Padre is set to this form, and
    ''' TxtDato0 is locked so the loaded component id is not edited.
    ''' </summary>
    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        ArticuloComp.Padre = Me
        ArticuloComp.Carga(Me.LstDetalle.SelectedItems(0).Text)
        ArticuloComp.TxtDato0.Enabled = False
        ArticuloComp.ShowDialog()
    End Sub

    Private Sub btnAddComponente_Click(sender As Object, e As EventArgs) Handles btnAddComponente.Click
        ' A new component of this item: ArticuloComp starts empty and saves it under Padre.
        ArticuloComp.Padre = Me
        ArticuloComp.ShowDialog()
    End Sub

    ''' <summary>
    ''' Commits a checkbox edit immediately. Without this, the X cell keeps its old value until the
    ''' cell loses focus, and CmdSave_Click could read the stale state.
    ''' </summary>
    Private Sub DtListas_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DtListas.CurrentCellDirtyStateChanged
        DtListas.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' Indices follow the tab order built by ReorganizarLayout: 4 is Multimedia y notas and 2 is
    ''' Restaurante. Components are stored under the article's id, so adding one is enabled only
    ''' once the article exists in tbl_articulos.
    ''' </summary>
    Private Sub TabControl1_Click(sender As Object, e As EventArgs) Handles TabControl1.Click
        ' Deshabilita opciones al cambiar de pestaña
        Me.btnAddImagen.Enabled = False
        Me.btnDeleteImagen.Enabled = False
        Me.btnAddComponente.Enabled = False

        ' Habilita opciones específicas según la pestaña activa
        Select Case Me.TabControl1.SelectedIndex
            Case 4
                Me.btnAddImagen.Enabled = True
                Me.btnDeleteImagen.Enabled = True

            Case 2
                ' Verificar si el artículo existe antes de habilitar botones
                Dim existe As Integer = CInt(Conexion.BuscarDato("select count(id) from tbl_articulos where id='" & MySqlHelper.EscapeString(Me.TxtCodigo.Text) & "'", 0))
                If existe > 0 Then
                    Me.btnAddComponente.Enabled = True
                End If
        End Select
    End Sub

    Private Sub TxtComis_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtComis.KeyPress
        ' Llama al procedimiento SoloNumeros para validar la entrada
        Conexion.SoloNumeros(Me.TxtComis, sender, e)
    End Sub

    Private Sub TxtComis_Click(sender As Object, e As EventArgs) Handles TxtComis.Click
        ' Selecciona todo el texto en el cuadro al hacer clic
        Me.TxtComis.SelectAll()
    End Sub

    ''' <summary>
    ''' Reloads on every focus loss. An unknown code leaves the fields as they were.
    ''' </summary>
    Private Sub TxtCodigo_LostFocus(sender As Object, e As EventArgs) Handles TxtCodigo.LostFocus
        Cargar(Me.TxtCodigo.Text)
    End Sub

    ''' <summary>
    ''' Inserts a row into tbl_artauto and reads LAST_INSERT_ID() to take the generated number as
    ''' the new code, then locks the code box and the button.
    ''' </summary>
    Private Sub BtnGenerate_Click(sender As Object, e As EventArgs) Handles BtnGenerate.Click
        Dim Msg As String = MsgBox("¿Desea autogenerar el código?", MsgBoxStyle.YesNo, "Prirorio Negocios")
        If Msg = vbYes Then
            BDTools.UpdateRegistrosS("insert into tbl_artauto (Sec) values(current_timestamp)")
            Me.TxtCodigo.Text = Conexion.BuscarRegistro("SELECT LAST_INSERT_ID();", Me.LblId)
            Me.TxtCodigo.Enabled = False
            Me.BtnGenerate.Enabled = False
        End If
    End Sub

    Private Sub btnAddImagen_Click(sender As Object, e As EventArgs) Handles btnAddImagen.Click

        Using Openfoto As New OpenFileDialog
            With Openfoto
                .CheckFileExists = True
                .ShowReadOnly = False
                .Filter = "All Files|*.*|Bitmap Files (*)|*.bmp;*.gif;*.jpg;*.png"
                .FilterIndex = 2
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' Setting ImageLocation makes the PictureBox load the file. The picture is
                    ' converted to bytes only when the article is saved.
                    pic_foto.ImageLocation = Openfoto.FileName
                End If
            End With
        End Using

    End Sub

    ''' <summary>
    ''' The cleared picture reaches the database only on the next save.
    ''' </summary>
    Private Sub btnDeleteImagen_Click(sender As Object, e As EventArgs) Handles btnDeleteImagen.Click
        Me.pic_foto.Image = Nothing
    End Sub

    ' Barra con un botón "Administrar …" que se coloca arriba dentro de cada GroupBox.
    Private Function ToolMant(ByVal texto As String, ByVal handler As EventHandler) As ToolStrip
        ' Builds a top-docked strip holding one text button wired to handler. Callers add it last
        ' in its group box, so it docks at the very top.
        Dim ts As New ToolStrip() With {
            .Dock = DockStyle.Top,
            .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System,
            .BackColor = SystemColors.Control}
        Dim b As New ToolStripButton(texto) With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .ToolTipText = texto}
        AddHandler b.Click, handler
        ts.Items.Add(b)
        Return ts
    End Function

    ''' <summary>
    ''' Opens the areas maintenance form as a document tab when this form sits in a DockPanel,
    ''' otherwise as a standalone window. Failures are logged and shown. The areas list here changes
    ''' only when CargaDetalles runs again.
    ''' </summary>
    Private Sub MantAreas_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim m As New frmAreasPreparacion()
            If Me.DockPanel IsNot Nothing Then
                m.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            Else
                m.Show()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Articulo.MantAreas_Click", ex, Nothing)
            MessageBox.Show("No se pudo abrir Áreas de preparación: " & ex.Message)
        End Try
    End Sub

    Private Sub MantModif_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim m As New frmModificadores()
            If Me.DockPanel IsNot Nothing Then
                m.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            Else
                m.Show()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Articulo.MantModif_Click", ex, Nothing)
            MessageBox.Show("No se pudo abrir Modificadores: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Price lists and autocomplete are set up before the layout rebuild. When the rebuild
    ''' succeeded, the Restaurante areas and modifiers boxes are visible only for ModoTrabajo 1.
    ''' Otherwise the designer's separate tabs are shown or removed by the same rule.
    ''' </summary>
    Private Sub Articulo_Load(sender As Object, e As EventArgs) Handles Me.Load
        loadprecargasMateriales()
        ReorganizarLayout()
        If _layoutAplicado Then
            ' Oculto si ModoTrabajo <> 1
            If _gbAreas IsNot Nothing Then _gbAreas.Visible = (BDTools.ModoTrabajo = 1)
            If _gbModif IsNot Nothing Then _gbModif.Visible = (BDTools.ModoTrabajo = 1)
        Else
            MostrarPestana(Me.TabAreasAtencion, (BDTools.ModoTrabajo = 1))
            MostrarPestana(Me.TabModificadores, (BDTools.ModoTrabajo = 1))
        End If
    End Sub

    ''' <summary>
    ''' Only Txtlargo's events call InvocarCalculo. Edits to ancho or alto take effect once largo
    ''' changes or loses focus.
    ''' </summary>
    Private Sub Txtlargo_TextChanged(sender As Object, e As EventArgs) Handles Txtlargo.TextChanged
        InvocarCalculo()
    End Sub

    ''' <summary>
    ''' Recomputes TxtVolumen from the three sides, passing Txtentrada's text as the unit. When the
    ''' unit and all sides are blank or "0", the volume is "0" without calling the calculation. A
    ''' unit other than mm, cm or m, or any side Val reads as zero or less, also gives "0". Val
    ''' reads leading digits, so "12abc" counts as 12. Sides 200, 100, 50 with unit mm give "0.001".
    ''' </summary>
    Private Sub InvocarCalculo()
        Dim unidadEntrada As String = Me.Txtentrada.Text.Trim
        Dim ancho As String = Me.TxtAncho.Text.Trim
        Dim largo As String = Me.Txtlargo.Text.Trim
        Dim alto As String = Me.TxtAlto.Text.Trim

        Dim todosVacios As Boolean
        If (String.IsNullOrWhiteSpace(unidadEntrada) OrElse unidadEntrada = "0") _
           AndAlso (String.IsNullOrWhiteSpace(ancho) OrElse ancho = "0") _
           AndAlso (String.IsNullOrWhiteSpace(largo) OrElse largo = "0") Then

            todosVacios = (String.IsNullOrWhiteSpace(alto) OrElse alto = "0")
        Else
            todosVacios = False
        End If

        If todosVacios Then
            Me.TxtVolumen.Text = "0"
        Else
            Dim volumenM3 = CalcularVolumenM3Numerico(Val(largo), Val(ancho), Val(alto), unidadEntrada)
            Me.TxtVolumen.Text = If(volumenM3.HasValue, volumenM3.Value.ToString("0.######"), "0")
        End If
    End Sub

    ''' <summary>
    ''' Loads the article for the code set before the form was shown; an empty code finds no row.
    ''' </summary>
    Private Sub Articulo_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.TxtEan.Focus()
        Cargar(Me.TxtCodigo.Text)
    End Sub

    ''' <summary>
    ''' A zone can only be linked to a saved article. ArticuloZona supplies the chosen warehouse and
    ''' zone ids.
    ''' </summary>
    Private Sub btnAddZona_Click(sender As Object, e As EventArgs) Handles btnAddZona.Click
        Dim Existencia = BDTools.ExisteEnTabla("tbl_articulos", "id", Me.TxtCodigo.Text, "Id")

        If String.IsNullOrEmpty(Existencia) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
           String.Format("El artículo '{0}' aún no existe. Primero guarde el artículo antes de asignar zonas.", Me.TxtCodigo.Text),
           MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        Dim result As DialogResult = ArticuloZona.ShowDialog()
        If result = DialogResult.OK Then

            ' REPLACE INTO overwrites a row with the same key instead of failing. The list is
            ' refreshed only when UpdateRegistrosS reports success.
            Dim sql As String = String.Format("REPLACE INTO tbl_articulos_logistica (id_material, id_almacen, id_zona) VALUES ('{0}', {1}, {2})",
            MySqlHelper.EscapeString(Me.TxtCodigo.Text), ArticuloZona.IdAlmacen, ArticuloZona.IdZona)

            If BDTools.UpdateRegistrosS(sql) Then
                ModListview.ListViewLS(lstZona, $"SELECT id_Almacen, Almacen, id_Zona, Zona from vw_articulo_zona WHERE id_material='{MySqlHelper.EscapeString(Me.TxtCodigo.Text)}'", False, "", 0, -1)
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
            String.Format("Zona de almacenamiento asignada al artículo '{0}'.", Me.TxtDescripcion.Text),
            MessageBoxEffects.MessageType.Success)
            End If
        End If
    End Sub

    Private Sub btneliminarZona_Click(sender As Object, e As EventArgs) Handles btneliminarZona.Click
        ' Only the first selected zone is removed.
        If Me.lstZona.SelectedItems.Count = 0 Then Exit Sub
        ' The zone list shows id_Almacen as the item text and id_Zona in its third column.
        DatabaseHelper.ExecuteNonQuery("DELETE FROM tbl_articulos_logistica WHERE id_material=@m AND id_almacen=@a AND id_zona=@z",
            New MySqlParameter("@m", Me.TxtCodigo.Text), New MySqlParameter("@a", Me.lstZona.SelectedItems(0).Text), New MySqlParameter("@z", Me.lstZona.SelectedItems(0).SubItems(2).Text))
        ' Reloads the zone list whether or not a row was deleted.
        ModListview.ListViewLS(lstZona, $"SELECT id_Almacen, Almacen, id_Zona, Zona from vw_articulo_zona WHERE id_material='{MySqlHelper.EscapeString(Me.TxtCodigo.Text)}'", False, "", 0, -1)
    End Sub

    Private Sub Txtlargo_LostFocus(sender As Object, e As EventArgs) Handles Txtlargo.LostFocus
        InvocarCalculo()
    End Sub

    ''' <summary>
    ''' Empty handler: width changes do not trigger InvocarCalculo.
    ''' </summary>
    Private Sub TxtAncho_TextChanged(sender As Object, e As EventArgs) Handles TxtAncho.TextChanged

    End Sub

    Private Sub TxtVolumen_TextChanged(sender As Object, e As EventArgs) Handles TxtVolumen.TextChanged

    End Sub
End Class
