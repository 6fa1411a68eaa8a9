<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPermisosUsuario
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
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAplicarATodos = New System.Windows.Forms.ToolStripButton()
        Me.LblBulk = New System.Windows.Forms.ToolStripLabel()
        Me.cboNivelBulk = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCerrar = New System.Windows.Forms.ToolStripButton()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.LblUsuarioActual = New System.Windows.Forms.Label()
        Me.SplitMain = New System.Windows.Forms.SplitContainer()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.LstUsuarios = New System.Windows.Forms.ListBox()
        Me.pnlBusqueda = New System.Windows.Forms.Panel()
        Me.txtFiltroUsr = New System.Windows.Forms.TextBox()
        Me.LblBuscar = New System.Windows.Forms.Label()
        Me.LblTitUsr = New System.Windows.Forms.Label()
        Me.MGrid = New System.Windows.Forms.DataGridView()
        Me.ToolStrip.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitMain.Panel1.SuspendLayout()
        Me.SplitMain.Panel2.SuspendLayout()
        Me.SplitMain.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        Me.pnlBusqueda.SuspendLayout()
        CType(Me.MGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.btnExpandirTodo = New System.Windows.Forms.ToolStripButton()
        Me.btnColapsarTodo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSep4 = New System.Windows.Forms.ToolStripSeparator()
        '
        'btnExpandirTodo
        '
        Me.btnExpandirTodo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExpandirTodo.Text = "⊞ Expandir todo"
        Me.btnExpandirTodo.Size = New System.Drawing.Size(105, 24)
        '
        'btnColapsarTodo
        '
        Me.btnColapsarTodo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnColapsarTodo.Text = "⊟ Colapsar todo"
        Me.btnColapsarTodo.Size = New System.Drawing.Size(105, 24)
        '
        'ToolStripSep4
        '
        Me.ToolStripSep4.Size = New System.Drawing.Size(6, 27)
        '
        'LblFiltroMod ToolStripLabel
        '
        Me.LblFiltroMod = New System.Windows.Forms.ToolStripLabel()
        Me.LblFiltroMod.Text = "🔎 Buscar:"
        '
        'txtFiltroMod ToolStripTextBox
        '
        Me.txtFiltroMod = New System.Windows.Forms.ToolStripTextBox()
        Me.txtFiltroMod.Size = New System.Drawing.Size(150, 27)
        '
        'btnAsignarAPerfiles
        '
        Me.btnAsignarAPerfiles = New System.Windows.Forms.ToolStripButton()
        Me.btnAsignarAPerfiles.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAsignarAPerfiles.Text = "📋 Aplicar módulo a perfiles…"
        Me.btnAsignarAPerfiles.Size = New System.Drawing.Size(190, 24)
        '
        'ToolStripSep5
        '
        Me.ToolStripSep5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSep5.Size = New System.Drawing.Size(6, 27)
        '
        'LblPerfil
        '
        Me.LblPerfil = New System.Windows.Forms.ToolStripLabel()
        Me.LblPerfil.Text = "Perfil base:"
        '
        'cboPerfil
        '
        Me.cboPerfil = New System.Windows.Forms.ToolStripComboBox()
        Me.cboPerfil.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPerfil.Size = New System.Drawing.Size(160, 27)
        '
        'btnAsignarPerfil
        '
        Me.btnAsignarPerfil = New System.Windows.Forms.ToolStripButton()
        Me.btnAsignarPerfil.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAsignarPerfil.Text = "Asignar perfil"
        Me.btnAsignarPerfil.Size = New System.Drawing.Size(100, 24)
        '
        'ToolStripSep3
        '
        Me.ToolStripSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSep3.Size = New System.Drawing.Size(6, 27)
        '
        'ToolStrip
        '
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar, Me.ToolStripSep1, Me.LblPerfil, Me.cboPerfil, Me.btnAsignarPerfil, Me.ToolStripSep3, Me.LblBulk, Me.cboNivelBulk, Me.btnAplicarATodos, Me.ToolStripSep4, Me.btnExpandirTodo, Me.btnColapsarTodo, Me.ToolStripSep5, Me.LblFiltroMod, Me.txtFiltroMod, Me.btnAsignarAPerfiles, Me.ToolStripSep2, Me.btnCerrar})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Size = New System.Drawing.Size(1100, 27)
        '
        'btnGuardar
        '
        Me.btnGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnGuardar.Text = "💾 Guardar"
        Me.btnGuardar.Size = New System.Drawing.Size(85, 24)
        '
        'ToolStripSep1
        '
        Me.ToolStripSep1.Size = New System.Drawing.Size(6, 27)
        '
        'LblBulk
        '
        Me.LblBulk.Text = "Aplicar nivel:"
        '
        'cboNivelBulk
        '
        Me.cboNivelBulk.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNivelBulk.Items.AddRange(New Object() {"Sin acceso", "Solo ver", "Ver + Editar", "Total"})
        Me.cboNivelBulk.Size = New System.Drawing.Size(140, 27)
        '
        'btnAplicarATodos
        '
        Me.btnAplicarATodos.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAplicarATodos.Text = "Aplicar a todos"
        Me.btnAplicarATodos.Size = New System.Drawing.Size(110, 24)
        '
        'ToolStripSep2
        '
        Me.ToolStripSep2.Size = New System.Drawing.Size(6, 27)
        '
        'btnCerrar
        '
        Me.btnCerrar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCerrar.Text = "❌ Cerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(70, 24)
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Height = 38
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.pnlHeader.Controls.Add(Me.LblUsuarioActual)
        '
        'LblUsuarioActual
        '
        Me.LblUsuarioActual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblUsuarioActual.AutoSize = False
        Me.LblUsuarioActual.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblUsuarioActual.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblUsuarioActual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.LblUsuarioActual.Text = "Permisos por usuario"
        '
        'SplitMain
        '
        Me.SplitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitMain.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.SplitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitMain.SplitterWidth = 6
        Me.SplitMain.Panel1.Controls.Add(Me.pnlLeft)
        Me.SplitMain.Panel2.Controls.Add(Me.MGrid)
        Me.SplitMain.Panel2.Padding = New System.Windows.Forms.Padding(4, 4, 8, 8)
        '
        'pnlLeft
        '
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeft.Padding = New System.Windows.Forms.Padding(8, 4, 4, 8)
        Me.pnlLeft.Controls.Add(Me.LstUsuarios)
        Me.pnlLeft.Controls.Add(Me.pnlBusqueda)
        Me.pnlLeft.Controls.Add(Me.LblTitUsr)
        '
        'LblTitUsr
        '
        Me.LblTitUsr.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitUsr.AutoSize = False
        Me.LblTitUsr.Height = 22
        Me.LblTitUsr.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitUsr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.LblTitUsr.Text = "Usuarios"
        '
        'pnlBusqueda
        '
        Me.pnlBusqueda.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBusqueda.Height = 32
        Me.pnlBusqueda.Controls.Add(Me.txtFiltroUsr)
        Me.pnlBusqueda.Controls.Add(Me.LblBuscar)
        '
        'LblBuscar
        '
        Me.LblBuscar.AutoSize = True
        Me.LblBuscar.Location = New System.Drawing.Point(0, 8)
        Me.LblBuscar.Text = "Buscar:"
        '
        'txtFiltroUsr
        '
        Me.txtFiltroUsr.Location = New System.Drawing.Point(50, 5)
        Me.txtFiltroUsr.Width = 180
        '
        'LstUsuarios
        '
        Me.LstUsuarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstUsuarios.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.LstUsuarios.IntegralHeight = False
        '
        'MGrid
        '
        Me.MGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MGrid.AllowUserToAddRows = False
        Me.MGrid.AllowUserToDeleteRows = False
        Me.MGrid.BackgroundColor = System.Drawing.Color.White
        Me.MGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.MGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'frmPermisosUsuario
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 600)
        Me.Controls.Add(Me.SplitMain)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.ToolStrip)
        Me.Name = "frmPermisosUsuario"
        Me.Text = "Permisos por usuario"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolStrip.ResumeLayout(False)
        Me.pnlHeader.ResumeLayout(False)
        Me.SplitMain.Panel1.ResumeLayout(False)
        Me.SplitMain.Panel2.ResumeLayout(False)
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitMain.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.pnlBusqueda.ResumeLayout(False)
        Me.pnlBusqueda.PerformLayout()
        CType(Me.MGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnGuardar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LblBulk As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cboNivelBulk As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnAplicarATodos As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCerrar As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents LblUsuarioActual As System.Windows.Forms.Label
    Friend WithEvents SplitMain As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents LstUsuarios As System.Windows.Forms.ListBox
    Friend WithEvents pnlBusqueda As System.Windows.Forms.Panel
    Friend WithEvents txtFiltroUsr As System.Windows.Forms.TextBox
    Friend WithEvents LblBuscar As System.Windows.Forms.Label
    Friend WithEvents LblTitUsr As System.Windows.Forms.Label
    Friend WithEvents MGrid As System.Windows.Forms.DataGridView
    Friend WithEvents LblPerfil As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cboPerfil As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnAsignarPerfil As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnExpandirTodo As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnColapsarTodo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LblFiltroMod As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtFiltroMod As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents btnAsignarAPerfiles As System.Windows.Forms.ToolStripButton
End Class
