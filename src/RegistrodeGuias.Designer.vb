<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistrodeGuias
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegistrodeGuias))
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panTool = New System.Windows.Forms.Panel()
        Me.TxtIdDocumento = New System.Windows.Forms.TextBox()
        Me.TxtCom = New System.Windows.Forms.TextBox()
        Me.TxtIdSerie = New System.Windows.Forms.TextBox()
        Me.TxtCliente = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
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
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnPrinter = New System.Windows.Forms.ToolStripButton()
        Me.btnPdfExportar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnanular = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btncpesunat = New System.Windows.Forms.ToolStripButton()
        Me.mnuGuia = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuVerPDF = New System.Windows.Forms.ToolStripMenuItem()
        Me.SepGuia1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuanular = New System.Windows.Forms.ToolStripMenuItem()
        Me.SepGuia2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuxml = New System.Windows.Forms.ToolStripMenuItem()
        Me.panTool.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 167)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(704, 268)
        Me.LstDetalle.TabIndex = 25
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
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
        Me.panTool.Controls.Add(Me.Label8)
        Me.panTool.Controls.Add(Me.Label4)
        Me.panTool.Controls.Add(Me.TxtDesde)
        Me.panTool.Controls.Add(Me.Label2)
        Me.panTool.Controls.Add(Me.TxtHasta)
        Me.panTool.Controls.Add(Me.Label1)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 25)
        Me.panTool.Margin = New System.Windows.Forms.Padding(2)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(1094, 70)
        Me.panTool.TabIndex = 24
        '
        'TxtIdDocumento
        '
        Me.TxtIdDocumento.Location = New System.Drawing.Point(217, 42)
        Me.TxtIdDocumento.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdDocumento.Name = "TxtIdDocumento"
        Me.TxtIdDocumento.Size = New System.Drawing.Size(330, 20)
        Me.TxtIdDocumento.TabIndex = 50
        '
        'TxtCom
        '
        Me.TxtCom.Location = New System.Drawing.Point(217, 24)
        Me.TxtCom.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCom.Name = "TxtCom"
        Me.TxtCom.Size = New System.Drawing.Size(330, 20)
        Me.TxtCom.TabIndex = 49
        '
        'TxtIdSerie
        '
        Me.TxtIdSerie.Location = New System.Drawing.Point(52, 42)
        Me.TxtIdSerie.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdSerie.Name = "TxtIdSerie"
        Me.TxtIdSerie.Size = New System.Drawing.Size(89, 20)
        Me.TxtIdSerie.TabIndex = 48
        '
        'TxtCliente
        '
        Me.TxtCliente.Location = New System.Drawing.Point(217, 5)
        Me.TxtCliente.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCliente.Name = "TxtCliente"
        Me.TxtCliente.Size = New System.Drawing.Size(330, 20)
        Me.TxtCliente.TabIndex = 47
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(146, 26)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(65, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Comentarios"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(146, 45)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Documento"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(146, 7)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Nom. Cliente"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 45)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Serie"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 45)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Serie"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(53, 5)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(88, 20)
        Me.TxtDesde.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 28)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Hasta"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(53, 24)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(88, 20)
        Me.TxtHasta.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 9)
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
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.ToolStripSeparator1, Me.dtModo, Me.btnBuscar, Me.ToolStripSeparator2, Me.btnExcel, Me.ToolStripSeparator5, Me.btnPrinter, Me.btnPdfExportar, Me.ToolStripSeparator3, Me.btnanular, Me.ToolStripSeparator4, Me.btncpesunat})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1094, 25)
        Me.ToolStrip.TabIndex = 23
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnNuevo
        '
        Me.btnNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNuevo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(50, 22)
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
        Me.dtModo.Items.AddRange(New Object() {"Resumen", "Detalle"})
        Me.dtModo.Name = "dtModo"
        Me.dtModo.Size = New System.Drawing.Size(151, 25)
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(55, 22)
        Me.btnBuscar.Text = "🔍 Buscar"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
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
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'btnPrinter
        '
        Me.btnPrinter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPrinter.Enabled = False
        Me.btnPrinter.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnPrinter.Name = "btnPrinter"
        Me.btnPrinter.Size = New System.Drawing.Size(137, 22)
        Me.btnPrinter.Text = "🖨 Imprimir"
        '
        'btnPdfExportar
        '
        Me.btnPdfExportar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPdfExportar.Enabled = False
        Me.btnPdfExportar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnPdfExportar.Name = "btnPdfExportar"
        Me.btnPdfExportar.Size = New System.Drawing.Size(102, 22)
        Me.btnPdfExportar.Text = "📄 PDF"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'btnanular
        '
        Me.btnanular.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnanular.Enabled = False
        Me.btnanular.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnanular.Name = "btnanular"
        Me.btnanular.Size = New System.Drawing.Size(101, 22)
        Me.btnanular.Text = "✖ Anular"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'btncpesunat
        '
        Me.btncpesunat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btncpesunat.Enabled = False
        Me.btncpesunat.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btncpesunat.Name = "btncpesunat"
        Me.btncpesunat.Size = New System.Drawing.Size(188, 22)
        Me.btncpesunat.Text = "📤 Sunat"
        '
        'mnuGuia
        '
        Me.mnuGuia.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVerPDF, Me.SepGuia1, Me.mnuanular, Me.SepGuia2, Me.mnuxml})
        Me.mnuGuia.Name = "mnuGuia"
        Me.mnuGuia.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LstDetalle.ContextMenuStrip = Me.mnuGuia
        '
        'mnuVerPDF
        '
        Me.mnuVerPDF.Name = "mnuVerPDF"
        Me.mnuVerPDF.Text = "Visualizar PDF"
        Me.mnuVerPDF.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P
        '
        'mnuanular
        '
        Me.mnuanular.Name = "mnuanular"
        Me.mnuanular.Text = "Anular documento"
        Me.mnuanular.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Delete
        '
        'mnuxml
        '
        Me.mnuxml.Name = "mnuxml"
        Me.mnuxml.Text = "Generar XML"
        Me.mnuxml.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X
        '
        'RegistrodeGuias
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1094, 504)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "RegistrodeGuias"
        Me.Text = "Registro de guías"
        Me.panTool.ResumeLayout(False)
        Me.panTool.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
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
    Friend WithEvents Label8 As Label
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
    Friend WithEvents btnPdfExportar As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents btnanular As ToolStripButton
    Friend WithEvents mnuGuia As ContextMenuStrip
    Friend WithEvents mnuVerPDF As ToolStripMenuItem
    Friend WithEvents SepGuia1 As ToolStripSeparator
    Friend WithEvents mnuanular As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents btncpesunat As ToolStripButton
    Friend WithEvents SepGuia2 As ToolStripSeparator
    Friend WithEvents mnuxml As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents btnPrinter As ToolStripButton
End Class
