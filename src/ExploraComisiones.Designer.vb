<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExploraComisiones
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
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panTool = New System.Windows.Forms.Panel()
        Me.TxtVendedor = New System.Windows.Forms.TextBox()
        Me.LblVendedor = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.LblDesde = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.LblHasta = New System.Windows.Forms.Label()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnCalcular = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnResumen = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.panTool.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstDetalle.FullRowSelect = True
        Me.LstDetalle.GridLines = True
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 87)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(900, 477)
        Me.LstDetalle.TabIndex = 25
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        Me.LstDetalle.View = System.Windows.Forms.View.Details
        '
        'panTool
        '
        Me.panTool.Controls.Add(Me.TxtVendedor)
        Me.panTool.Controls.Add(Me.LblVendedor)
        Me.panTool.Controls.Add(Me.TxtDesde)
        Me.panTool.Controls.Add(Me.LblDesde)
        Me.panTool.Controls.Add(Me.TxtHasta)
        Me.panTool.Controls.Add(Me.LblHasta)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 27)
        Me.panTool.Margin = New System.Windows.Forms.Padding(2)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(900, 60)
        Me.panTool.TabIndex = 24
        '
        'LblDesde
        '
        Me.LblDesde.AutoSize = True
        Me.LblDesde.Location = New System.Drawing.Point(7, 9)
        Me.LblDesde.Name = "LblDesde"
        Me.LblDesde.Size = New System.Drawing.Size(38, 13)
        Me.LblDesde.TabIndex = 5
        Me.LblDesde.Text = "Desde"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(53, 5)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(95, 20)
        Me.TxtDesde.TabIndex = 0
        '
        'LblHasta
        '
        Me.LblHasta.AutoSize = True
        Me.LblHasta.Location = New System.Drawing.Point(7, 32)
        Me.LblHasta.Name = "LblHasta"
        Me.LblHasta.Size = New System.Drawing.Size(35, 13)
        Me.LblHasta.TabIndex = 6
        Me.LblHasta.Text = "Hasta"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(53, 28)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(95, 20)
        Me.TxtHasta.TabIndex = 1
        '
        'LblVendedor
        '
        Me.LblVendedor.AutoSize = True
        Me.LblVendedor.Location = New System.Drawing.Point(165, 9)
        Me.LblVendedor.Name = "LblVendedor"
        Me.LblVendedor.Size = New System.Drawing.Size(52, 13)
        Me.LblVendedor.TabIndex = 8
        Me.LblVendedor.Text = "Vendedor"
        '
        'TxtVendedor
        '
        Me.TxtVendedor.Location = New System.Drawing.Point(225, 6)
        Me.TxtVendedor.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtVendedor.Name = "TxtVendedor"
        Me.TxtVendedor.Size = New System.Drawing.Size(220, 20)
        Me.TxtVendedor.TabIndex = 2
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCalcular, Me.ToolStripSeparator1, Me.btnBuscar, Me.ToolStripSeparator2, Me.btnResumen, Me.ToolStripSeparator3, Me.btnExcel})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(900, 27)
        Me.ToolStrip.TabIndex = 23
        '
        'btnCalcular
        '
        Me.btnCalcular.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCalcular.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.btnCalcular.Name = "btnCalcular"
        Me.btnCalcular.Size = New System.Drawing.Size(130, 24)
        Me.btnCalcular.Text = "⚙ Calcular Comisiones"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(60, 24)
        Me.btnBuscar.Text = "🔍 Buscar"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'btnResumen
        '
        Me.btnResumen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnResumen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnResumen.Name = "btnResumen"
        Me.btnResumen.Size = New System.Drawing.Size(80, 24)
        Me.btnResumen.Text = "📊 Resumen"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Enabled = False
        Me.btnExcel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(55, 24)
        Me.btnExcel.Text = "📗 Excel"
        '
        'ExploraComisiones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 564)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "ExploraComisiones"
        Me.Text = "Comisiones de Ventas"
        Me.panTool.ResumeLayout(False)
        Me.panTool.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LstDetalle As ListView
    Friend WithEvents panTool As Panel
    Friend WithEvents TxtVendedor As TextBox
    Friend WithEvents LblVendedor As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents LblDesde As Label
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents LblHasta As Label
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnCalcular As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnResumen As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents btnExcel As ToolStripButton
End Class
