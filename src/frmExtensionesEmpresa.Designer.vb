<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExtensionesEmpresa
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Control overrides dispose to clean up the component list.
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
    Friend WithEvents toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents btnAgregar As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnEliminar As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnGuardar As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCerrar As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblEmpresaStrip As System.Windows.Forms.ToolStripLabel
    Friend WithEvents grid As SourceGrid.Grid
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.btnAgregar = New System.Windows.Forms.ToolStripButton()
        Me.btnEliminar = New System.Windows.Forms.ToolStripButton()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCerrar = New System.Windows.Forms.ToolStripButton()
        Me.lblEmpresaStrip = New System.Windows.Forms.ToolStripLabel()
        Me.grid = New SourceGrid.Grid()
        Me.toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolbar
        '
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregar, Me.btnEliminar, Me.btnGuardar, Me.sep1, Me.btnCerrar, Me.lblEmpresaStrip})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(700, 25)
        Me.toolbar.TabIndex = 0
        Me.toolbar.Text = "toolbar"
        '
        'btnAgregar
        '
        Me.btnAgregar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAgregar.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.btnAgregar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(82, 22)
        Me.btnAgregar.Text = "Agregar"
        Me.btnAgregar.ToolTipText = "Agregar extensión"
        '
        'btnEliminar
        '
        Me.btnEliminar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnEliminar.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.btnEliminar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(80, 22)
        Me.btnEliminar.Text = "Eliminar"
        Me.btnEliminar.ToolTipText = "Eliminar extensión seleccionada"
        '
        'btnGuardar
        '
        Me.btnGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnGuardar.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.btnGuardar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(82, 22)
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.ToolTipText = "Guardar cambios"
        '
        'sep1
        '
        Me.sep1.Name = "sep1"
        Me.sep1.Size = New System.Drawing.Size(6, 25)
        '
        'btnCerrar
        '
        Me.btnCerrar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCerrar.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.btnCerrar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(71, 22)
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.ToolTipText = "Cerrar"
        '
        'lblEmpresaStrip
        '
        Me.lblEmpresaStrip.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.lblEmpresaStrip.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblEmpresaStrip.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.lblEmpresaStrip.Name = "lblEmpresaStrip"
        Me.lblEmpresaStrip.Size = New System.Drawing.Size(72, 22)
        Me.lblEmpresaStrip.Text = "Empresa: —"
        '
        'grid
        '
        Me.grid.BackColor = System.Drawing.Color.White
        Me.grid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grid.EnableSort = True
        Me.grid.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.grid.Location = New System.Drawing.Point(0, 25)
        Me.grid.Name = "grid"
        Me.grid.OptimizeMode = SourceGrid.CellOptimizeMode.ForRows
        Me.grid.SelectionMode = SourceGrid.GridSelectionMode.Cell
        Me.grid.Size = New System.Drawing.Size(700, 435)
        Me.grid.TabIndex = 0
        Me.grid.TabStop = True
        Me.grid.ToolTipText = ""
        '
        'frmExtensionesEmpresa
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(700, 460)
        Me.Controls.Add(Me.grid)
        Me.Controls.Add(Me.toolbar)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "frmExtensionesEmpresa"
        Me.TabText = "Extensiones de Empresa"
        Me.Text = "Extensiones de Empresa"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
