<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DocList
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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(DocList))
        TxtArticuloInv = New Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem()
        mnuSunat = New Qios.DevSuite.Components.QContextMenu(components)
        mnuRegenerar = New Qios.DevSuite.Components.QMenuItem(components)
        QMenuItem5 = New Qios.DevSuite.Components.QMenuItem(components)
        mnuGuiar = New Qios.DevSuite.Components.QMenuItem(components)
        mnuNCredito = New Qios.DevSuite.Components.QMenuItem(components)
        mnuncAnulacion = New Qios.DevSuite.Components.QMenuItem(components)
        mnuncdevolucion = New Qios.DevSuite.Components.QMenuItem(components)
        mnunamano = New Qios.DevSuite.Components.QMenuItem(components)
        QMenuItem3 = New Qios.DevSuite.Components.QMenuItem(components)
        mnuCompromete = New Qios.DevSuite.Components.QMenuItem(components)
        mnuDescompromete = New Qios.DevSuite.Components.QMenuItem(components)
        QMenuItem1 = New Qios.DevSuite.Components.QMenuItem(components)
        mnuLiquidacion = New Qios.DevSuite.Components.QMenuItem(components)
        QMenuItem4 = New Qios.DevSuite.Components.QMenuItem(components)
        mnuenviar = New Qios.DevSuite.Components.QMenuItem(components)
        QMenuItem6 = New Qios.DevSuite.Components.QMenuItem(components)
        mnuanular = New Qios.DevSuite.Components.QMenuItem(components)
        QMenuItem2 = New Qios.DevSuite.Components.QMenuItem(components)
        mnuRemake = New Qios.DevSuite.Components.QMenuItem(components)
        ToolStrip = New System.Windows.Forms.ToolStrip()
        btnNuevo = New ToolStripButton()
        ToolStripSeparator1 = New ToolStripSeparator()
        dtModo = New ToolStripComboBox()
        ToolStripSeparator2 = New ToolStripSeparator()
        btnBuscar = New ToolStripButton()
        btnExcel = New ToolStripButton()
        panTool = New Panel()
        Panel2 = New Panel()
        Panel3 = New Panel()
        optPedidos = New RadioButton()
        optGuias = New RadioButton()
        optComprobantes = New RadioButton()
        OptCobrar = New RadioButton()
        optvouchers = New RadioButton()
        Dttipo = New ComboBox()
        TxtIdDocumento = New TextBox()
        TxtCom = New TextBox()
        TxtIdSerie = New TextBox()
        TxtCliente = New TextBox()
        Label7 = New Label()
        Label6 = New Label()
        Label5 = New Label()
        Label8 = New Label()
        Label4 = New Label()
        Label3 = New Label()
        TxtDesde = New DateTimePicker()
        Label2 = New Label()
        TxtHasta = New DateTimePicker()
        Label1 = New Label()
        LstDetalle = New ListView()
        ToolStrip.SuspendLayout()
        panTool.SuspendLayout()
        Panel2.SuspendLayout()
        Panel3.SuspendLayout()
        SuspendLayout()
        ' 
        ' TxtArticuloInv
        ' 
        CType(TxtArticuloInv.Configuration, Qios.DevSuite.Components.QContentPartConfiguration).AlignmentHorizontal = Qios.DevSuite.Components.QPartAlignment.Centered
        CType(TxtArticuloInv.Configuration.ControlConfiguration, Qios.DevSuite.Components.QContentPartConfiguration).StretchHorizontal = True
        CType(TxtArticuloInv.Configuration, Qios.DevSuite.Components.QContentPartConfiguration).StretchHorizontal = True
        TxtArticuloInv.ControlSize = New Size(400, 26)
        TxtArticuloInv.Icon = CType(resources.GetObject("TxtArticuloInv.Icon"), System.Drawing.Icon)
        TxtArticuloInv.InputBox.CueText = "Código de árticulo"
        TxtArticuloInv.InputBox.Location = New Point(213, 35)
        TxtArticuloInv.InputBox.MaxLength = 255
        TxtArticuloInv.InputBox.Name = ""
        TxtArticuloInv.InputBox.Size = New Size(400, 22)
        TxtArticuloInv.InputBox.TabIndex = 7
        TxtArticuloInv.Title = ""
        TxtArticuloInv.ToolTipText = "[Control + B] Para seleccionar un árticulo"
        ' 
        ' mnuSunat
        ' 
        mnuSunat.MenuItems.AddRange(New Qios.DevSuite.Components.QMenuItem() {mnuRegenerar, QMenuItem5, mnuGuiar, mnuNCredito, QMenuItem3, mnuCompromete, mnuDescompromete, QMenuItem1, mnuLiquidacion, QMenuItem4, mnuenviar, QMenuItem6, mnuanular, QMenuItem2, mnuRemake})
        ' 
        ' mnuRegenerar
        ' 
        mnuRegenerar.DisabledIcon = CType(resources.GetObject("mnuRegenerar.DisabledIcon"), System.Drawing.Icon)
        mnuRegenerar.Icon = CType(resources.GetObject("mnuRegenerar.Icon"), System.Drawing.Icon)
        mnuRegenerar.Title = "Imprimir en PDF"
        ' 
        ' QMenuItem5
        ' 
        QMenuItem5.IsSeparator = True
        ' 
        ' mnuGuiar
        ' 
        mnuGuiar.Icon = CType(resources.GetObject("mnuGuiar.Icon"), System.Drawing.Icon)
        mnuGuiar.Title = "Guiar pedido"
        ' 
        ' mnuNCredito
        ' 
        mnuNCredito.MenuItems.AddRange(New Qios.DevSuite.Components.QMenuItem() {mnuncAnulacion, mnuncdevolucion, mnunamano})
        mnuNCredito.Title = "Nota de crédito"
        ' 
        ' mnuncAnulacion
        ' 
        mnuncAnulacion.Title = "Anulación con nota de crédito"
        ' 
        ' mnuncdevolucion
        ' 
        mnuncdevolucion.Title = "Devolución con Nota de crédito"
        ' 
        ' mnunamano
        ' 
        mnunamano.Title = "Nota de crédito manual"
        ' 
        ' QMenuItem3
        ' 
        QMenuItem3.IsSeparator = True
        ' 
        ' mnuCompromete
        ' 
        mnuCompromete.Icon = CType(resources.GetObject("mnuCompromete.Icon"), System.Drawing.Icon)
        mnuCompromete.Title = "Comprometer Stock"
        ' 
        ' mnuDescompromete
        ' 
        mnuDescompromete.Icon = CType(resources.GetObject("mnuDescompromete.Icon"), System.Drawing.Icon)
        mnuDescompromete.Title = "Descomprometer stock"
        ' 
        ' QMenuItem1
        ' 
        QMenuItem1.IsSeparator = True
        ' 
        ' mnuLiquidacion
        ' 
        mnuLiquidacion.Icon = CType(resources.GetObject("mnuLiquidacion.Icon"), System.Drawing.Icon)
        mnuLiquidacion.Title = "Unir pedidos"
        ' 
        ' QMenuItem4
        ' 
        QMenuItem4.IsSeparator = True
        ' 
        ' mnuenviar
        ' 
        mnuenviar.Icon = CType(resources.GetObject("mnuenviar.Icon"), System.Drawing.Icon)
        mnuenviar.Title = "Enviar documento por correo"
        ' 
        ' QMenuItem6
        ' 
        QMenuItem6.IsSeparator = True
        ' 
        ' mnuanular
        ' 
        mnuanular.Icon = CType(resources.GetObject("mnuanular.Icon"), System.Drawing.Icon)
        mnuanular.Title = "Anular documento"
        ' 
        ' QMenuItem2
        ' 
        QMenuItem2.IsSeparator = True
        ' 
        ' mnuRemake
        ' 
        CType(mnuRemake, Qios.DevSuite.Components.QCommand).ItemName = "XMLRegenera"
        mnuRemake.Title = "Rehacer documento XML"
        mnuRemake.Visible = False
        ' 
        ' ToolStrip
        ' 
        ToolStrip.ImageScalingSize = New Size(20, 20)
        ToolStrip.Items.AddRange(New ToolStripItem() {btnNuevo, ToolStripSeparator1, dtModo, ToolStripSeparator2, btnBuscar, btnExcel})
        ToolStrip.Location = New Point(0, 0)
        ToolStrip.Name = "ToolStrip"
        ToolStrip.Size = New Size(1153, 31)
        ToolStrip.TabIndex = 17
        ToolStrip.Text = "ToolStrip"
        ' 
        ' btnNuevo
        ' 
        btnNuevo.DisplayStyle = ToolStripItemDisplayStyle.Text
        btnNuevo.Name = "btnNuevo"
        btnNuevo.Size = New Size(29, 36)
        btnNuevo.Text = "➕ New"
        ' 
        ' ToolStripSeparator1
        ' 
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New Size(6, 31)
        ' 
        ' dtModo
        ' 
        dtModo.DropDownStyle = ComboBoxStyle.DropDownList
        dtModo.Items.AddRange(New Object() {"Resumen", "Detalle"})
        dtModo.Name = "dtModo"
        dtModo.Size = New Size(200, 31)
        ' 
        ' ToolStripSeparator2
        ' 
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New Size(6, 31)
        ' 
        ' btnBuscar
        ' 
        btnBuscar.DisplayStyle = ToolStripItemDisplayStyle.Text
        btnBuscar.Name = "btnBuscar"
        btnBuscar.Size = New Size(29, 36)
        btnBuscar.Text = "🔍 Open"
        ' 
        ' btnExcel
        ' 
        btnExcel.DisplayStyle = ToolStripItemDisplayStyle.Text
        btnExcel.Name = "btnExcel"
        btnExcel.Size = New Size(29, 36)
        btnExcel.Text = "📗 Excel"
        ' 
        ' panTool
        ' 
        panTool.Controls.Add(Panel2)
        panTool.Controls.Add(Dttipo)
        panTool.Controls.Add(TxtIdDocumento)
        panTool.Controls.Add(TxtCom)
        panTool.Controls.Add(TxtIdSerie)
        panTool.Controls.Add(TxtCliente)
        panTool.Controls.Add(Label7)
        panTool.Controls.Add(Label6)
        panTool.Controls.Add(Label5)
        panTool.Controls.Add(Label8)
        panTool.Controls.Add(Label4)
        panTool.Controls.Add(Label3)
        panTool.Controls.Add(TxtDesde)
        panTool.Controls.Add(Label2)
        panTool.Controls.Add(TxtHasta)
        panTool.Controls.Add(Label1)
        panTool.Dock = DockStyle.Top
        panTool.Location = New Point(0, 31)
        panTool.Name = "panTool"
        panTool.Size = New Size(1153, 102)
        panTool.TabIndex = 18
        ' 
        ' Panel2
        ' 
        Panel2.Controls.Add(Panel3)
        Panel2.Dock = DockStyle.Right
        Panel2.Location = New Point(702, 0)
        Panel2.Name = "Panel2"
        Panel2.Size = New Size(451, 102)
        Panel2.TabIndex = 53
        ' 
        ' Panel3
        ' 
        Panel3.Controls.Add(optPedidos)
        Panel3.Controls.Add(optGuias)
        Panel3.Controls.Add(optComprobantes)
        Panel3.Controls.Add(OptCobrar)
        Panel3.Controls.Add(optvouchers)
        Panel3.Dock = DockStyle.Top
        Panel3.Location = New Point(0, 0)
        Panel3.Name = "Panel3"
        Panel3.Size = New Size(451, 38)
        Panel3.TabIndex = 63
        ' 
        ' optPedidos
        ' 
        optPedidos.Appearance = Appearance.Button
        optPedidos.BackColor = Color.WhiteSmoke
        optPedidos.Checked = True
        optPedidos.Dock = DockStyle.Right
        optPedidos.FlatAppearance.BorderSize = 0
        optPedidos.FlatStyle = FlatStyle.Flat
        optPedidos.Font = New Font("Segoe UI", 12F, FontStyle.Bold, GraphicsUnit.World)
        optPedidos.ForeColor = SystemColors.ActiveCaptionText
        optPedidos.Location = New Point(1, 0)
        optPedidos.Margin = New Padding(4)
        optPedidos.Name = "optPedidos"
        optPedidos.Size = New Size(90, 38)
        optPedidos.TabIndex = 19
        optPedidos.TabStop = True
        optPedidos.Text = "Pedidos"
        optPedidos.UseVisualStyleBackColor = False
        ' 
        ' optGuias
        ' 
        optGuias.Appearance = Appearance.Button
        optGuias.BackColor = Color.WhiteSmoke
        optGuias.Dock = DockStyle.Right
        optGuias.FlatAppearance.BorderSize = 0
        optGuias.FlatStyle = FlatStyle.Flat
        optGuias.Font = New Font("Segoe UI", 12F, FontStyle.Bold, GraphicsUnit.World)
        optGuias.ForeColor = SystemColors.ActiveCaptionText
        optGuias.Location = New Point(91, 0)
        optGuias.Margin = New Padding(4)
        optGuias.Name = "optGuias"
        optGuias.Size = New Size(90, 38)
        optGuias.TabIndex = 18
        optGuias.Text = "Guias"
        optGuias.UseVisualStyleBackColor = False
        ' 
        ' optComprobantes
        ' 
        optComprobantes.Appearance = Appearance.Button
        optComprobantes.BackColor = Color.WhiteSmoke
        optComprobantes.Dock = DockStyle.Right
        optComprobantes.FlatAppearance.BorderSize = 0
        optComprobantes.FlatStyle = FlatStyle.Flat
        optComprobantes.Font = New Font("Segoe UI", 12F, FontStyle.Bold, GraphicsUnit.World)
        optComprobantes.ForeColor = SystemColors.ActiveCaptionText
        optComprobantes.Location = New Point(181, 0)
        optComprobantes.Margin = New Padding(4)
        optComprobantes.Name = "optComprobantes"
        optComprobantes.Size = New Size(90, 38)
        optComprobantes.TabIndex = 2
        optComprobantes.Text = "Facturas"
        optComprobantes.UseVisualStyleBackColor = False
        ' 
        ' OptCobrar
        ' 
        OptCobrar.Appearance = Appearance.Button
        OptCobrar.BackColor = Color.WhiteSmoke
        OptCobrar.Dock = DockStyle.Right
        OptCobrar.FlatAppearance.BorderSize = 0
        OptCobrar.FlatStyle = FlatStyle.Flat
        OptCobrar.Font = New Font("Segoe UI", 12F, FontStyle.Bold, GraphicsUnit.World)
        OptCobrar.ForeColor = SystemColors.ActiveCaptionText
        OptCobrar.Location = New Point(271, 0)
        OptCobrar.Margin = New Padding(4)
        OptCobrar.Name = "OptCobrar"
        OptCobrar.Size = New Size(90, 38)
        OptCobrar.TabIndex = 1
        OptCobrar.Text = "Cuentas"
        OptCobrar.UseVisualStyleBackColor = False
        ' 
        ' optvouchers
        ' 
        optvouchers.Appearance = Appearance.Button
        optvouchers.BackColor = Color.WhiteSmoke
        optvouchers.Checked = True
        optvouchers.Dock = DockStyle.Right
        optvouchers.FlatAppearance.BorderSize = 0
        optvouchers.FlatStyle = FlatStyle.Flat
        optvouchers.Font = New Font("Segoe UI", 12F, FontStyle.Bold, GraphicsUnit.World)
        optvouchers.ForeColor = SystemColors.ActiveCaptionText
        optvouchers.Location = New Point(361, 0)
        optvouchers.Margin = New Padding(4)
        optvouchers.Name = "optvouchers"
        optvouchers.Size = New Size(90, 38)
        optvouchers.TabIndex = 0
        optvouchers.TabStop = True
        optvouchers.Text = "Voucher"
        optvouchers.UseVisualStyleBackColor = False
        ' 
        ' Dttipo
        ' 
        Dttipo.DropDownStyle = ComboBoxStyle.DropDownList
        Dttipo.FormattingEnabled = True
        Dttipo.Location = New Point(70, 72)
        Dttipo.Name = "Dttipo"
        Dttipo.Size = New Size(336, 24)
        Dttipo.TabIndex = 51
        ' 
        ' TxtIdDocumento
        ' 
        TxtIdDocumento.Location = New Point(257, 49)
        TxtIdDocumento.Name = "TxtIdDocumento"
        TxtIdDocumento.Size = New Size(439, 22)
        TxtIdDocumento.TabIndex = 50
        ' 
        ' TxtCom
        ' 
        TxtCom.Location = New Point(257, 26)
        TxtCom.Name = "TxtCom"
        TxtCom.Size = New Size(439, 22)
        TxtCom.TabIndex = 49
        ' 
        ' TxtIdSerie
        ' 
        TxtIdSerie.Location = New Point(70, 49)
        TxtIdSerie.Name = "TxtIdSerie"
        TxtIdSerie.Size = New Size(92, 22)
        TxtIdSerie.TabIndex = 48
        ' 
        ' TxtCliente
        ' 
        TxtCliente.Location = New Point(257, 3)
        TxtCliente.Name = "TxtCliente"
        TxtCliente.Size = New Size(439, 22)
        TxtCliente.TabIndex = 47
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Location = New Point(163, 29)
        Label7.Name = "Label7"
        Label7.Size = New Size(87, 17)
        Label7.TabIndex = 13
        Label7.Text = "Comentarios"
        ' 
        ' Label6
        ' 
        Label6.AutoSize = True
        Label6.Location = New Point(163, 52)
        Label6.Name = "Label6"
        Label6.Size = New Size(80, 17)
        Label6.TabIndex = 11
        Label6.Text = "Documento"
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Location = New Point(163, 6)
        Label5.Name = "Label5"
        Label5.Size = New Size(88, 17)
        Label5.TabIndex = 9
        Label5.Text = "Nom. Cliente"
        ' 
        ' Label8
        ' 
        Label8.AutoSize = True
        Label8.Location = New Point(11, 52)
        Label8.Name = "Label8"
        Label8.Size = New Size(41, 17)
        Label8.TabIndex = 8
        Label8.Text = "Serie"
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(11, 52)
        Label4.Name = "Label4"
        Label4.Size = New Size(41, 17)
        Label4.TabIndex = 8
        Label4.Text = "Serie"
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(10, 75)
        Label3.Name = "Label3"
        Label3.Size = New Size(54, 17)
        Label3.TabIndex = 7
        Label3.Text = "T. Doc."
        ' 
        ' TxtDesde
        ' 
        TxtDesde.Format = DateTimePickerFormat.[Short]
        TxtDesde.Location = New Point(71, 3)
        TxtDesde.Name = "TxtDesde"
        TxtDesde.Size = New Size(91, 22)
        TxtDesde.TabIndex = 0
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(9, 31)
        Label2.Name = "Label2"
        Label2.Size = New Size(45, 17)
        Label2.TabIndex = 6
        Label2.Text = "Hasta"
        ' 
        ' TxtHasta
        ' 
        TxtHasta.Format = DateTimePickerFormat.[Short]
        TxtHasta.Location = New Point(71, 26)
        TxtHasta.Name = "TxtHasta"
        TxtHasta.Size = New Size(91, 22)
        TxtHasta.TabIndex = 1
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(9, 8)
        Label1.Name = "Label1"
        Label1.Size = New Size(49, 17)
        Label1.TabIndex = 5
        Label1.Text = "Desde"
        ' 
        ' LstDetalle
        ' 
        LstDetalle.HideSelection = False
        LstDetalle.Location = New Point(50, 161)
        LstDetalle.Name = "LstDetalle"
        LstDetalle.Size = New Size(1023, 484)
        LstDetalle.TabIndex = 19
        LstDetalle.UseCompatibleStateImageBehavior = False
        ' 
        ' DocList
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New Size(1153, 644)
        Controls.Add(LstDetalle)
        Controls.Add(panTool)
        Controls.Add(ToolStrip)
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        KeyPreview = True
        Name = "DocList"
        StartPosition = FormStartPosition.CenterParent
        Text = "Registro de ventas"
        WindowState = FormWindowState.Maximized
        ToolStrip.ResumeLayout(False)
        ToolStrip.PerformLayout()
        panTool.ResumeLayout(False)
        panTool.PerformLayout()
        Panel2.ResumeLayout(False)
        Panel3.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents TxtArticuloInv As Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem
    Friend WithEvents mnuSunat As Qios.DevSuite.Components.QContextMenu
    Friend WithEvents mnuCompromete As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuDescompromete As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem1 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuLiquidacion As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuRegenerar As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem3 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuanular As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem4 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuenviar As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem5 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuGuiar As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem6 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem2 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuRemake As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuNCredito As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuncAnulacion As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuncdevolucion As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnunamano As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNuevo As ToolStripButton
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents panTool As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents optPedidos As RadioButton
    Friend WithEvents optGuias As RadioButton
    Friend WithEvents optComprobantes As RadioButton
    Friend WithEvents OptCobrar As RadioButton
    Friend WithEvents optvouchers As RadioButton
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
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents dtModo As ToolStripComboBox
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
End Class
