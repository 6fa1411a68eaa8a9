<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PackingCheck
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PackingCheck))
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panTool = New System.Windows.Forms.Panel()
        Me.TxtIdDocumento = New System.Windows.Forms.TextBox()
        Me.TxtIdSerie = New System.Windows.Forms.TextBox()
        Me.TxtCliente = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.btnPrint = New System.Windows.Forms.ToolStripButton()
        Me.panTool.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(17, 167)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(528, 262)
        Me.LstDetalle.TabIndex = 28
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'panTool
        '
        Me.panTool.Controls.Add(Me.TxtIdDocumento)
        Me.panTool.Controls.Add(Me.TxtIdSerie)
        Me.panTool.Controls.Add(Me.TxtCliente)
        Me.panTool.Controls.Add(Me.Label6)
        Me.panTool.Controls.Add(Me.Label5)
        Me.panTool.Controls.Add(Me.Label8)
        Me.panTool.Controls.Add(Me.TxtDesde)
        Me.panTool.Controls.Add(Me.Label2)
        Me.panTool.Controls.Add(Me.TxtHasta)
        Me.panTool.Controls.Add(Me.Label1)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 27)
        Me.panTool.Margin = New System.Windows.Forms.Padding(2)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(800, 75)
        Me.panTool.TabIndex = 27
        '
        'TxtIdDocumento
        '
        Me.TxtIdDocumento.Location = New System.Drawing.Point(215, 42)
        Me.TxtIdDocumento.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdDocumento.Name = "TxtIdDocumento"
        Me.TxtIdDocumento.Size = New System.Drawing.Size(330, 20)
        Me.TxtIdDocumento.TabIndex = 50
        '
        'TxtIdSerie
        '
        Me.TxtIdSerie.Location = New System.Drawing.Point(52, 44)
        Me.TxtIdSerie.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdSerie.Name = "TxtIdSerie"
        Me.TxtIdSerie.Size = New System.Drawing.Size(89, 20)
        Me.TxtIdSerie.TabIndex = 48
        '
        'TxtCliente
        '
        Me.TxtCliente.Location = New System.Drawing.Point(215, 5)
        Me.TxtCliente.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCliente.Name = "TxtCliente"
        Me.TxtCliente.Size = New System.Drawing.Size(330, 20)
        Me.TxtCliente.TabIndex = 47
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(145, 45)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Documento"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(145, 7)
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
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(53, 2)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(88, 20)
        Me.TxtDesde.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 25)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Hasta"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(53, 21)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(88, 20)
        Me.TxtHasta.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 6)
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
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBuscar, Me.btnExcel, Me.ToolStripSeparator2, Me.btnPrint})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(800, 27)
        Me.ToolStrip.TabIndex = 26
        Me.ToolStrip.Text = "ToolStrip"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(24, 36)
        Me.btnBuscar.Text = "🔍 Buscar"
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Enabled = False
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(24, 36)
        Me.btnExcel.Text = "📗 Excel"
        '
        'btnPrint
        '
        Me.btnPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPrint.Enabled = False
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(24, 36)
        Me.btnPrint.Text = "🖨 Imprimir"
        '
        'PackingCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip)
        Me.Name = "PackingCheck"
        Me.Text = "Packing list verificados"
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
    Friend WithEvents TxtIdSerie As TextBox
    Friend WithEvents TxtCliente As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents btnPrint As ToolStripButton
End Class
