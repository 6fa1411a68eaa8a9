<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Articulo
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Articulo))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPropiedades = New System.Windows.Forms.TabPage()
        Me.LblSubCategoria = New System.Windows.Forms.Label()
        Me.TxtSubcategoria = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.LblTaxDescripcion = New System.Windows.Forms.Label()
        Me.TxtTax = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.LblModeloDescripcion = New System.Windows.Forms.Label()
        Me.TxtModelo = New System.Windows.Forms.TextBox()
        Me.LblMarcaDescripcion = New System.Windows.Forms.Label()
        Me.TxtMarca = New System.Windows.Forms.TextBox()
        Me.LblCategoriaDescripcion = New System.Windows.Forms.Label()
        Me.TxtCategoria = New System.Windows.Forms.TextBox()
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.BtnGenerate = New System.Windows.Forms.ToolStripButton()
        Me.LblUmedidaDescripcion = New System.Windows.Forms.Label()
        Me.TxtUmedida = New System.Windows.Forms.TextBox()
        Me.LblTipoDescripcion = New System.Windows.Forms.Label()
        Me.TxtTipo = New System.Windows.Forms.TextBox()
        Me.ChkInvent = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblId = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxtCodigo = New System.Windows.Forms.TextBox()
        Me.TxtEan = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ChkEstado = New System.Windows.Forms.CheckBox()
        Me.TxtDescripcion = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabBasicos = New System.Windows.Forms.TabPage()
        Me.LblEntradaDescripcion = New System.Windows.Forms.Label()
        Me.Txtentrada = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Txtlargo = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtAncho = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtAlto = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxtPeso = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxtVolumen = New System.Windows.Forms.TextBox()
        Me.ChkPOS = New System.Windows.Forms.CheckBox()
        Me.TxtComis = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabPrecios = New System.Windows.Forms.TabPage()
        Me.PanPrint = New System.Windows.Forms.GroupBox()
        Me.DtListas = New System.Windows.Forms.DataGridView()
        Me.Id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.X = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.TabComentarios = New System.Windows.Forms.TabPage()
        Me.TxtComentarios = New System.Windows.Forms.TextBox()
        Me.TabImagenes = New System.Windows.Forms.TabPage()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.btnAddImagen = New System.Windows.Forms.ToolStripButton()
        Me.btnDeleteImagen = New System.Windows.Forms.ToolStripButton()
        Me.pic_foto = New System.Windows.Forms.PictureBox()
        Me.TabComponentes = New System.Windows.Forms.TabPage()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.btnAddComponente = New System.Windows.Forms.ToolStripButton()
        Me.btnEditarComponente = New System.Windows.Forms.ToolStripButton()
        Me.btnEliminarComponente = New System.Windows.Forms.ToolStripButton()
        Me.TabLogisticaZona = New System.Windows.Forms.TabPage()
        Me.lstZona = New System.Windows.Forms.ListView()
        Me.TabAreasAtencion = New System.Windows.Forms.TabPage()
        Me.ChkLstAreasAtencion = New System.Windows.Forms.CheckedListBox()
        Me.TabModificadores = New System.Windows.Forms.TabPage()
        Me.ChkLstModificadores = New System.Windows.Forms.CheckedListBox()
        Me.LblModificadoresAyuda = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnAddZona = New System.Windows.Forms.ToolStripButton()
        Me.btnModificarZona = New System.Windows.Forms.ToolStripButton()
        Me.btneliminarZona = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPropiedades.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.TabBasicos.SuspendLayout()
        Me.TabPrecios.SuspendLayout()
        Me.PanPrint.SuspendLayout()
        CType(Me.DtListas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabComentarios.SuspendLayout()
        Me.TabImagenes.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        CType(Me.pic_foto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabComponentes.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.TabLogisticaZona.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(843, 25)
        Me.ToolStrip.TabIndex = 226
        Me.ToolStrip.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(71, 22)
        Me.CmdSave.Text = "💾 Guardar "
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPropiedades)
        Me.TabControl1.Controls.Add(Me.TabBasicos)
        Me.TabControl1.Controls.Add(Me.TabPrecios)
        Me.TabControl1.Controls.Add(Me.TabComentarios)
        Me.TabControl1.Controls.Add(Me.TabImagenes)
        Me.TabControl1.Controls.Add(Me.TabComponentes)
        Me.TabControl1.Controls.Add(Me.TabLogisticaZona)
        Me.TabControl1.Controls.Add(Me.TabAreasAtencion)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 25)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(843, 461)
        Me.TabControl1.TabIndex = 227
        '
        'TabPropiedades
        '
        Me.TabPropiedades.BackColor = System.Drawing.Color.Transparent
        Me.TabPropiedades.Controls.Add(Me.LblSubCategoria)
        Me.TabPropiedades.Controls.Add(Me.TxtSubcategoria)
        Me.TabPropiedades.Controls.Add(Me.Label17)
        Me.TabPropiedades.Controls.Add(Me.LblTaxDescripcion)
        Me.TabPropiedades.Controls.Add(Me.TxtTax)
        Me.TabPropiedades.Controls.Add(Me.Label9)
        Me.TabPropiedades.Controls.Add(Me.LblModeloDescripcion)
        Me.TabPropiedades.Controls.Add(Me.TxtModelo)
        Me.TabPropiedades.Controls.Add(Me.LblMarcaDescripcion)
        Me.TabPropiedades.Controls.Add(Me.TxtMarca)
        Me.TabPropiedades.Controls.Add(Me.LblCategoriaDescripcion)
        Me.TabPropiedades.Controls.Add(Me.TxtCategoria)
        Me.TabPropiedades.Controls.Add(Me.ToolStrip4)
        Me.TabPropiedades.Controls.Add(Me.LblUmedidaDescripcion)
        Me.TabPropiedades.Controls.Add(Me.TxtUmedida)
        Me.TabPropiedades.Controls.Add(Me.LblTipoDescripcion)
        Me.TabPropiedades.Controls.Add(Me.TxtTipo)
        Me.TabPropiedades.Controls.Add(Me.ChkInvent)
        Me.TabPropiedades.Controls.Add(Me.Label3)
        Me.TabPropiedades.Controls.Add(Me.LblId)
        Me.TabPropiedades.Controls.Add(Me.Label8)
        Me.TabPropiedades.Controls.Add(Me.Label12)
        Me.TabPropiedades.Controls.Add(Me.TxtCodigo)
        Me.TabPropiedades.Controls.Add(Me.TxtEan)
        Me.TabPropiedades.Controls.Add(Me.Label10)
        Me.TabPropiedades.Controls.Add(Me.Label7)
        Me.TabPropiedades.Controls.Add(Me.Label1)
        Me.TabPropiedades.Controls.Add(Me.ChkEstado)
        Me.TabPropiedades.Controls.Add(Me.TxtDescripcion)
        Me.TabPropiedades.Controls.Add(Me.Label2)
        Me.TabPropiedades.Location = New System.Drawing.Point(4, 22)
        Me.TabPropiedades.Name = "TabPropiedades"
        Me.TabPropiedades.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPropiedades.Size = New System.Drawing.Size(835, 435)
        Me.TabPropiedades.TabIndex = 0
        Me.TabPropiedades.Text = "Datos del artículo"
        '
        'LblSubCategoria
        '
        Me.LblSubCategoria.Location = New System.Drawing.Point(241, 181)
        Me.LblSubCategoria.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblSubCategoria.Name = "LblSubCategoria"
        Me.LblSubCategoria.Size = New System.Drawing.Size(343, 20)
        Me.LblSubCategoria.TabIndex = 240
        Me.LblSubCategoria.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtSubcategoria
        '
        Me.TxtSubcategoria.Location = New System.Drawing.Point(129, 182)
        Me.TxtSubcategoria.Name = "TxtSubcategoria"
        Me.TxtSubcategoria.Size = New System.Drawing.Size(108, 20)
        Me.TxtSubcategoria.TabIndex = 6
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(9, 188)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(73, 13)
        Me.Label17.TabIndex = 239
        Me.Label17.Text = "SubCategoría"
        '
        'LblTaxDescripcion
        '
        Me.LblTaxDescripcion.Location = New System.Drawing.Point(241, 257)
        Me.LblTaxDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblTaxDescripcion.Name = "LblTaxDescripcion"
        Me.LblTaxDescripcion.Size = New System.Drawing.Size(343, 20)
        Me.LblTaxDescripcion.TabIndex = 237
        Me.LblTaxDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtTax
        '
        Me.TxtTax.Location = New System.Drawing.Point(129, 258)
        Me.TxtTax.Name = "TxtTax"
        Me.TxtTax.Size = New System.Drawing.Size(108, 20)
        Me.TxtTax.TabIndex = 9
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(7, 261)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(55, 13)
        Me.Label9.TabIndex = 236
        Me.Label9.Text = "Impuestos"
        '
        'LblModeloDescripcion
        '
        Me.LblModeloDescripcion.Location = New System.Drawing.Point(241, 231)
        Me.LblModeloDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblModeloDescripcion.Name = "LblModeloDescripcion"
        Me.LblModeloDescripcion.Size = New System.Drawing.Size(343, 20)
        Me.LblModeloDescripcion.TabIndex = 234
        Me.LblModeloDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtModelo
        '
        Me.TxtModelo.Location = New System.Drawing.Point(129, 232)
        Me.TxtModelo.Name = "TxtModelo"
        Me.TxtModelo.Size = New System.Drawing.Size(108, 20)
        Me.TxtModelo.TabIndex = 8
        '
        'LblMarcaDescripcion
        '
        Me.LblMarcaDescripcion.Location = New System.Drawing.Point(241, 206)
        Me.LblMarcaDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblMarcaDescripcion.Name = "LblMarcaDescripcion"
        Me.LblMarcaDescripcion.Size = New System.Drawing.Size(343, 20)
        Me.LblMarcaDescripcion.TabIndex = 232
        Me.LblMarcaDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtMarca
        '
        Me.TxtMarca.Location = New System.Drawing.Point(129, 207)
        Me.TxtMarca.Name = "TxtMarca"
        Me.TxtMarca.Size = New System.Drawing.Size(108, 20)
        Me.TxtMarca.TabIndex = 7
        '
        'LblCategoriaDescripcion
        '
        Me.LblCategoriaDescripcion.Location = New System.Drawing.Point(241, 155)
        Me.LblCategoriaDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblCategoriaDescripcion.Name = "LblCategoriaDescripcion"
        Me.LblCategoriaDescripcion.Size = New System.Drawing.Size(343, 20)
        Me.LblCategoriaDescripcion.TabIndex = 230
        Me.LblCategoriaDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtCategoria
        '
        Me.TxtCategoria.Location = New System.Drawing.Point(129, 156)
        Me.TxtCategoria.Name = "TxtCategoria"
        Me.TxtCategoria.Size = New System.Drawing.Size(108, 20)
        Me.TxtCategoria.TabIndex = 5
        '
        'ToolStrip4
        '
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnGenerate})
        Me.ToolStrip4.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolStrip4.Size = New System.Drawing.Size(829, 25)
        Me.ToolStrip4.TabIndex = 228
        Me.ToolStrip4.Text = "ToolStrip4"
        '
        'BtnGenerate
        '
        Me.BtnGenerate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnGenerate.Name = "BtnGenerate"
        Me.BtnGenerate.Size = New System.Drawing.Size(221, 22)
        Me.BtnGenerate.Text = "⚙ Generar un codigo automaticamente"
        '
        'LblUmedidaDescripcion
        '
        Me.LblUmedidaDescripcion.Location = New System.Drawing.Point(241, 129)
        Me.LblUmedidaDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblUmedidaDescripcion.Name = "LblUmedidaDescripcion"
        Me.LblUmedidaDescripcion.Size = New System.Drawing.Size(343, 20)
        Me.LblUmedidaDescripcion.TabIndex = 94
        Me.LblUmedidaDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtUmedida
        '
        Me.TxtUmedida.Location = New System.Drawing.Point(129, 130)
        Me.TxtUmedida.Name = "TxtUmedida"
        Me.TxtUmedida.Size = New System.Drawing.Size(108, 20)
        Me.TxtUmedida.TabIndex = 4
        '
        'LblTipoDescripcion
        '
        Me.LblTipoDescripcion.Location = New System.Drawing.Point(241, 101)
        Me.LblTipoDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblTipoDescripcion.Name = "LblTipoDescripcion"
        Me.LblTipoDescripcion.Size = New System.Drawing.Size(343, 20)
        Me.LblTipoDescripcion.TabIndex = 92
        Me.LblTipoDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtTipo
        '
        Me.TxtTipo.Location = New System.Drawing.Point(129, 101)
        Me.TxtTipo.Name = "TxtTipo"
        Me.TxtTipo.Size = New System.Drawing.Size(108, 20)
        Me.TxtTipo.TabIndex = 3
        '
        'ChkInvent
        '
        Me.ChkInvent.AutoSize = True
        Me.ChkInvent.Checked = True
        Me.ChkInvent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkInvent.Location = New System.Drawing.Point(126, 346)
        Me.ChkInvent.Margin = New System.Windows.Forms.Padding(4)
        Me.ChkInvent.Name = "ChkInvent"
        Me.ChkInvent.Size = New System.Drawing.Size(123, 17)
        Me.ChkInvent.TabIndex = 11
        Me.ChkInvent.Text = "Controlar inventario?"
        Me.ChkInvent.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(301, 46)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 13)
        Me.Label3.TabIndex = 78
        Me.Label3.Text = "EAN/Equival."
        '
        'LblId
        '
        Me.LblId.AutoSize = True
        Me.LblId.Location = New System.Drawing.Point(6, 49)
        Me.LblId.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(40, 13)
        Me.LblId.TabIndex = 76
        Me.LblId.Text = "Código"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 213)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 82
        Me.Label8.Text = "Marca"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(9, 235)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(42, 13)
        Me.Label12.TabIndex = 90
        Me.Label12.Text = "Modelo"
        '
        'TxtCodigo
        '
        Me.TxtCodigo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCodigo.Location = New System.Drawing.Point(129, 43)
        Me.TxtCodigo.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtCodigo.MaxLength = 20
        Me.TxtCodigo.Name = "TxtCodigo"
        Me.TxtCodigo.Size = New System.Drawing.Size(118, 20)
        Me.TxtCodigo.TabIndex = 0
        '
        'TxtEan
        '
        Me.TxtEan.Location = New System.Drawing.Point(380, 43)
        Me.TxtEan.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtEan.MaxLength = 30
        Me.TxtEan.Name = "TxtEan"
        Me.TxtEan.Size = New System.Drawing.Size(150, 20)
        Me.TxtEan.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 105)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(28, 13)
        Me.Label10.TabIndex = 87
        Me.Label10.Text = "Tipo"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(9, 162)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(54, 13)
        Me.Label7.TabIndex = 81
        Me.Label7.Text = "Categoría"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 78)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 73
        Me.Label1.Text = "Descripción"
        '
        'ChkEstado
        '
        Me.ChkEstado.AutoSize = True
        Me.ChkEstado.Checked = True
        Me.ChkEstado.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkEstado.Location = New System.Drawing.Point(126, 321)
        Me.ChkEstado.Margin = New System.Windows.Forms.Padding(4)
        Me.ChkEstado.Name = "ChkEstado"
        Me.ChkEstado.Size = New System.Drawing.Size(121, 17)
        Me.ChkEstado.TabIndex = 10
        Me.ChkEstado.Text = "Activar / Desactivar"
        Me.ChkEstado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkEstado.UseVisualStyleBackColor = True
        '
        'TxtDescripcion
        '
        Me.TxtDescripcion.Location = New System.Drawing.Point(129, 74)
        Me.TxtDescripcion.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDescripcion.MaxLength = 100
        Me.TxtDescripcion.Name = "TxtDescripcion"
        Me.TxtDescripcion.Size = New System.Drawing.Size(404, 20)
        Me.TxtDescripcion.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 134)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(50, 13)
        Me.Label2.TabIndex = 74
        Me.Label2.Text = "UM base"
        '
        'TabBasicos
        '
        Me.TabBasicos.Controls.Add(Me.LblEntradaDescripcion)
        Me.TabBasicos.Controls.Add(Me.Txtentrada)
        Me.TabBasicos.Controls.Add(Me.Label16)
        Me.TabBasicos.Controls.Add(Me.Label13)
        Me.TabBasicos.Controls.Add(Me.Txtlargo)
        Me.TabBasicos.Controls.Add(Me.Label5)
        Me.TabBasicos.Controls.Add(Me.TxtAncho)
        Me.TabBasicos.Controls.Add(Me.Label4)
        Me.TabBasicos.Controls.Add(Me.TxtAlto)
        Me.TabBasicos.Controls.Add(Me.Label14)
        Me.TabBasicos.Controls.Add(Me.TxtPeso)
        Me.TabBasicos.Controls.Add(Me.Label11)
        Me.TabBasicos.Controls.Add(Me.TxtVolumen)
        Me.TabBasicos.Controls.Add(Me.ChkPOS)
        Me.TabBasicos.Controls.Add(Me.TxtComis)
        Me.TabBasicos.Controls.Add(Me.Label6)
        Me.TabBasicos.Location = New System.Drawing.Point(4, 22)
        Me.TabBasicos.Name = "TabBasicos"
        Me.TabBasicos.Padding = New System.Windows.Forms.Padding(3)
        Me.TabBasicos.Size = New System.Drawing.Size(835, 435)
        Me.TabBasicos.TabIndex = 5
        Me.TabBasicos.Text = "Datos adicionales"
        Me.TabBasicos.UseVisualStyleBackColor = True
        '
        'LblEntradaDescripcion
        '
        Me.LblEntradaDescripcion.Location = New System.Drawing.Point(313, 96)
        Me.LblEntradaDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblEntradaDescripcion.Name = "LblEntradaDescripcion"
        Me.LblEntradaDescripcion.Size = New System.Drawing.Size(343, 20)
        Me.LblEntradaDescripcion.TabIndex = 130
        Me.LblEntradaDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Txtentrada
        '
        Me.Txtentrada.Location = New System.Drawing.Point(131, 97)
        Me.Txtentrada.Name = "Txtentrada"
        Me.Txtentrada.Size = New System.Drawing.Size(175, 20)
        Me.Txtentrada.TabIndex = 1
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(9, 100)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(85, 13)
        Me.Label16.TabIndex = 129
        Me.Label16.Text = "Valor de entrada"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(9, 200)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(34, 13)
        Me.Label13.TabIndex = 125
        Me.Label13.Text = "Largo"
        '
        'Txtlargo
        '
        Me.Txtlargo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txtlargo.Location = New System.Drawing.Point(131, 192)
        Me.Txtlargo.Margin = New System.Windows.Forms.Padding(4)
        Me.Txtlargo.MaxLength = 30
        Me.Txtlargo.Name = "Txtlargo"
        Me.Txtlargo.Size = New System.Drawing.Size(175, 26)
        Me.Txtlargo.TabIndex = 4
        Me.Txtlargo.Text = "0"
        Me.Txtlargo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 166)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 13)
        Me.Label5.TabIndex = 123
        Me.Label5.Text = "Ancho"
        '
        'TxtAncho
        '
        Me.TxtAncho.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtAncho.Location = New System.Drawing.Point(131, 158)
        Me.TxtAncho.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtAncho.MaxLength = 30
        Me.TxtAncho.Name = "TxtAncho"
        Me.TxtAncho.Size = New System.Drawing.Size(175, 26)
        Me.TxtAncho.TabIndex = 3
        Me.TxtAncho.Text = "0"
        Me.TxtAncho.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 132)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(25, 13)
        Me.Label4.TabIndex = 121
        Me.Label4.Text = "Alto"
        '
        'TxtAlto
        '
        Me.TxtAlto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtAlto.Location = New System.Drawing.Point(131, 124)
        Me.TxtAlto.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtAlto.MaxLength = 30
        Me.TxtAlto.Name = "TxtAlto"
        Me.TxtAlto.Size = New System.Drawing.Size(175, 26)
        Me.TxtAlto.TabIndex = 2
        Me.TxtAlto.Text = "0"
        Me.TxtAlto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(9, 265)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(31, 13)
        Me.Label14.TabIndex = 119
        Me.Label14.Text = "Peso"
        '
        'TxtPeso
        '
        Me.TxtPeso.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPeso.Location = New System.Drawing.Point(131, 257)
        Me.TxtPeso.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtPeso.MaxLength = 30
        Me.TxtPeso.Name = "TxtPeso"
        Me.TxtPeso.Size = New System.Drawing.Size(175, 26)
        Me.TxtPeso.TabIndex = 6
        Me.TxtPeso.Text = "0"
        Me.TxtPeso.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(9, 231)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(48, 13)
        Me.Label11.TabIndex = 117
        Me.Label11.Text = "Volumen"
        '
        'TxtVolumen
        '
        Me.TxtVolumen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtVolumen.Location = New System.Drawing.Point(131, 223)
        Me.TxtVolumen.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtVolumen.MaxLength = 30
        Me.TxtVolumen.Name = "TxtVolumen"
        Me.TxtVolumen.Size = New System.Drawing.Size(175, 26)
        Me.TxtVolumen.TabIndex = 5
        Me.TxtVolumen.Text = "0"
        Me.TxtVolumen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ChkPOS
        '
        Me.ChkPOS.AutoSize = True
        Me.ChkPOS.Location = New System.Drawing.Point(131, 313)
        Me.ChkPOS.Margin = New System.Windows.Forms.Padding(4)
        Me.ChkPOS.Name = "ChkPOS"
        Me.ChkPOS.Size = New System.Drawing.Size(137, 17)
        Me.ChkPOS.TabIndex = 7
        Me.ChkPOS.Text = "Mostrar en lista de POS"
        Me.ChkPOS.UseVisualStyleBackColor = True
        '
        'TxtComis
        '
        Me.TxtComis.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtComis.Location = New System.Drawing.Point(130, 26)
        Me.TxtComis.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtComis.MaxLength = 20
        Me.TxtComis.Name = "TxtComis"
        Me.TxtComis.Size = New System.Drawing.Size(175, 26)
        Me.TxtComis.TabIndex = 0
        Me.TxtComis.Text = "00.00"
        Me.TxtComis.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 34)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(86, 13)
        Me.Label6.TabIndex = 111
        Me.Label6.Text = "Comisión base %"
        '
        'TabPrecios
        '
        Me.TabPrecios.BackColor = System.Drawing.Color.Transparent
        Me.TabPrecios.Controls.Add(Me.PanPrint)
        Me.TabPrecios.Location = New System.Drawing.Point(4, 22)
        Me.TabPrecios.Name = "TabPrecios"
        Me.TabPrecios.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPrecios.Size = New System.Drawing.Size(835, 435)
        Me.TabPrecios.TabIndex = 1
        Me.TabPrecios.Text = "Precios"
        '
        'PanPrint
        '
        Me.PanPrint.Controls.Add(Me.DtListas)
        Me.PanPrint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanPrint.Location = New System.Drawing.Point(3, 3)
        Me.PanPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.PanPrint.Name = "PanPrint"
        Me.PanPrint.Padding = New System.Windows.Forms.Padding(4)
        Me.PanPrint.Size = New System.Drawing.Size(829, 429)
        Me.PanPrint.TabIndex = 99
        Me.PanPrint.TabStop = False
        Me.PanPrint.Text = "Listas de precios"
        '
        'DtListas
        '
        Me.DtListas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DtListas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Id, Me.Descripcion, Me.X})
        Me.DtListas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DtListas.Location = New System.Drawing.Point(4, 17)
        Me.DtListas.Name = "DtListas"
        Me.DtListas.RowTemplate.Height = 24
        Me.DtListas.Size = New System.Drawing.Size(821, 408)
        Me.DtListas.TabIndex = 0
        '
        'Id
        '
        Me.Id.FillWeight = 50.0!
        Me.Id.HeaderText = "Id"
        Me.Id.Name = "Id"
        Me.Id.ReadOnly = True
        Me.Id.Width = 50
        '
        'Descripcion
        '
        Me.Descripcion.FillWeight = 400.0!
        Me.Descripcion.HeaderText = "Descripción"
        Me.Descripcion.Name = "Descripcion"
        Me.Descripcion.ReadOnly = True
        Me.Descripcion.Width = 400
        '
        'X
        '
        Me.X.FillWeight = 30.0!
        Me.X.HeaderText = "X"
        Me.X.Name = "X"
        Me.X.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.X.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.X.Width = 30
        '
        'TabComentarios
        '
        Me.TabComentarios.Controls.Add(Me.TxtComentarios)
        Me.TabComentarios.Location = New System.Drawing.Point(4, 22)
        Me.TabComentarios.Name = "TabComentarios"
        Me.TabComentarios.Padding = New System.Windows.Forms.Padding(3)
        Me.TabComentarios.Size = New System.Drawing.Size(835, 435)
        Me.TabComentarios.TabIndex = 2
        Me.TabComentarios.Text = "Comentarios"
        Me.TabComentarios.UseVisualStyleBackColor = True
        '
        'TxtComentarios
        '
        Me.TxtComentarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtComentarios.Location = New System.Drawing.Point(3, 3)
        Me.TxtComentarios.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtComentarios.Multiline = True
        Me.TxtComentarios.Name = "TxtComentarios"
        Me.TxtComentarios.Size = New System.Drawing.Size(829, 429)
        Me.TxtComentarios.TabIndex = 13
        '
        'TabImagenes
        '
        Me.TabImagenes.BackColor = System.Drawing.Color.Transparent
        Me.TabImagenes.Controls.Add(Me.ToolStrip3)
        Me.TabImagenes.Controls.Add(Me.pic_foto)
        Me.TabImagenes.Location = New System.Drawing.Point(4, 22)
        Me.TabImagenes.Name = "TabImagenes"
        Me.TabImagenes.Padding = New System.Windows.Forms.Padding(3)
        Me.TabImagenes.Size = New System.Drawing.Size(835, 435)
        Me.TabImagenes.TabIndex = 3
        Me.TabImagenes.Text = "Imagen"
        '
        'ToolStrip3
        '
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAddImagen, Me.btnDeleteImagen})
        Me.ToolStrip3.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(829, 25)
        Me.ToolStrip3.TabIndex = 229
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'btnAddImagen
        '
        Me.btnAddImagen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAddImagen.Name = "btnAddImagen"
        Me.btnAddImagen.Size = New System.Drawing.Size(151, 22)
        Me.btnAddImagen.Text = "➕ Agregar material a zona"
        '
        'btnDeleteImagen
        '
        Me.btnDeleteImagen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDeleteImagen.Name = "btnDeleteImagen"
        Me.btnDeleteImagen.Size = New System.Drawing.Size(99, 22)
        Me.btnDeleteImagen.Text = "🗑️ Eliminar Zona"
        '
        'pic_foto
        '
        Me.pic_foto.BackgroundImage = CType(resources.GetObject("pic_foto.BackgroundImage"), System.Drawing.Image)
        Me.pic_foto.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pic_foto.InitialImage = CType(resources.GetObject("pic_foto.InitialImage"), System.Drawing.Image)
        Me.pic_foto.Location = New System.Drawing.Point(139, 71)
        Me.pic_foto.Margin = New System.Windows.Forms.Padding(4)
        Me.pic_foto.Name = "pic_foto"
        Me.pic_foto.Size = New System.Drawing.Size(342, 321)
        Me.pic_foto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_foto.TabIndex = 100
        Me.pic_foto.TabStop = False
        '
        'TabComponentes
        '
        Me.TabComponentes.Controls.Add(Me.LstDetalle)
        Me.TabComponentes.Controls.Add(Me.ToolStrip2)
        Me.TabComponentes.Location = New System.Drawing.Point(4, 22)
        Me.TabComponentes.Name = "TabComponentes"
        Me.TabComponentes.Padding = New System.Windows.Forms.Padding(3)
        Me.TabComponentes.Size = New System.Drawing.Size(835, 435)
        Me.TabComponentes.TabIndex = 4
        Me.TabComponentes.Text = "Componentes"
        Me.TabComponentes.UseVisualStyleBackColor = True
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(3, 28)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(829, 404)
        Me.LstDetalle.TabIndex = 229
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'ToolStrip2
        '
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAddComponente, Me.btnEditarComponente, Me.btnEliminarComponente})
        Me.ToolStrip2.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(829, 25)
        Me.ToolStrip2.TabIndex = 228
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'btnAddComponente
        '
        Me.btnAddComponente.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAddComponente.Name = "btnAddComponente"
        Me.btnAddComponente.Size = New System.Drawing.Size(151, 22)
        Me.btnAddComponente.Text = "➕ Agregar material a zona"
        '
        'btnEditarComponente
        '
        Me.btnEditarComponente.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnEditarComponente.Name = "btnEditarComponente"
        Me.btnEditarComponente.Size = New System.Drawing.Size(105, 22)
        Me.btnEditarComponente.Text = "✏ Modificar zona"
        '
        'btnEliminarComponente
        '
        Me.btnEliminarComponente.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnEliminarComponente.Name = "btnEliminarComponente"
        Me.btnEliminarComponente.Size = New System.Drawing.Size(99, 22)
        Me.btnEliminarComponente.Text = "🗑️ Eliminar Zona"
        '
        'TabLogisticaZona
        '
        Me.TabLogisticaZona.Controls.Add(Me.lstZona)
        Me.TabLogisticaZona.Controls.Add(Me.ToolStrip1)
        Me.TabLogisticaZona.Location = New System.Drawing.Point(4, 22)
        Me.TabLogisticaZona.Name = "TabLogisticaZona"
        Me.TabLogisticaZona.Padding = New System.Windows.Forms.Padding(3)
        Me.TabLogisticaZona.Size = New System.Drawing.Size(835, 435)
        Me.TabLogisticaZona.TabIndex = 6
        Me.TabLogisticaZona.Text = "Información Logística"
        Me.TabLogisticaZona.UseVisualStyleBackColor = True
        '
        'lstZona
        '
        Me.lstZona.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstZona.HideSelection = False
        Me.lstZona.Location = New System.Drawing.Point(3, 28)
        Me.lstZona.Name = "lstZona"
        Me.lstZona.Size = New System.Drawing.Size(829, 404)
        Me.lstZona.TabIndex = 228
        Me.lstZona.UseCompatibleStateImageBehavior = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAddZona, Me.btnModificarZona, Me.btneliminarZona})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(829, 25)
        Me.ToolStrip1.TabIndex = 227
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnAddZona
        '
        Me.btnAddZona.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAddZona.Name = "btnAddZona"
        Me.btnAddZona.Size = New System.Drawing.Size(151, 22)
        Me.btnAddZona.Text = "➕ Agregar material a zona"
        '
        'btnModificarZona
        '
        Me.btnModificarZona.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnModificarZona.Name = "btnModificarZona"
        Me.btnModificarZona.Size = New System.Drawing.Size(105, 22)
        Me.btnModificarZona.Text = "✏ Modificar zona"
        '
        'btneliminarZona
        '
        Me.btneliminarZona.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btneliminarZona.Name = "btneliminarZona"
        Me.btneliminarZona.Size = New System.Drawing.Size(99, 22)
        Me.btneliminarZona.Text = "🗑️ Eliminar Zona"
        '
        'Articulo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(843, 486)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ToolStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Articulo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Artículo"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPropiedades.ResumeLayout(False)
        Me.TabPropiedades.PerformLayout()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.TabBasicos.ResumeLayout(False)
        Me.TabBasicos.PerformLayout()
        Me.TabPrecios.ResumeLayout(False)
        Me.PanPrint.ResumeLayout(False)
        CType(Me.DtListas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabComentarios.ResumeLayout(False)
        Me.TabComentarios.PerformLayout()
        Me.TabImagenes.ResumeLayout(False)
        Me.TabImagenes.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        CType(Me.pic_foto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabComponentes.ResumeLayout(False)
        Me.TabComponentes.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.TabLogisticaZona.ResumeLayout(False)
        Me.TabLogisticaZona.PerformLayout()
        '
        'TabAreasAtencion
        '
        Me.TabAreasAtencion.Controls.Add(Me.ChkLstAreasAtencion)
        Me.TabAreasAtencion.Location = New System.Drawing.Point(4, 22)
        Me.TabAreasAtencion.Name = "TabAreasAtencion"
        Me.TabAreasAtencion.Padding = New System.Windows.Forms.Padding(3)
        Me.TabAreasAtencion.Size = New System.Drawing.Size(835, 435)
        Me.TabAreasAtencion.TabIndex = 7
        Me.TabAreasAtencion.Text = "Áreas de Atención"
        Me.TabAreasAtencion.UseVisualStyleBackColor = True
        '
        'ChkLstAreasAtencion
        '
        Me.ChkLstAreasAtencion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkLstAreasAtencion.FormattingEnabled = True
        Me.ChkLstAreasAtencion.Location = New System.Drawing.Point(3, 3)
        Me.ChkLstAreasAtencion.Name = "ChkLstAreasAtencion"
        Me.ChkLstAreasAtencion.Size = New System.Drawing.Size(829, 429)
        Me.ChkLstAreasAtencion.TabIndex = 0
        Me.ChkLstAreasAtencion.CheckOnClick = True
        Me.ChkLstAreasAtencion.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TabAreasAtencion.ResumeLayout(False)
        '
        'TabModificadores
        '
        Me.TabModificadores.Controls.Add(Me.ChkLstModificadores)
        Me.TabModificadores.Controls.Add(Me.LblModificadoresAyuda)
        Me.TabModificadores.Location = New System.Drawing.Point(4, 22)
        Me.TabModificadores.Name = "TabModificadores"
        Me.TabModificadores.Padding = New System.Windows.Forms.Padding(3)
        Me.TabModificadores.Size = New System.Drawing.Size(835, 435)
        Me.TabModificadores.TabIndex = 8
        Me.TabModificadores.Text = "Modificadores"
        Me.TabModificadores.UseVisualStyleBackColor = True
        '
        'LblModificadoresAyuda
        '
        Me.LblModificadoresAyuda.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblModificadoresAyuda.Height = 44
        Me.LblModificadoresAyuda.Location = New System.Drawing.Point(3, 3)
        Me.LblModificadoresAyuda.Name = "LblModificadoresAyuda"
        Me.LblModificadoresAyuda.Padding = New System.Windows.Forms.Padding(4, 6, 4, 6)
        Me.LblModificadoresAyuda.TabIndex = 1
        Me.LblModificadoresAyuda.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.LblModificadoresAyuda.ForeColor = System.Drawing.Color.FromArgb(107, 118, 132)
        '
        'ChkLstModificadores
        '
        Me.ChkLstModificadores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkLstModificadores.FormattingEnabled = True
        Me.ChkLstModificadores.Location = New System.Drawing.Point(3, 47)
        Me.ChkLstModificadores.Name = "ChkLstModificadores"
        Me.ChkLstModificadores.Size = New System.Drawing.Size(829, 385)
        Me.ChkLstModificadores.TabIndex = 0
        Me.ChkLstModificadores.CheckOnClick = True
        Me.ChkLstModificadores.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TabControl1.Controls.Add(Me.TabModificadores)
        Me.TabModificadores.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPropiedades As TabPage
    Friend WithEvents ChkInvent As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents LblId As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents TxtCodigo As TextBox
    Friend WithEvents TxtEan As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ChkEstado As CheckBox
    Friend WithEvents TxtDescripcion As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TabPrecios As TabPage
    Friend WithEvents TabComentarios As TabPage
    Friend WithEvents TxtComentarios As TextBox
    Friend WithEvents TabImagenes As TabPage
    Friend WithEvents pic_foto As PictureBox
    Friend WithEvents TabComponentes As TabPage
    Friend WithEvents PanPrint As GroupBox
    Friend WithEvents DtListas As DataGridView
    Friend WithEvents Id As DataGridViewTextBoxColumn
    Friend WithEvents Descripcion As DataGridViewTextBoxColumn
    Friend WithEvents X As DataGridViewCheckBoxColumn
    Friend WithEvents TabBasicos As TabPage
    Friend WithEvents TabLogisticaZona As TabPage
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents btnAddZona As ToolStripButton
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents btnAddComponente As ToolStripButton
    Friend WithEvents btnEditarComponente As ToolStripButton
    Friend WithEvents btnEliminarComponente As ToolStripButton
    Friend WithEvents lstZona As ListView
    Friend WithEvents btnModificarZona As ToolStripButton
    Friend WithEvents btneliminarZona As ToolStripButton
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents ToolStrip3 As ToolStrip
    Friend WithEvents btnAddImagen As ToolStripButton
    Friend WithEvents btnDeleteImagen As ToolStripButton
    Friend WithEvents Label13 As Label
    Friend WithEvents Txtlargo As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtAncho As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtAlto As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents TxtPeso As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents TxtVolumen As TextBox
    Friend WithEvents ChkPOS As CheckBox
    Friend WithEvents TxtComis As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtTipo As TextBox
    Friend WithEvents LblTipoDescripcion As Label
    Friend WithEvents LblUmedidaDescripcion As Label
    Friend WithEvents TxtUmedida As TextBox
    Friend WithEvents ToolStrip4 As ToolStrip
    Friend WithEvents BtnGenerate As ToolStripButton
    Friend WithEvents LblCategoriaDescripcion As Label
    Friend WithEvents TxtCategoria As TextBox
    Friend WithEvents LblMarcaDescripcion As Label
    Friend WithEvents TxtMarca As TextBox
    Friend WithEvents LblModeloDescripcion As Label
    Friend WithEvents TxtModelo As TextBox
    Friend WithEvents LblEntradaDescripcion As Label
    Friend WithEvents Txtentrada As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents LblTaxDescripcion As Label
    Friend WithEvents TxtTax As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents LblSubCategoria As Label
    Friend WithEvents TxtSubcategoria As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents TabAreasAtencion As TabPage
    Friend WithEvents ChkLstAreasAtencion As CheckedListBox
    Friend WithEvents TabModificadores As TabPage
    Friend WithEvents ChkLstModificadores As CheckedListBox
    Friend WithEvents LblModificadoresAyuda As Label
End Class
