<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Articulos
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Articulos))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnNuevo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnModelos = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnMarcas = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparatorCostos = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCostos = New System.Windows.Forms.ToolStripButton()
        Me.panSearch = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtNom = New Qios.DevSuite.Components.QTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtId = New Qios.DevSuite.Components.QTextBox()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.ToolStrip.SuspendLayout()
        Me.panSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.ToolStripSeparator3, Me.btnModelos, Me.ToolStripSeparator4, Me.btnMarcas, Me.ToolStripSeparator1, Me.btnBuscar, Me.ToolStripSeparator2, Me.btnExcel, Me.ToolStripSeparatorCostos, Me.btnCostos})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1108, 27)
        Me.ToolStrip.TabIndex = 28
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
        'btnModelos
        '
        Me.btnModelos.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnModelos.Name = "btnModelos"
        Me.btnModelos.Size = New System.Drawing.Size(24, 36)
        Me.btnModelos.Text = "🏷 Modelos"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 27)
        '
        'btnMarcas
        '
        Me.btnMarcas.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnMarcas.Name = "btnMarcas"
        Me.btnMarcas.Size = New System.Drawing.Size(24, 36)
        Me.btnMarcas.Text = "🏷 Marcas"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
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
        'ToolStripSeparatorCostos
        '
        Me.ToolStripSeparatorCostos.Name = "ToolStripSeparatorCostos"
        Me.ToolStripSeparatorCostos.Size = New System.Drawing.Size(6, 27)
        '
        'btnCostos
        '
        Me.btnCostos.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCostos.Name = "btnCostos"
        Me.btnCostos.Size = New System.Drawing.Size(24, 36)
        Me.btnCostos.Text = "💰 Costos"
        Me.btnCostos.ToolTipText = "Gestionar costo estándar y ver costo real del insumo"
        '
        'panSearch
        '
        Me.panSearch.Controls.Add(Me.Label6)
        Me.panSearch.Controls.Add(Me.TxtNom)
        Me.panSearch.Controls.Add(Me.Label4)
        Me.panSearch.Controls.Add(Me.TxtId)
        Me.panSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSearch.Location = New System.Drawing.Point(0, 27)
        Me.panSearch.Name = "panSearch"
        Me.panSearch.Size = New System.Drawing.Size(1108, 77)
        Me.panSearch.TabIndex = 29
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 44)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(128, 17)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Nombre de artículo"
        '
        'TxtNom
        '
        Me.TxtNom.Location = New System.Drawing.Point(180, 41)
        Me.TxtNom.Name = "TxtNom"
        Me.TxtNom.Size = New System.Drawing.Size(449, 22)
        Me.TxtNom.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(89, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Id de artículo"
        '
        'TxtId
        '
        Me.TxtId.Location = New System.Drawing.Point(180, 13)
        Me.TxtId.Name = "TxtId"
        Me.TxtId.Size = New System.Drawing.Size(158, 22)
        Me.TxtId.TabIndex = 3
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 204)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(1108, 318)
        Me.LstDetalle.TabIndex = 30
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'Articulos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1108, 622)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panSearch)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Articulos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Artículos"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.panSearch.ResumeLayout(False)
        Me.panSearch.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNuevo As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents btnModelos As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents btnMarcas As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents panSearch As Panel
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtNom As Qios.DevSuite.Components.QTextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtId As Qios.DevSuite.Components.QTextBox
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents ToolStripSeparatorCostos As ToolStripSeparator
    Friend WithEvents btnCostos As ToolStripButton
End Class
