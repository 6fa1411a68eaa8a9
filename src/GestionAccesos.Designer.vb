<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GestionAccesos
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form invalida a Dispose para limpiar la lista de componentes.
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
        Me.tsBarra = New System.Windows.Forms.ToolStrip()
        Me.lblBuscar = New System.Windows.Forms.ToolStripLabel()
        Me.txtBuscar = New System.Windows.Forms.ToolStripTextBox()
        Me.btnRefrescar = New System.Windows.Forms.ToolStripButton()
        Me.split = New System.Windows.Forms.SplitContainer()
        Me.dgvUsuarios = New System.Windows.Forms.DataGridView()
        Me.dgvAccesos = New System.Windows.Forms.DataGridView()
        Me.pnlEdicion = New System.Windows.Forms.Panel()
        Me.flAgregar = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblEmpresa = New System.Windows.Forms.Label()
        Me.cboEmpresa = New System.Windows.Forms.ComboBox()
        Me.lblLocal = New System.Windows.Forms.Label()
        Me.txtLocal = New System.Windows.Forms.TextBox()
        Me.btnAgregar = New System.Windows.Forms.Button()
        Me.flEditar = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblSel = New System.Windows.Forms.Label()
        Me.lblCanal = New System.Windows.Forms.Label()
        Me.cboCanal = New System.Windows.Forms.ComboBox()
        Me.lblRol = New System.Windows.Forms.Label()
        Me.cboRol = New System.Windows.Forms.ComboBox()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnRevocar = New System.Windows.Forms.Button()
        Me.btnReactivar = New System.Windows.Forms.Button()
        Me.tsBarra.SuspendLayout()
        CType(Me.split, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.split.Panel1.SuspendLayout()
        Me.split.Panel2.SuspendLayout()
        Me.split.SuspendLayout()
        CType(Me.dgvUsuarios, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvAccesos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlEdicion.SuspendLayout()
        Me.flAgregar.SuspendLayout()
        Me.flEditar.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsBarra
        '
        Me.tsBarra.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblBuscar, Me.txtBuscar, Me.btnRefrescar})
        Me.tsBarra.Location = New System.Drawing.Point(0, 0)
        Me.tsBarra.Name = "tsBarra"
        Me.tsBarra.Size = New System.Drawing.Size(960, 25)
        '
        'lblBuscar
        '
        Me.lblBuscar.Name = "lblBuscar"
        Me.lblBuscar.Text = "Buscar usuario:"
        '
        'txtBuscar
        '
        Me.txtBuscar.Name = "txtBuscar"
        Me.txtBuscar.Size = New System.Drawing.Size(200, 25)
        '
        'btnRefrescar
        '
        Me.btnRefrescar.Name = "btnRefrescar"
        Me.btnRefrescar.Text = "Refrescar"
        '
        'split
        '
        Me.split.Dock = System.Windows.Forms.DockStyle.Fill
        Me.split.Location = New System.Drawing.Point(0, 25)
        Me.split.Name = "split"
        '
        'split.Panel1
        '
        Me.split.Panel1.Controls.Add(Me.dgvUsuarios)
        '
        'split.Panel2
        '
        Me.split.Panel2.Controls.Add(Me.dgvAccesos)
        Me.split.Panel2.Controls.Add(Me.pnlEdicion)
        Me.split.Size = New System.Drawing.Size(960, 575)
        Me.split.SplitterDistance = 370
        Me.split.TabIndex = 1
        '
        'dgvUsuarios
        '
        Me.dgvUsuarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvUsuarios.Name = "dgvUsuarios"
        Me.dgvUsuarios.AllowUserToAddRows = False
        Me.dgvUsuarios.AllowUserToDeleteRows = False
        Me.dgvUsuarios.ReadOnly = True
        Me.dgvUsuarios.RowHeadersVisible = False
        Me.dgvUsuarios.MultiSelect = False
        Me.dgvUsuarios.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvUsuarios.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        '
        'dgvAccesos
        '
        Me.dgvAccesos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvAccesos.Name = "dgvAccesos"
        Me.dgvAccesos.AllowUserToAddRows = False
        Me.dgvAccesos.AllowUserToDeleteRows = False
        Me.dgvAccesos.ReadOnly = True
        Me.dgvAccesos.RowHeadersVisible = False
        Me.dgvAccesos.MultiSelect = False
        Me.dgvAccesos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvAccesos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        '
        'pnlEdicion
        '
        Me.pnlEdicion.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlEdicion.Name = "pnlEdicion"
        Me.pnlEdicion.Height = 92
        Me.pnlEdicion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlEdicion.Controls.Add(Me.flAgregar)
        Me.pnlEdicion.Controls.Add(Me.flEditar)
        '
        'flEditar
        '
        Me.flEditar.Dock = System.Windows.Forms.DockStyle.Top
        Me.flEditar.Name = "flEditar"
        Me.flEditar.Height = 44
        Me.flEditar.WrapContents = False
        Me.flEditar.Padding = New System.Windows.Forms.Padding(6, 8, 6, 0)
        Me.flEditar.Controls.Add(Me.lblSel)
        Me.flEditar.Controls.Add(Me.lblCanal)
        Me.flEditar.Controls.Add(Me.cboCanal)
        Me.flEditar.Controls.Add(Me.lblRol)
        Me.flEditar.Controls.Add(Me.cboRol)
        Me.flEditar.Controls.Add(Me.btnGuardar)
        Me.flEditar.Controls.Add(Me.btnRevocar)
        Me.flEditar.Controls.Add(Me.btnReactivar)
        '
        'lblSel
        '
        Me.lblSel.Name = "lblSel"
        Me.lblSel.AutoSize = True
        Me.lblSel.Margin = New System.Windows.Forms.Padding(3, 6, 12, 0)
        Me.lblSel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.lblSel.Text = "(sin acceso seleccionado)"
        '
        'lblCanal
        '
        Me.lblCanal.Name = "lblCanal"
        Me.lblCanal.AutoSize = True
        Me.lblCanal.Margin = New System.Windows.Forms.Padding(3, 6, 2, 0)
        Me.lblCanal.Text = "Canal:"
        '
        'cboCanal
        '
        Me.cboCanal.Name = "cboCanal"
        Me.cboCanal.Width = 80
        Me.cboCanal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'lblRol
        '
        Me.lblRol.Name = "lblRol"
        Me.lblRol.AutoSize = True
        Me.lblRol.Margin = New System.Windows.Forms.Padding(10, 6, 2, 0)
        Me.lblRol.Text = "Rol:"
        '
        'cboRol
        '
        Me.cboRol.Name = "cboRol"
        Me.cboRol.Width = 150
        Me.cboRol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'btnGuardar
        '
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.Width = 90
        Me.btnGuardar.Margin = New System.Windows.Forms.Padding(12, 2, 3, 3)
        '
        'btnRevocar
        '
        Me.btnRevocar.Name = "btnRevocar"
        Me.btnRevocar.Text = "Revocar"
        Me.btnRevocar.Width = 90
        '
        'btnReactivar
        '
        Me.btnReactivar.Name = "btnReactivar"
        Me.btnReactivar.Text = "Reactivar"
        Me.btnReactivar.Width = 90
        '
        'flAgregar
        '
        Me.flAgregar.Dock = System.Windows.Forms.DockStyle.Top
        Me.flAgregar.Name = "flAgregar"
        Me.flAgregar.Height = 44
        Me.flAgregar.WrapContents = False
        Me.flAgregar.Padding = New System.Windows.Forms.Padding(6, 4, 6, 0)
        Me.flAgregar.Controls.Add(Me.lblEmpresa)
        Me.flAgregar.Controls.Add(Me.cboEmpresa)
        Me.flAgregar.Controls.Add(Me.lblLocal)
        Me.flAgregar.Controls.Add(Me.txtLocal)
        Me.flAgregar.Controls.Add(Me.btnAgregar)
        '
        'lblEmpresa
        '
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.AutoSize = True
        Me.lblEmpresa.Margin = New System.Windows.Forms.Padding(3, 6, 2, 0)
        Me.lblEmpresa.Text = "Nuevo acceso →  Empresa:"
        '
        'cboEmpresa
        '
        Me.cboEmpresa.Name = "cboEmpresa"
        Me.cboEmpresa.Width = 220
        Me.cboEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'lblLocal
        '
        Me.lblLocal.Name = "lblLocal"
        Me.lblLocal.AutoSize = True
        Me.lblLocal.Margin = New System.Windows.Forms.Padding(10, 6, 2, 0)
        Me.lblLocal.Text = "Usuario local:"
        '
        'txtLocal
        '
        Me.txtLocal.Name = "txtLocal"
        Me.txtLocal.Width = 120
        '
        'btnAgregar
        '
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Text = "Agregar acceso"
        Me.btnAgregar.Width = 120
        Me.btnAgregar.Margin = New System.Windows.Forms.Padding(12, 2, 3, 3)
        '
        'GestionAccesos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(960, 600)
        Me.Controls.Add(Me.split)
        Me.Controls.Add(Me.tsBarra)
        Me.Name = "GestionAccesos"
        Me.Text = "Gestión de accesos"
        Me.tsBarra.ResumeLayout(False)
        Me.tsBarra.PerformLayout()
        Me.split.Panel1.ResumeLayout(False)
        Me.split.Panel2.ResumeLayout(False)
        CType(Me.split, System.ComponentModel.ISupportInitialize).EndInit()
        Me.split.ResumeLayout(False)
        CType(Me.dgvUsuarios, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvAccesos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlEdicion.ResumeLayout(False)
        Me.flAgregar.ResumeLayout(False)
        Me.flAgregar.PerformLayout()
        Me.flEditar.ResumeLayout(False)
        Me.flEditar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents tsBarra As ToolStrip
    Friend WithEvents lblBuscar As ToolStripLabel
    Friend WithEvents txtBuscar As ToolStripTextBox
    Friend WithEvents btnRefrescar As ToolStripButton
    Friend WithEvents split As SplitContainer
    Friend WithEvents dgvUsuarios As DataGridView
    Friend WithEvents dgvAccesos As DataGridView
    Friend WithEvents pnlEdicion As Panel
    Friend WithEvents flEditar As FlowLayoutPanel
    Friend WithEvents lblSel As Label
    Friend WithEvents lblCanal As Label
    Friend WithEvents cboCanal As ComboBox
    Friend WithEvents lblRol As Label
    Friend WithEvents cboRol As ComboBox
    Friend WithEvents btnGuardar As Button
    Friend WithEvents btnRevocar As Button
    Friend WithEvents btnReactivar As Button
    Friend WithEvents flAgregar As FlowLayoutPanel
    Friend WithEvents lblEmpresa As Label
    Friend WithEvents cboEmpresa As ComboBox
    Friend WithEvents lblLocal As Label
    Friend WithEvents txtLocal As TextBox
    Friend WithEvents btnAgregar As Button
End Class
