<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistrodePedidos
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panTool = New System.Windows.Forms.Panel()
        Me.TxtIdDocumento = New System.Windows.Forms.TextBox()
        Me.TxtCom = New System.Windows.Forms.TextBox()
        Me.TxtIdSerie = New System.Windows.Forms.TextBox()
        Me.TxtCliente = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnNuevo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.dtModo = New System.Windows.Forms.ToolStripComboBox()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnFacturar = New System.Windows.Forms.ToolStripButton()
        Me.btnGuiar = New System.Windows.Forms.ToolStripButton()
        Me.btnFlujo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnStockComprometido = New System.Windows.Forms.ToolStripButton()
        Me.btnCargaMasiva = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnanular = New System.Windows.Forms.ToolStripButton()
        Me.mnuPedido = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuEditar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPDF = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFlujo = New System.Windows.Forms.ToolStripMenuItem()
        Me.SepPedido1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCompromete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDescompromete = New System.Windows.Forms.ToolStripMenuItem()
        Me.SepPedido2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFacturar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGuiar = New System.Windows.Forms.ToolStripMenuItem()
        Me.SepPedido3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuanular = New System.Windows.Forms.ToolStripMenuItem()
        Me.panTool.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.mnuPedido.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.ContextMenuStrip = Me.mnuPedido
        Me.LstDetalle.FullRowSelect = True
        Me.LstDetalle.GridLines = True
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 95)
        Me.LstDetalle.MultiSelect = False
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(1094, 409)
        Me.LstDetalle.TabIndex = 25
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        Me.LstDetalle.View = System.Windows.Forms.View.Details
        '
        'panTool
        '
        Me.panTool.Controls.Add(Me.TxtIdDocumento)
        Me.panTool.Controls.Add(Me.TxtCom)
        Me.panTool.Controls.Add(Me.TxtIdSerie)
        Me.panTool.Controls.Add(Me.TxtCliente)
        Me.panTool.Controls.Add(Me.Label7)
        Me.panTool.Controls.Add(Me.Label6)
        Me.panTool.Controls.Add(Me.Label5)
        Me.panTool.Controls.Add(Me.Label4)
        Me.panTool.Controls.Add(Me.TxtDesde)
        Me.panTool.Controls.Add(Me.Label2)
        Me.panTool.Controls.Add(Me.TxtHasta)
        Me.panTool.Controls.Add(Me.Label1)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 25)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(1094, 70)
        Me.panTool.TabIndex = 24
        '
        'TxtIdDocumento
        '
        Me.TxtIdDocumento.Location = New System.Drawing.Point(217, 42)
        Me.TxtIdDocumento.Name = "TxtIdDocumento"
        Me.TxtIdDocumento.Size = New System.Drawing.Size(330, 20)
        Me.TxtIdDocumento.TabIndex = 50
        '
        'TxtCom
        '
        Me.TxtCom.Location = New System.Drawing.Point(217, 24)
        Me.TxtCom.Name = "TxtCom"
        Me.TxtCom.Size = New System.Drawing.Size(330, 20)
        Me.TxtCom.TabIndex = 49
        '
        'TxtIdSerie
        '
        Me.TxtIdSerie.Location = New System.Drawing.Point(52, 42)
        Me.TxtIdSerie.Name = "TxtIdSerie"
        Me.TxtIdSerie.Size = New System.Drawing.Size(89, 20)
        Me.TxtIdSerie.TabIndex = 48
        '
        'TxtCliente
        '
        Me.TxtCliente.Location = New System.Drawing.Point(217, 5)
        Me.TxtCliente.Name = "TxtCliente"
        Me.TxtCliente.Size = New System.Drawing.Size(330, 20)
        Me.TxtCliente.TabIndex = 47
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(146, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Comentarios"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(146, 45)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Pedido"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(146, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Nom. Cliente"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Serie"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(53, 5)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(88, 20)
        Me.TxtDesde.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Hasta"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(53, 24)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(88, 20)
        Me.TxtHasta.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Desde"
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.ToolStripSeparator1, Me.dtModo, Me.btnBuscar, Me.ToolStripSeparator2, Me.btnExcel, Me.ToolStripSeparator3, Me.btnFacturar, Me.btnGuiar, Me.btnFlujo, Me.ToolStripSeparator4, Me.btnStockComprometido, Me.btnCargaMasiva, Me.ToolStripSeparator5, Me.btnanular})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1094, 25)
        Me.ToolStrip.TabIndex = 23
        '
        'btnNuevo
        '
        Me.btnNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Text = "➕ Nuevo"
        '
        'dtModo
        '
        Me.dtModo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtModo.Items.AddRange(New Object() {"Pendientes", "Todos"})
        Me.dtModo.Name = "dtModo"
        Me.dtModo.Size = New System.Drawing.Size(121, 25)
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Text = "🔍 Buscar"
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Enabled = False
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Text = "📗 Excel"
        '
        'btnFacturar
        '
        Me.btnFacturar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnFacturar.Enabled = False
        Me.btnFacturar.Name = "btnFacturar"
        Me.btnFacturar.Text = "🧾 Emitir comprobante"
        '
        'btnGuiar
        '
        Me.btnGuiar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnGuiar.Enabled = False
        Me.btnGuiar.Name = "btnGuiar"
        Me.btnGuiar.Text = "🚚 Emitir guía"
        '
        'btnFlujo
        '
        Me.btnFlujo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnFlujo.Enabled = False
        Me.btnFlujo.Name = "btnFlujo"
        Me.btnFlujo.Text = "🔗 Ver flujo"
        '
        'btnStockComprometido
        '
        Me.btnStockComprometido.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnStockComprometido.Name = "btnStockComprometido"
        Me.btnStockComprometido.Text = "🔒 Stock comprometido"
        '
        'btnCargaMasiva
        '
        Me.btnCargaMasiva.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCargaMasiva.Name = "btnCargaMasiva"
        Me.btnCargaMasiva.Text = "📥 Carga masiva"
        '
        'btnanular
        '
        Me.btnanular.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnanular.Enabled = False
        Me.btnanular.Name = "btnanular"
        Me.btnanular.Text = "✖ Anular"
        '
        'mnuPedido
        '
        Me.mnuPedido.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mnuPedido.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditar, Me.mnuPDF, Me.mnuFlujo, Me.SepPedido1, Me.mnuCompromete, Me.mnuDescompromete, Me.SepPedido2, Me.mnuFacturar, Me.mnuGuiar, Me.SepPedido3, Me.mnuanular})
        Me.mnuPedido.Name = "mnuPedido"
        '
        'mnuEditar
        '
        Me.mnuEditar.Name = "mnuEditar"
        Me.mnuEditar.Text = "Abrir pedido"
        '
        'mnuPDF
        '
        Me.mnuPDF.Name = "mnuPDF"
        Me.mnuPDF.Text = "Imprimir en PDF"
        '
        'mnuFlujo
        '
        Me.mnuFlujo.Name = "mnuFlujo"
        Me.mnuFlujo.Text = "Ver flujo del pedido"
        '
        'mnuCompromete
        '
        Me.mnuCompromete.Name = "mnuCompromete"
        Me.mnuCompromete.Text = "Reservar stock"
        '
        'mnuDescompromete
        '
        Me.mnuDescompromete.Name = "mnuDescompromete"
        Me.mnuDescompromete.Text = "Liberar stock"
        '
        'mnuFacturar
        '
        Me.mnuFacturar.Name = "mnuFacturar"
        Me.mnuFacturar.Text = "Emitir comprobante"
        '
        'mnuGuiar
        '
        Me.mnuGuiar.Name = "mnuGuiar"
        Me.mnuGuiar.Text = "Emitir guía"
        '
        'mnuanular
        '
        Me.mnuanular.Name = "mnuanular"
        Me.mnuanular.Text = "Anular pedido"
        '
        'RegistrodePedidos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1094, 504)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip)
        Me.KeyPreview = True
        Me.Name = "RegistrodePedidos"
        Me.Text = "Registro de pedidos"
        Me.panTool.ResumeLayout(False)
        Me.panTool.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.mnuPedido.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LstDetalle As ListView
    Friend WithEvents panTool As Panel
    Friend WithEvents TxtIdDocumento As TextBox
    Friend WithEvents TxtCom As TextBox
    Friend WithEvents TxtIdSerie As TextBox
    Friend WithEvents TxtCliente As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnNuevo As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents dtModo As ToolStripComboBox
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents btnFacturar As ToolStripButton
    Friend WithEvents btnGuiar As ToolStripButton
    Friend WithEvents btnFlujo As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents btnStockComprometido As ToolStripButton
    Friend WithEvents btnCargaMasiva As ToolStripButton
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents btnanular As ToolStripButton
    Friend WithEvents mnuPedido As ContextMenuStrip
    Friend WithEvents mnuEditar As ToolStripMenuItem
    Friend WithEvents mnuPDF As ToolStripMenuItem
    Friend WithEvents mnuFlujo As ToolStripMenuItem
    Friend WithEvents SepPedido1 As ToolStripSeparator
    Friend WithEvents mnuCompromete As ToolStripMenuItem
    Friend WithEvents mnuDescompromete As ToolStripMenuItem
    Friend WithEvents SepPedido2 As ToolStripSeparator
    Friend WithEvents mnuFacturar As ToolStripMenuItem
    Friend WithEvents mnuGuiar As ToolStripMenuItem
    Friend WithEvents SepPedido3 As ToolStripSeparator
    Friend WithEvents mnuanular As ToolStripMenuItem
End Class
