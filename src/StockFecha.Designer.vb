<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StockFecha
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StockFecha))
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panSearch = New System.Windows.Forms.Panel()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChkManda = New System.Windows.Forms.CheckBox()
        Me.panSearch.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 61)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(600, 305)
        Me.LstDetalle.TabIndex = 32
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'panSearch
        '
        Me.panSearch.Controls.Add(Me.ChkManda)
        Me.panSearch.Controls.Add(Me.TxtHasta)
        Me.panSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSearch.Location = New System.Drawing.Point(0, 27)
        Me.panSearch.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.panSearch.Name = "panSearch"
        Me.panSearch.Size = New System.Drawing.Size(600, 34)
        Me.panSearch.TabIndex = 31
        '
        'TxtHasta
        '
        Me.TxtHasta.CustomFormat = "dd/MM/yyyy"
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.TxtHasta.Location = New System.Drawing.Point(276, 5)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(129, 20)
        Me.TxtHasta.TabIndex = 1
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBuscar, Me.ToolStripSeparator2, Me.btnExcel, Me.ToolStripSeparator1})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(600, 27)
        Me.ToolStrip.TabIndex = 30
        Me.ToolStrip.Text = "ToolStrip"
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
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(24, 36)
        Me.btnExcel.Text = "📗 Excel"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'ChkManda
        '
        Me.ChkManda.AutoSize = True
        Me.ChkManda.Location = New System.Drawing.Point(16, 7)
        Me.ChkManda.Name = "ChkManda"
        Me.ChkManda.Size = New System.Drawing.Size(236, 17)
        Me.ChkManda.TabIndex = 2
        Me.ChkManda.Text = "Desea hacer el corte a una hora especifica?"
        Me.ChkManda.UseVisualStyleBackColor = True
        '
        'StockFecha
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 366)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panSearch)
        Me.Controls.Add(Me.ToolStrip)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "StockFecha"
        Me.Text = "Stock a una fecha"
        Me.panSearch.ResumeLayout(False)
        Me.panSearch.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents panSearch As Panel
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents ChkManda As CheckBox
End Class
