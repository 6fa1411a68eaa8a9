<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Choferes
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Choferes))
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panSearch = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtNombres = New Qios.DevSuite.Components.QTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtLicencia = New Qios.DevSuite.Components.QTextBox()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnNuevo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.panSearch.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 94)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(776, 331)
        Me.LstDetalle.TabIndex = 37
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'panSearch
        '
        Me.panSearch.Controls.Add(Me.Label6)
        Me.panSearch.Controls.Add(Me.TxtNombres)
        Me.panSearch.Controls.Add(Me.Label4)
        Me.panSearch.Controls.Add(Me.TxtLicencia)
        Me.panSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSearch.Location = New System.Drawing.Point(0, 27)
        Me.panSearch.Margin = New System.Windows.Forms.Padding(2)
        Me.panSearch.Name = "panSearch"
        Me.panSearch.Size = New System.Drawing.Size(895, 63)
        Me.panSearch.TabIndex = 36
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 36)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(103, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Nombres o Apellidos"
        '
        'TxtNombres
        '
        Me.TxtNombres.Location = New System.Drawing.Point(135, 33)
        Me.TxtNombres.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtNombres.Name = "TxtNombres"
        Me.TxtNombres.Size = New System.Drawing.Size(337, 19)
        Me.TxtNombres.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 13)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Licencia"
        '
        'TxtLicencia
        '
        Me.TxtLicencia.Location = New System.Drawing.Point(135, 11)
        Me.TxtLicencia.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtLicencia.Name = "TxtLicencia"
        Me.TxtLicencia.Size = New System.Drawing.Size(118, 19)
        Me.TxtLicencia.TabIndex = 3
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.ToolStripSeparator3, Me.btnBuscar, Me.btnExcel, Me.ToolStripSeparator1})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(895, 27)
        Me.ToolStrip.TabIndex = 35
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
        'Choferes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(895, 531)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panSearch)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Choferes"
        Me.Text = "Choferes"
        Me.panSearch.ResumeLayout(False)
        Me.panSearch.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents panSearch As Panel
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtNombres As Qios.DevSuite.Components.QTextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtLicencia As Qios.DevSuite.Components.QTextBox
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnNuevo As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
End Class
