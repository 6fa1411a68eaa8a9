<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Registrodecuentasporcobrar
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Registrodecuentasporcobrar))
        Me.panTool = New System.Windows.Forms.Panel()
        Me.TxtIdDocumento = New System.Windows.Forms.TextBox()
        Me.TxtIdSerie = New System.Windows.Forms.TextBox()
        Me.TxtCliente = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnAbono = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.dtModo = New System.Windows.Forms.ToolStripComboBox()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.btnPdfExportar = New System.Windows.Forms.ToolStripButton()
        Me.btnSend = New System.Windows.Forms.ToolStripButton()
        Me.mnuCobrar = New Qios.DevSuite.Components.QContextMenu(Me.components)
        Me.mnuVerPDF = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem5 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuRapido = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnucuenta = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem1 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuDesbloquea = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblTotal = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panTool.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panTool
        '
        Me.panTool.Controls.Add(Me.TxtIdDocumento)
        Me.panTool.Controls.Add(Me.TxtIdSerie)
        Me.panTool.Controls.Add(Me.TxtCliente)
        Me.panTool.Controls.Add(Me.Label6)
        Me.panTool.Controls.Add(Me.Label5)
        Me.panTool.Controls.Add(Me.Label8)
        Me.panTool.Controls.Add(Me.Label2)
        Me.panTool.Controls.Add(Me.TxtHasta)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 27)
        Me.panTool.Margin = New System.Windows.Forms.Padding(2)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(980, 54)
        Me.panTool.TabIndex = 24
        '
        'TxtIdDocumento
        '
        Me.TxtIdDocumento.Location = New System.Drawing.Point(238, 24)
        Me.TxtIdDocumento.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdDocumento.Name = "TxtIdDocumento"
        Me.TxtIdDocumento.Size = New System.Drawing.Size(330, 20)
        Me.TxtIdDocumento.TabIndex = 50
        '
        'TxtIdSerie
        '
        Me.TxtIdSerie.Location = New System.Drawing.Point(76, 26)
        Me.TxtIdSerie.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdSerie.Name = "TxtIdSerie"
        Me.TxtIdSerie.Size = New System.Drawing.Size(88, 20)
        Me.TxtIdSerie.TabIndex = 48
        '
        'TxtCliente
        '
        Me.TxtCliente.Location = New System.Drawing.Point(238, 5)
        Me.TxtCliente.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCliente.Name = "TxtCliente"
        Me.TxtCliente.Size = New System.Drawing.Size(330, 20)
        Me.TxtCliente.TabIndex = 47
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(168, 26)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Documento"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(168, 7)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Nom. Cliente"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 28)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Serie"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 11)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Vencimiento"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(76, 7)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(88, 20)
        Me.TxtHasta.TabIndex = 1
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAbono, Me.ToolStripSeparator1, Me.dtModo, Me.btnBuscar, Me.ToolStripSeparator2, Me.btnExcel, Me.btnPdfExportar, Me.btnSend})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(980, 27)
        Me.ToolStrip.TabIndex = 23
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnAbono
        '
        Me.btnAbono.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAbono.Name = "btnAbono"
        Me.btnAbono.Size = New System.Drawing.Size(24, 36)
        Me.btnAbono.Text = "💳 Abono"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'dtModo
        '
        Me.dtModo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtModo.Items.AddRange(New Object() {"Pendientes a una fecha", "Todos los pendientes", "Todos [Pendientes y cacelados]", "Resumen por cliente", "Reconstrucción de saldos"})
        Me.dtModo.Name = "dtModo"
        Me.dtModo.Size = New System.Drawing.Size(151, 27)
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(24, 36)
        Me.btnBuscar.Text = "🔍 Buscar"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Enabled = False
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(24, 36)
        Me.btnExcel.Text = "📗 Excel"
        '
        'btnPdfExportar
        '
        Me.btnPdfExportar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPdfExportar.Enabled = False
        Me.btnPdfExportar.Name = "btnPdfExportar"
        Me.btnPdfExportar.Size = New System.Drawing.Size(24, 36)
        Me.btnPdfExportar.Text = "📄 Ver PDF"
        '
        'btnSend
        '
        Me.btnSend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSend.Enabled = False
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(24, 36)
        Me.btnSend.Text = "✉ Enviar masivo"
        '
        'mnuCobrar
        '
        Me.mnuCobrar.MenuItems.AddRange(New Qios.DevSuite.Components.QMenuItem() {Me.mnuVerPDF, Me.QMenuItem5, Me.mnuRapido, Me.mnucuenta, Me.QMenuItem1, Me.mnuDesbloquea})
        Me.mnuCobrar.AddListener(Me.LstDetalle)
        '
        'mnuVerPDF
        '
        Me.mnuVerPDF.DisabledIcon = CType(resources.GetObject("mnuVerPDF.DisabledIcon"), System.Drawing.Icon)
        Me.mnuVerPDF.Icon = CType(resources.GetObject("mnuVerPDF.Icon"), System.Drawing.Icon)
        Me.mnuVerPDF.Title = "Estado de cuenta en PDF"
        '
        'QMenuItem5
        '
        Me.QMenuItem5.IsSeparator = True
        '
        'mnuRapido
        '
        Me.mnuRapido.Icon = CType(resources.GetObject("mnuRapido.Icon"), System.Drawing.Icon)
        Me.mnuRapido.Title = "Pago rapido"
        '
        'mnucuenta
        '
        Me.mnucuenta.Icon = CType(resources.GetObject("mnucuenta.Icon"), System.Drawing.Icon)
        Me.mnucuenta.Title = "Pago masivo"
        '
        'QMenuItem1
        '
        Me.QMenuItem1.IsSeparator = True
        '
        'mnuDesbloquea
        '
        Me.mnuDesbloquea.Icon = CType(resources.GetObject("mnuDesbloquea.Icon"), System.Drawing.Icon)
        Me.mnuDesbloquea.ItemName = "DesbloqueaCliente"
        Me.mnuDesbloquea.Title = "Desbloquear a cliente"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LblTotal)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(774, 81)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(206, 322)
        Me.Panel1.TabIndex = 26
        '
        'LblTotal
        '
        Me.LblTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTotal.Location = New System.Drawing.Point(4, 25)
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Size = New System.Drawing.Size(199, 35)
        Me.LblTotal.TabIndex = 8
        Me.LblTotal.Text = "0.00"
        Me.LblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(0, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(158, 20)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Total por cobrar S/"
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(35, 106)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(634, 279)
        Me.LstDetalle.TabIndex = 27
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'Registrodecuentasporcobrar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(980, 403)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "Registrodecuentasporcobrar"
        Me.Text = "Registro de cuentas por cobrar"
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
    Friend WithEvents TxtIdDocumento As TextBox
    Friend WithEvents TxtIdSerie As TextBox
    Friend WithEvents TxtCliente As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents dtModo As ToolStripComboBox
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents mnuCobrar As Qios.DevSuite.Components.QContextMenu
    Friend WithEvents mnuVerPDF As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem5 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnucuenta As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents btnAbono As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btnPdfExportar As ToolStripButton
    Friend WithEvents mnuRapido As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents btnSend As ToolStripButton
    Friend WithEvents QMenuItem1 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuDesbloquea As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LblTotal As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents LstDetalle As ListView
End Class
