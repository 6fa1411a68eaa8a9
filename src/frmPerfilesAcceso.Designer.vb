<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPerfilesAcceso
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
        Me.btnNuevoPerfil = New System.Windows.Forms.ToolStripButton()
        Me.btnEliminarPerfil = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.LblBulk = New System.Windows.Forms.ToolStripLabel()
        Me.cboNivelBulk = New System.Windows.Forms.ToolStripComboBox()
        Me.btnAplicarATodos = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCerrar = New System.Windows.Forms.ToolStripButton()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.LblPerfilActual = New System.Windows.Forms.Label()
        Me.SplitMain = New System.Windows.Forms.SplitContainer()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.LstPerfiles = New System.Windows.Forms.ListBox()
        Me.LblTitPerfiles = New System.Windows.Forms.Label()
        Me.MGrid = New System.Windows.Forms.DataGridView()
        Me.ToolStrip.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitMain.Panel1.SuspendLayout()
        Me.SplitMain.Panel2.SuspendLayout()
        Me.SplitMain.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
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
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar, Me.ToolStripSep1, Me.btnNuevoPerfil, Me.btnEliminarPerfil, Me.ToolStripSep2, Me.LblBulk, Me.cboNivelBulk, Me.btnAplicarATodos, Me.ToolStripSep4, Me.btnExpandirTodo, Me.btnColapsarTodo, Me.ToolStripSep3, Me.btnCerrar})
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
        'btnNuevoPerfil
        '
        Me.btnNuevoPerfil.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNuevoPerfil.Text = "+ Nuevo perfil"
        Me.btnNuevoPerfil.Size = New System.Drawing.Size(100, 24)
        '
        'btnEliminarPerfil
        '
        Me.btnEliminarPerfil.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnEliminarPerfil.Text = "🗑 Eliminar perfil"
        Me.btnEliminarPerfil.Size = New System.Drawing.Size(115, 24)
        '
        'ToolStripSep2
        '
        Me.ToolStripSep2.Size = New System.Drawing.Size(6, 27)
        '
        'LblBulk
        '
        Me.LblBulk.Text = "Aplicar a todos:"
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
        Me.btnAplicarATodos.Text = "Aplicar"
        Me.btnAplicarATodos.Size = New System.Drawing.Size(70, 24)
        '
        'ToolStripSep3
        '
        Me.ToolStripSep3.Size = New System.Drawing.Size(6, 27)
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
        Me.pnlHeader.Controls.Add(Me.LblPerfilActual)
        '
        'LblPerfilActual
        '
        Me.LblPerfilActual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblPerfilActual.AutoSize = False
        Me.LblPerfilActual.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblPerfilActual.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblPerfilActual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.LblPerfilActual.Text = "Perfiles de Acceso"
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
        Me.pnlLeft.Controls.Add(Me.LstPerfiles)
        Me.pnlLeft.Controls.Add(Me.LblTitPerfiles)
        '
        'LblTitPerfiles
        '
        Me.LblTitPerfiles.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitPerfiles.AutoSize = False
        Me.LblTitPerfiles.Height = 22
        Me.LblTitPerfiles.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitPerfiles.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.LblTitPerfiles.Text = "Perfiles"
        '
        'LstPerfiles
        '
        Me.LstPerfiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstPerfiles.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.LstPerfiles.IntegralHeight = False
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
        'frmPerfilesAcceso
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 600)
        Me.Controls.Add(Me.SplitMain)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.ToolStrip)
        Me.Name = "frmPerfilesAcceso"
        Me.Text = "Perfiles de Acceso"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolStrip.ResumeLayout(False)
        Me.pnlHeader.ResumeLayout(False)
        Me.SplitMain.Panel1.ResumeLayout(False)
        Me.SplitMain.Panel2.ResumeLayout(False)
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitMain.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        CType(Me.MGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnGuardar As ToolStripButton
    Friend WithEvents ToolStripSep1 As ToolStripSeparator
    Friend WithEvents btnNuevoPerfil As ToolStripButton
    Friend WithEvents btnEliminarPerfil As ToolStripButton
    Friend WithEvents ToolStripSep2 As ToolStripSeparator
    Friend WithEvents LblBulk As ToolStripLabel
    Friend WithEvents cboNivelBulk As ToolStripComboBox
    Friend WithEvents btnAplicarATodos As ToolStripButton
    Friend WithEvents ToolStripSep3 As ToolStripSeparator
    Friend WithEvents btnCerrar As ToolStripButton
    Friend WithEvents pnlHeader As Panel
    Friend WithEvents LblPerfilActual As Label
    Friend WithEvents SplitMain As SplitContainer
    Friend WithEvents pnlLeft As Panel
    Friend WithEvents LstPerfiles As ListBox
    Friend WithEvents LblTitPerfiles As Label
    Friend WithEvents MGrid As DataGridView
    Friend WithEvents btnExpandirTodo As ToolStripButton
    Friend WithEvents btnColapsarTodo As ToolStripButton
    Friend WithEvents ToolStripSep4 As ToolStripSeparator

End Class
