<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmRolesAprobacionOC
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tsAcciones = New System.Windows.Forms.ToolStrip()
        Me.tsAsignar = New System.Windows.Forms.ToolStripButton()
        Me.tsSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsDesactivar = New System.Windows.Forms.ToolStripButton()
        Me.tsSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsRefrescar = New System.Windows.Forms.ToolStripButton()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.pnlControls = New System.Windows.Forms.Panel()
        Me.lblRol = New System.Windows.Forms.Label()
        Me.cboRoles = New System.Windows.Forms.ComboBox()
        Me.lblFiltroUsr = New System.Windows.Forms.Label()
        Me.txtFiltroUsr = New System.Windows.Forms.TextBox()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.splitListado = New System.Windows.Forms.SplitContainer()
        Me.grpUsuarios = New System.Windows.Forms.GroupBox()
        Me.gridUsuarios = New SourceGrid.Grid()
        Me.grpRoles = New System.Windows.Forms.GroupBox()
        Me.gridRoles = New SourceGrid.Grid()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.pnlActions = New System.Windows.Forms.Panel()
        Me.btnAsignar = New System.Windows.Forms.Button()
        Me.btnDesactivar = New System.Windows.Forms.Button()
        Me.btnRefrescar = New System.Windows.Forms.Button()
        Me.grpListado = New System.Windows.Forms.GroupBox()
        Me.tsAcciones.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.pnlControls.SuspendLayout()
        CType(Me.splitListado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitListado.Panel1.SuspendLayout()
        Me.splitListado.Panel2.SuspendLayout()
        Me.splitListado.SuspendLayout()
        Me.grpUsuarios.SuspendLayout()
        Me.grpRoles.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsAcciones
        '
        Me.tsAcciones.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsAcciones.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsAcciones.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsAsignar, Me.tsSep1, Me.tsDesactivar, Me.tsSep2, Me.tsRefrescar})
        Me.tsAcciones.Location = New System.Drawing.Point(0, 0)
        Me.tsAcciones.Name = "tsAcciones"
        Me.tsAcciones.Size = New System.Drawing.Size(900, 27)
        '
        'tsAsignar
        '
        Me.tsAsignar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsAsignar.Name = "tsAsignar"
        Me.tsAsignar.Size = New System.Drawing.Size(85, 24)
        Me.tsAsignar.Text = "👤 Asignar"
        Me.tsAsignar.ToolTipText = "Asignar el rol seleccionado al usuario elegido en el panel izquierdo"
        '
        'tsDesactivar
        '
        Me.tsDesactivar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsDesactivar.Name = "tsDesactivar"
        Me.tsDesactivar.Size = New System.Drawing.Size(95, 24)
        Me.tsDesactivar.Text = "🚫 Desactivar"
        Me.tsDesactivar.ToolTipText = "Desactivar la asignación seleccionada en el panel derecho"
        '
        'tsRefrescar
        '
        Me.tsRefrescar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsRefrescar.Name = "tsRefrescar"
        Me.tsRefrescar.Size = New System.Drawing.Size(85, 24)
        Me.tsRefrescar.Text = "⟳ Refrescar"
        '
        'tsSep1
        '
        Me.tsSep1.Name = "tsSep1"
        Me.tsSep1.Size = New System.Drawing.Size(6, 27)
        '
        'tsSep2
        '
        Me.tsSep2.Name = "tsSep2"
        Me.tsSep2.Size = New System.Drawing.Size(6, 27)
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Height = 38
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.pnlHeader.Controls.Add(Me.lblTitulo)
        '
        'lblTitulo
        '
        Me.lblTitulo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitulo.AutoSize = False
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.lblTitulo.Text = "Roles de Aprobación OC"
        '
        'pnlControls
        '
        Me.pnlControls.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlControls.Height = 46
        Me.pnlControls.Padding = New System.Windows.Forms.Padding(16, 6, 16, 6)
        Me.pnlControls.Controls.Add(Me.lblHint)
        Me.pnlControls.Controls.Add(Me.txtFiltroUsr)
        Me.pnlControls.Controls.Add(Me.lblFiltroUsr)
        Me.pnlControls.Controls.Add(Me.cboRoles)
        Me.pnlControls.Controls.Add(Me.lblRol)
        '
        'lblRol
        '
        Me.lblRol.AutoSize = True
        Me.lblRol.Location = New System.Drawing.Point(20, 14)
        Me.lblRol.Text = "Rol a asignar:"
        Me.lblRol.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'cboRoles
        '
        Me.cboRoles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRoles.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.cboRoles.Location = New System.Drawing.Point(115, 10)
        Me.cboRoles.Size = New System.Drawing.Size(200, 25)
        '
        'lblFiltroUsr
        '
        Me.lblFiltroUsr.AutoSize = True
        Me.lblFiltroUsr.Location = New System.Drawing.Point(335, 14)
        Me.lblFiltroUsr.Text = "Buscar usuario:"
        Me.lblFiltroUsr.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'txtFiltroUsr
        '
        Me.txtFiltroUsr.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtFiltroUsr.Location = New System.Drawing.Point(435, 10)
        Me.txtFiltroUsr.Size = New System.Drawing.Size(200, 25)
        '
        'lblHint
        '
        Me.lblHint.AutoSize = True
        Me.lblHint.Location = New System.Drawing.Point(655, 14)
        Me.lblHint.Text = "1) Elige rol  2) Selecciona usuario  3) Click en Asignar"
        Me.lblHint.ForeColor = System.Drawing.Color.DimGray
        Me.lblHint.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Italic)
        '
        'splitListado
        '
        Me.splitListado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitListado.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.splitListado.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitListado.SplitterWidth = 6
        Me.splitListado.Panel1.Controls.Add(Me.grpUsuarios)
        Me.splitListado.Panel1.Padding = New System.Windows.Forms.Padding(8, 6, 4, 8)
        Me.splitListado.Panel2.Controls.Add(Me.grpRoles)
        Me.splitListado.Panel2.Padding = New System.Windows.Forms.Padding(4, 6, 8, 8)
        '
        'grpUsuarios
        '
        Me.grpUsuarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpUsuarios.Text = "Usuarios disponibles"
        Me.grpUsuarios.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpUsuarios.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.grpUsuarios.Padding = New System.Windows.Forms.Padding(10, 8, 10, 8)
        Me.grpUsuarios.Controls.Add(Me.gridUsuarios)
        '
        'gridUsuarios
        '
        Me.gridUsuarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridUsuarios.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'grpRoles
        '
        Me.grpRoles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpRoles.Text = "Asignaciones activas"
        Me.grpRoles.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpRoles.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.grpRoles.Padding = New System.Windows.Forms.Padding(10, 8, 10, 8)
        Me.grpRoles.Controls.Add(Me.gridRoles)
        '
        'gridRoles
        '
        Me.gridRoles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRoles.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'pnlTop
        '
        Me.pnlTop.Visible = False
        '
        'pnlActions
        '
        Me.pnlActions.Visible = False
        '
        'btnAsignar
        '
        Me.btnAsignar.Visible = False
        '
        'btnDesactivar
        '
        Me.btnDesactivar.Visible = False
        '
        'btnRefrescar
        '
        Me.btnRefrescar.Visible = False
        '
        'grpListado
        '
        Me.grpListado.Visible = False
        '
        'frmRolesAprobacionOC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 540)
        Me.Controls.Add(Me.splitListado)
        Me.Controls.Add(Me.pnlControls)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.tsAcciones)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Roles de Aprobación OC"
        Me.tsAcciones.ResumeLayout(False)
        Me.tsAcciones.PerformLayout()
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.pnlControls.ResumeLayout(False)
        Me.pnlControls.PerformLayout()
        Me.splitListado.Panel1.ResumeLayout(False)
        Me.splitListado.Panel2.ResumeLayout(False)
        CType(Me.splitListado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitListado.ResumeLayout(False)
        Me.grpUsuarios.ResumeLayout(False)
        Me.grpRoles.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tsAcciones As Windows.Forms.ToolStrip
    Friend WithEvents tsAsignar As Windows.Forms.ToolStripButton
    Friend WithEvents tsSep1 As Windows.Forms.ToolStripSeparator
    Friend WithEvents tsDesactivar As Windows.Forms.ToolStripButton
    Friend WithEvents tsSep2 As Windows.Forms.ToolStripSeparator
    Friend WithEvents tsRefrescar As Windows.Forms.ToolStripButton
    Friend WithEvents pnlHeader As Windows.Forms.Panel
    Friend WithEvents lblTitulo As Windows.Forms.Label
    Friend WithEvents pnlControls As Windows.Forms.Panel
    Friend WithEvents lblRol As Windows.Forms.Label
    Friend WithEvents cboRoles As Windows.Forms.ComboBox
    Friend WithEvents lblFiltroUsr As Windows.Forms.Label
    Friend WithEvents txtFiltroUsr As Windows.Forms.TextBox
    Friend WithEvents lblHint As Windows.Forms.Label
    Friend WithEvents splitListado As Windows.Forms.SplitContainer
    Friend WithEvents grpUsuarios As Windows.Forms.GroupBox
    Friend WithEvents gridUsuarios As SourceGrid.Grid
    Friend WithEvents grpRoles As Windows.Forms.GroupBox
    Friend WithEvents gridRoles As SourceGrid.Grid
    Friend WithEvents pnlTop As Windows.Forms.Panel
    Friend WithEvents pnlActions As Windows.Forms.Panel
    Friend WithEvents btnAsignar As Windows.Forms.Button
    Friend WithEvents btnDesactivar As Windows.Forms.Button
    Friend WithEvents btnRefrescar As Windows.Forms.Button
    Friend WithEvents grpListado As Windows.Forms.GroupBox
End Class
