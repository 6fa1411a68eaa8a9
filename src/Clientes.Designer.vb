<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Clientes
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Clientes))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnNuevo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.panSearch = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtNom = New Qios.DevSuite.Components.QTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtId = New Qios.DevSuite.Components.QTextBox()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.btnDirecciones = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStrip.SuspendLayout()
        Me.panSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.ToolStripSeparator3, Me.btnBuscar, Me.ToolStripSeparator2, Me.btnExcel, Me.ToolStripSeparator1, Me.btnDirecciones})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(776, 27)
        Me.ToolStrip.TabIndex = 29
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnNuevo
        '
        Me.btnNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(24, 36)
        Me.btnNuevo.Text = "➕ Nuevo"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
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
        'panSearch
        '
        Me.panSearch.Controls.Add(Me.Label6)
        Me.panSearch.Controls.Add(Me.TxtNom)
        Me.panSearch.Controls.Add(Me.Label4)
        Me.panSearch.Controls.Add(Me.TxtId)
        Me.panSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSearch.Location = New System.Drawing.Point(0, 27)
        Me.panSearch.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.panSearch.Name = "panSearch"
        Me.panSearch.Size = New System.Drawing.Size(776, 63)
        Me.panSearch.TabIndex = 30
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 36)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Nombre de cliente"
        '
        'TxtNom
        '
        Me.TxtNom.Location = New System.Drawing.Point(135, 33)
        Me.TxtNom.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TxtNom.Name = "TxtNom"
        Me.TxtNom.Size = New System.Drawing.Size(337, 19)
        Me.TxtNom.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 13)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(123, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Documento de identidad"
        '
        'TxtId
        '
        Me.TxtId.Location = New System.Drawing.Point(135, 11)
        Me.TxtId.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TxtId.Name = "TxtId"
        Me.TxtId.Size = New System.Drawing.Size(118, 19)
        Me.TxtId.TabIndex = 3
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 98)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(776, 331)
        Me.LstDetalle.TabIndex = 31
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'btnDirecciones
        '
        Me.btnDirecciones.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDirecciones.Name = "btnDirecciones"
        Me.btnDirecciones.Size = New System.Drawing.Size(24, 36)
        Me.btnDirecciones.Text = "📍 Direcciones"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'Clientes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(776, 527)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panSearch)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.KeyPreview = True
        Me.Name = "Clientes"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Clientes"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.panSearch.ResumeLayout(False)
        Me.panSearch.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNuevo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnBuscar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents panSearch As Panel
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtNom As Qios.DevSuite.Components.QTextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtId As Qios.DevSuite.Components.QTextBox
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btnDirecciones As ToolStripButton
End Class
