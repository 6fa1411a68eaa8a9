<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistrodeVentas
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegistrodeVentas))
        Me.panTool = New System.Windows.Forms.Panel()
        Me.Dttipo = New System.Windows.Forms.ComboBox()
        Me.TxtIdDocumento = New System.Windows.Forms.TextBox()
        Me.TxtCom = New System.Windows.Forms.TextBox()
        Me.TxtIdSerie = New System.Windows.Forms.TextBox()
        Me.TxtCliente = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnNuevo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.dtModo = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.btnPrint = New System.Windows.Forms.ToolStripButton()
        Me.btnPdfExportar = New System.Windows.Forms.ToolStripButton()
        Me.btnmail = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnanular = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFactura = New Qios.DevSuite.Components.QContextMenu(Me.components)
        Me.mnuVerPDF = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuVerXmlCpe = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem7 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuNCredito = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuncAnulacion = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuncdevolucion = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnunamano = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuNDebito = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem1 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnumail = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem6 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuanular = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuAnularReemitir = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem2 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuXmlFactura = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuRsumensunat = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuCuentasxcobrar = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblMarneto = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.LblPorc = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.LblRedondeo = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.LblTotal = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.LblIgv = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.LblVV = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.panTool.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panTool
        '
        Me.panTool.Controls.Add(Me.Dttipo)
        Me.panTool.Controls.Add(Me.TxtIdDocumento)
        Me.panTool.Controls.Add(Me.TxtCom)
        Me.panTool.Controls.Add(Me.TxtIdSerie)
        Me.panTool.Controls.Add(Me.TxtCliente)
        Me.panTool.Controls.Add(Me.Label7)
        Me.panTool.Controls.Add(Me.Label6)
        Me.panTool.Controls.Add(Me.Label5)
        Me.panTool.Controls.Add(Me.Label8)
        Me.panTool.Controls.Add(Me.Label4)
        Me.panTool.Controls.Add(Me.Label3)
        Me.panTool.Controls.Add(Me.TxtDesde)
        Me.panTool.Controls.Add(Me.Label2)
        Me.panTool.Controls.Add(Me.TxtHasta)
        Me.panTool.Controls.Add(Me.Label1)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 25)
        Me.panTool.Margin = New System.Windows.Forms.Padding(2)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(1211, 93)
        Me.panTool.TabIndex = 21
        '
        'Dttipo
        '
        Me.Dttipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Dttipo.FormattingEnabled = True
        Me.Dttipo.Location = New System.Drawing.Point(215, 6)
        Me.Dttipo.Margin = New System.Windows.Forms.Padding(2)
        Me.Dttipo.Name = "Dttipo"
        Me.Dttipo.Size = New System.Drawing.Size(330, 21)
        Me.Dttipo.TabIndex = 51
        '
        'TxtIdDocumento
        '
        Me.TxtIdDocumento.Location = New System.Drawing.Point(215, 64)
        Me.TxtIdDocumento.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdDocumento.Name = "TxtIdDocumento"
        Me.TxtIdDocumento.Size = New System.Drawing.Size(330, 20)
        Me.TxtIdDocumento.TabIndex = 50
        '
        'TxtCom
        '
        Me.TxtCom.Location = New System.Drawing.Point(215, 46)
        Me.TxtCom.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCom.Name = "TxtCom"
        Me.TxtCom.Size = New System.Drawing.Size(330, 20)
        Me.TxtCom.TabIndex = 49
        '
        'TxtIdSerie
        '
        Me.TxtIdSerie.Location = New System.Drawing.Point(52, 66)
        Me.TxtIdSerie.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdSerie.Name = "TxtIdSerie"
        Me.TxtIdSerie.Size = New System.Drawing.Size(89, 20)
        Me.TxtIdSerie.TabIndex = 48
        '
        'TxtCliente
        '
        Me.TxtCliente.Location = New System.Drawing.Point(215, 27)
        Me.TxtCliente.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCliente.Name = "TxtCliente"
        Me.TxtCliente.Size = New System.Drawing.Size(330, 20)
        Me.TxtCliente.TabIndex = 47
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(145, 48)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(65, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Comentarios"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(145, 67)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Documento"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(145, 29)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Nom. Cliente"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 67)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Serie"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 67)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Serie"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(112, 9)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(99, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Tipo de documento"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(53, 27)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(88, 20)
        Me.TxtDesde.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 50)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Hasta"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(53, 46)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(88, 20)
        Me.TxtHasta.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 31)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Desde"
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.ToolStripSeparator1, Me.dtModo, Me.ToolStripSeparator2, Me.btnBuscar, Me.btnExcel, Me.btnPrint, Me.btnPdfExportar, Me.btnmail, Me.ToolStripSeparator5, Me.btnanular, Me.ToolStripSeparator3})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1211, 25)
        Me.ToolStrip.TabIndex = 20
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnNuevo
        '
        Me.btnNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNuevo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(61, 22)
        Me.btnNuevo.Text = "➕ Nuevo"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'dtModo
        '
        Me.dtModo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtModo.Items.AddRange(New Object() {"Resumen", "Detalle", "Comisiones", "Venta mensual"})
        Me.dtModo.Name = "dtModo"
        Me.dtModo.Size = New System.Drawing.Size(151, 25)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(61, 22)
        Me.btnBuscar.Text = "🔍 Buscar"
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Enabled = False
        Me.btnExcel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(52, 22)
        Me.btnExcel.Text = "📗 Excel"
        '
        'btnPrint
        '
        Me.btnPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPrint.Enabled = False
        Me.btnPrint.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(72, 22)
        Me.btnPrint.Text = "🖨 Imprimir"
        '
        'btnPdfExportar
        '
        Me.btnPdfExportar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPdfExportar.Enabled = False
        Me.btnPdfExportar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnPdfExportar.Name = "btnPdfExportar"
        Me.btnPdfExportar.Size = New System.Drawing.Size(47, 22)
        Me.btnPdfExportar.Text = "📄 PDF"
        '
        'btnmail
        '
        Me.btnmail.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnmail.Enabled = False
        Me.btnmail.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnmail.Name = "btnmail"
        Me.btnmail.Size = New System.Drawing.Size(62, 22)
        Me.btnmail.Text = "✉ Correo"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'btnanular
        '
        Me.btnanular.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnanular.Enabled = False
        Me.btnanular.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnanular.Name = "btnanular"
        Me.btnanular.Size = New System.Drawing.Size(61, 22)
        Me.btnanular.Text = "✖ Anular"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'mnuFactura
        '
        Me.mnuFactura.MenuItems.AddRange(New Qios.DevSuite.Components.QMenuItem() {Me.mnuVerPDF, Me.mnuVerXmlCpe, Me.QMenuItem7, Me.mnuNCredito, Me.mnuNDebito, Me.QMenuItem1, Me.mnumail, Me.QMenuItem6, Me.mnuanular, Me.mnuAnularReemitir, Me.QMenuItem2, Me.mnuXmlFactura, Me.mnuRsumensunat, Me.mnuCuentasxcobrar})
        Me.mnuFactura.AddListener(Me.LstDetalle)
        '
        'mnuVerPDF
        '
        Me.mnuVerPDF.DisabledIcon = CType(resources.GetObject("mnuVerPDF.DisabledIcon"), System.Drawing.Icon)
        Me.mnuVerPDF.Icon = CType(resources.GetObject("mnuVerPDF.Icon"), System.Drawing.Icon)
        Me.mnuVerPDF.Title = "Comprobante en PDF"
        '
        'QMenuItem7
        '
        Me.QMenuItem7.IsSeparator = True
        '
        'mnuNCredito
        '
        Me.mnuNCredito.Icon = CType(resources.GetObject("mnuNCredito.Icon"), System.Drawing.Icon)
        Me.mnuNCredito.MenuItems.AddRange(New Qios.DevSuite.Components.QMenuItem() {Me.mnuncAnulacion, Me.mnuncdevolucion, Me.mnunamano})
        Me.mnuNCredito.Title = "Nota de crédito"
        '
        'mnuncAnulacion
        '
        Me.mnuncAnulacion.Icon = CType(resources.GetObject("mnuncAnulacion.Icon"), System.Drawing.Icon)
        Me.mnuncAnulacion.Title = "Anulación con nota de crédito"
        '
        'mnuncdevolucion
        '
        Me.mnuncdevolucion.Icon = CType(resources.GetObject("mnuncdevolucion.Icon"), System.Drawing.Icon)
        Me.mnuncdevolucion.Title = "Devolución con Nota de crédito"
        '
        'mnunamano
        '
        Me.mnunamano.Icon = CType(resources.GetObject("mnunamano.Icon"), System.Drawing.Icon)
        Me.mnunamano.Title = "Nota de crédito manual"
        '
        'mnuNDebito
        '
        Me.mnuNDebito.Icon = CType(resources.GetObject("mnuNDebito.Icon"), System.Drawing.Icon)
        Me.mnuNDebito.Title = "Nota de débito"
        '
        'QMenuItem1
        '
        Me.QMenuItem1.IsSeparator = True
        '
        'mnumail
        '
        Me.mnumail.Icon = CType(resources.GetObject("mnumail.Icon"), System.Drawing.Icon)
        Me.mnumail.Title = "Enviar documento por correo"
        '
        'QMenuItem6
        '
        Me.QMenuItem6.IsSeparator = True
        '
        'mnuanular
        '
        Me.mnuanular.Icon = CType(resources.GetObject("mnuanular.Icon"), System.Drawing.Icon)
        Me.mnuanular.Title = "Anular documento"
        '
        'mnuAnularReemitir
        '
        CType(Me.mnuAnularReemitir, Qios.DevSuite.Components.QCommand).ItemName = "AnularReemitir"
        Me.mnuAnularReemitir.Title = "Anular y reemitir (poner en cero)"
        '
        'QMenuItem2
        '
        Me.QMenuItem2.IsSeparator = True
        '
        'mnuXmlFactura
        '
        Me.mnuXmlFactura.Icon = CType(resources.GetObject("mnuXmlFactura.Icon"), System.Drawing.Icon)
        CType(Me.mnuXmlFactura, Qios.DevSuite.Components.QCommand).ItemName = "XMLRegenera"
        Me.mnuXmlFactura.Title = "Rehacer documento XML"
        '
        'mnuVerXmlCpe
        '
        CType(Me.mnuVerXmlCpe, Qios.DevSuite.Components.QCommand).ItemName = "itmverxmlcpe"
        Me.mnuVerXmlCpe.Title = "Ver XML y CDR"
        '
        'mnuRsumensunat
        '
        CType(Me.mnuRsumensunat, Qios.DevSuite.Components.QCommand).ItemName = "itmresumen"
        Me.mnuRsumensunat.Title = "Generar resumen"
        '
        'mnuCuentasxcobrar
        '
        Me.mnuCuentasxcobrar.Icon = CType(resources.GetObject("mnuCuentasxcobrar.Icon"), System.Drawing.Icon)
        CType(Me.mnuCuentasxcobrar, Qios.DevSuite.Components.QCommand).ItemName = "CargarCXC"
        Me.mnuCuentasxcobrar.Title = "Cargar en las cuentas x cobrar"
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(17, 145)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(528, 262)
        Me.LstDetalle.TabIndex = 25
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LblMarneto)
        Me.Panel1.Controls.Add(Me.Label17)
        Me.Panel1.Controls.Add(Me.LblPorc)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.LblRedondeo)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.LblTotal)
        Me.Panel1.Controls.Add(Me.Label13)
        Me.Panel1.Controls.Add(Me.LblIgv)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.LblVV)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(1005, 118)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(206, 427)
        Me.Panel1.TabIndex = 24
        '
        'LblMarneto
        '
        Me.LblMarneto.Location = New System.Drawing.Point(81, 118)
        Me.LblMarneto.Name = "LblMarneto"
        Me.LblMarneto.Size = New System.Drawing.Size(113, 13)
        Me.LblMarneto.TabIndex = 16
        Me.LblMarneto.Text = "0.00"
        Me.LblMarneto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(13, 118)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(69, 13)
        Me.Label17.TabIndex = 15
        Me.Label17.Text = "Margen Neto"
        '
        'LblPorc
        '
        Me.LblPorc.Location = New System.Drawing.Point(81, 136)
        Me.LblPorc.Name = "LblPorc"
        Me.LblPorc.Size = New System.Drawing.Size(113, 13)
        Me.LblPorc.TabIndex = 12
        Me.LblPorc.Text = "0.00"
        Me.LblPorc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(13, 136)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(48, 13)
        Me.Label15.TabIndex = 11
        Me.Label15.Text = "% Factor"
        '
        'LblRedondeo
        '
        Me.LblRedondeo.Location = New System.Drawing.Point(81, 92)
        Me.LblRedondeo.Name = "LblRedondeo"
        Me.LblRedondeo.Size = New System.Drawing.Size(113, 13)
        Me.LblRedondeo.TabIndex = 10
        Me.LblRedondeo.Text = "0.00"
        Me.LblRedondeo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(13, 92)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(57, 13)
        Me.Label14.TabIndex = 9
        Me.Label14.Text = "Redondeo"
        '
        'LblTotal
        '
        Me.LblTotal.Location = New System.Drawing.Point(81, 51)
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Size = New System.Drawing.Size(113, 13)
        Me.LblTotal.TabIndex = 8
        Me.LblTotal.Text = "0.00"
        Me.LblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(13, 51)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(31, 13)
        Me.Label13.TabIndex = 7
        Me.Label13.Text = "Total"
        '
        'LblIgv
        '
        Me.LblIgv.Location = New System.Drawing.Point(81, 38)
        Me.LblIgv.Name = "LblIgv"
        Me.LblIgv.Size = New System.Drawing.Size(113, 13)
        Me.LblIgv.TabIndex = 6
        Me.LblIgv.Text = "0.00"
        Me.LblIgv.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(13, 38)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(55, 13)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Impuestos"
        '
        'LblVV
        '
        Me.LblVV.Location = New System.Drawing.Point(81, 25)
        Me.LblVV.Name = "LblVV"
        Me.LblVV.Size = New System.Drawing.Size(113, 13)
        Me.LblVV.TabIndex = 2
        Me.LblVV.Text = "0.00"
        Me.LblVV.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(13, 25)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Valor Venta"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(0, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(59, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Resumen"
        '
        'RegistrodeVentas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1211, 545)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "RegistrodeVentas"
        Me.Text = "Registro de ventas"
        Me.panTool.ResumeLayout(False)
        Me.panTool.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents panTool As Panel
    Friend WithEvents Dttipo As ComboBox
    Friend WithEvents TxtIdDocumento As TextBox
    Friend WithEvents TxtCom As TextBox
    Friend WithEvents TxtIdSerie As TextBox
    Friend WithEvents TxtCliente As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnNuevo As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents mnuFactura As Qios.DevSuite.Components.QContextMenu
    Friend WithEvents mnuVerPDF As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuVerXmlCpe As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuNCredito As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuncAnulacion As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuncdevolucion As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnunamano As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem1 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnumail As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem6 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuanular As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuAnularReemitir As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem2 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuXmlFactura As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents btnPdfExportar As ToolStripButton
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents btnanular As ToolStripButton
    Friend WithEvents QMenuItem7 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents dtModo As ToolStripComboBox
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnmail As ToolStripButton
    Friend WithEvents mnuNDebito As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents mnuCuentasxcobrar As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuRsumensunat As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LblMarneto As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents LblPorc As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents LblTotal As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents LblIgv As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents LblVV As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents LblRedondeo As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents btnPrint As ToolStripButton
End Class
