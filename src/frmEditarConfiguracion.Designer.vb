<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEditarConfiguracion
    Inherits System.Windows.Forms.Form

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
        Me.tableMain = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTipoCompra = New System.Windows.Forms.Label()
        Me.cmbTipoCompra = New System.Windows.Forms.ComboBox()
        Me.lblNivel = New System.Windows.Forms.Label()
        Me.nudNivel = New System.Windows.Forms.NumericUpDown()
        Me.lblMontoMin = New System.Windows.Forms.Label()
        Me.txtMontoMin = New System.Windows.Forms.TextBox()
        Me.lblMontoMax = New System.Windows.Forms.Label()
        Me.txtMontoMax = New System.Windows.Forms.TextBox()
        Me.lblRolAprobador = New System.Windows.Forms.Label()
        Me.cmbRolAprobador = New System.Windows.Forms.ComboBox()
        Me.lblUsuario = New System.Windows.Forms.Label()
        Me.cmbUsuario = New System.Windows.Forms.ComboBox()
        Me.lblActivo = New System.Windows.Forms.Label()
        Me.chkActivo = New System.Windows.Forms.CheckBox()
        Me.lblObservaciones = New System.Windows.Forms.Label()
        Me.txtObservaciones = New System.Windows.Forms.TextBox()
        Me.pnlBotones = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.tableMain.SuspendLayout()
        CType(Me.nudNivel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'tableMain
        '
        Me.tableMain.ColumnCount = 2
        Me.tableMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.tableMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.tableMain.Controls.Add(Me.lblTipoCompra, 0, 0)
        Me.tableMain.Controls.Add(Me.cmbTipoCompra, 1, 0)
        Me.tableMain.Controls.Add(Me.lblNivel, 0, 1)
        Me.tableMain.Controls.Add(Me.nudNivel, 1, 1)
        Me.tableMain.Controls.Add(Me.lblMontoMin, 0, 2)
        Me.tableMain.Controls.Add(Me.txtMontoMin, 1, 2)
        Me.tableMain.Controls.Add(Me.lblMontoMax, 0, 3)
        Me.tableMain.Controls.Add(Me.txtMontoMax, 1, 3)
        Me.tableMain.Controls.Add(Me.lblRolAprobador, 0, 4)
        Me.tableMain.Controls.Add(Me.cmbRolAprobador, 1, 4)
        Me.tableMain.Controls.Add(Me.lblUsuario, 0, 5)
        Me.tableMain.Controls.Add(Me.cmbUsuario, 1, 5)
        Me.tableMain.Controls.Add(Me.lblActivo, 0, 6)
        Me.tableMain.Controls.Add(Me.chkActivo, 1, 6)
        Me.tableMain.Controls.Add(Me.lblObservaciones, 0, 7)
        Me.tableMain.Controls.Add(Me.txtObservaciones, 1, 7)
        Me.tableMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tableMain.Location = New System.Drawing.Point(0, 0)
        Me.tableMain.Name = "tableMain"
        Me.tableMain.Padding = New System.Windows.Forms.Padding(20)
        Me.tableMain.RowCount = 8
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tableMain.Size = New System.Drawing.Size(600, 430)
        Me.tableMain.TabIndex = 0
        '
        'lblTipoCompra
        '
        Me.lblTipoCompra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTipoCompra.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoCompra.Location = New System.Drawing.Point(23, 20)
        Me.lblTipoCompra.Name = "lblTipoCompra"
        Me.lblTipoCompra.Size = New System.Drawing.Size(190, 40)
        Me.lblTipoCompra.TabIndex = 0
        Me.lblTipoCompra.Text = "Tipo de Compra:"
        Me.lblTipoCompra.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbTipoCompra
        '
        Me.cmbTipoCompra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbTipoCompra.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoCompra.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoCompra.FormattingEnabled = True
        Me.cmbTipoCompra.Items.AddRange(New Object() {"BIENES", "SERVICIOS", "OBRAS", "SUMINISTROS", "OTROS"})
        Me.cmbTipoCompra.Location = New System.Drawing.Point(219, 23)
        Me.cmbTipoCompra.Name = "cmbTipoCompra"
        Me.cmbTipoCompra.Size = New System.Drawing.Size(358, 25)
        Me.cmbTipoCompra.TabIndex = 1
        '
        'lblNivel
        '
        Me.lblNivel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNivel.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNivel.Location = New System.Drawing.Point(23, 60)
        Me.lblNivel.Name = "lblNivel"
        Me.lblNivel.Size = New System.Drawing.Size(190, 40)
        Me.lblNivel.TabIndex = 2
        Me.lblNivel.Text = "Nivel de Aprobación:"
        Me.lblNivel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'nudNivel
        '
        Me.nudNivel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudNivel.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudNivel.Location = New System.Drawing.Point(219, 63)
        Me.nudNivel.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudNivel.Name = "nudNivel"
        Me.nudNivel.Size = New System.Drawing.Size(358, 25)
        Me.nudNivel.TabIndex = 3
        Me.nudNivel.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblMontoMin
        '
        Me.lblMontoMin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMontoMin.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMontoMin.Location = New System.Drawing.Point(23, 100)
        Me.lblMontoMin.Name = "lblMontoMin"
        Me.lblMontoMin.Size = New System.Drawing.Size(190, 40)
        Me.lblMontoMin.TabIndex = 4
        Me.lblMontoMin.Text = "Monto Mínimo ($):"
        Me.lblMontoMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMontoMin
        '
        Me.txtMontoMin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMontoMin.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMontoMin.Location = New System.Drawing.Point(219, 103)
        Me.txtMontoMin.Name = "txtMontoMin"
        Me.txtMontoMin.Size = New System.Drawing.Size(358, 25)
        Me.txtMontoMin.TabIndex = 5
        '
        'lblMontoMax
        '
        Me.lblMontoMax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMontoMax.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMontoMax.Location = New System.Drawing.Point(23, 140)
        Me.lblMontoMax.Name = "lblMontoMax"
        Me.lblMontoMax.Size = New System.Drawing.Size(190, 40)
        Me.lblMontoMax.TabIndex = 6
        Me.lblMontoMax.Text = "Monto Máximo ($):"
        Me.lblMontoMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMontoMax
        '
        Me.txtMontoMax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMontoMax.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMontoMax.Location = New System.Drawing.Point(219, 143)
        Me.txtMontoMax.Name = "txtMontoMax"
        Me.txtMontoMax.Size = New System.Drawing.Size(358, 25)
        Me.txtMontoMax.TabIndex = 7
        '
        'lblRolAprobador
        '
        Me.lblRolAprobador.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRolAprobador.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRolAprobador.Location = New System.Drawing.Point(23, 180)
        Me.lblRolAprobador.Name = "lblRolAprobador"
        Me.lblRolAprobador.Size = New System.Drawing.Size(190, 40)
        Me.lblRolAprobador.TabIndex = 8
        Me.lblRolAprobador.Text = "Rol Aprobador:"
        Me.lblRolAprobador.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbRolAprobador
        '
        Me.cmbRolAprobador.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbRolAprobador.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRolAprobador.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbRolAprobador.FormattingEnabled = True
        Me.cmbRolAprobador.Items.AddRange(New Object() {"GERENTE_AREA", "DIRECTOR_FINANCIERO", "GERENTE_GENERAL", "COMPRAS", "FINANZAS"})
        Me.cmbRolAprobador.Location = New System.Drawing.Point(219, 183)
        Me.cmbRolAprobador.Name = "cmbRolAprobador"
        Me.cmbRolAprobador.Size = New System.Drawing.Size(358, 25)
        Me.cmbRolAprobador.TabIndex = 9
        '
        'lblUsuario
        '
        Me.lblUsuario.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblUsuario.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUsuario.Location = New System.Drawing.Point(23, 220)
        Me.lblUsuario.Name = "lblUsuario"
        Me.lblUsuario.Size = New System.Drawing.Size(190, 40)
        Me.lblUsuario.TabIndex = 10
        Me.lblUsuario.Text = "Usuario Asignado:"
        Me.lblUsuario.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbUsuario
        '
        Me.cmbUsuario.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbUsuario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUsuario.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbUsuario.FormattingEnabled = True
        Me.cmbUsuario.Location = New System.Drawing.Point(219, 223)
        Me.cmbUsuario.Name = "cmbUsuario"
        Me.cmbUsuario.Size = New System.Drawing.Size(358, 25)
        Me.cmbUsuario.TabIndex = 11
        '
        'lblActivo
        '
        Me.lblActivo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblActivo.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActivo.Location = New System.Drawing.Point(23, 260)
        Me.lblActivo.Name = "lblActivo"
        Me.lblActivo.Size = New System.Drawing.Size(190, 40)
        Me.lblActivo.TabIndex = 12
        Me.lblActivo.Text = "Activo:"
        Me.lblActivo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkActivo
        '
        Me.chkActivo.AutoSize = True
        Me.chkActivo.Checked = True
        Me.chkActivo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkActivo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkActivo.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkActivo.Location = New System.Drawing.Point(219, 263)
        Me.chkActivo.Name = "chkActivo"
        Me.chkActivo.Size = New System.Drawing.Size(358, 34)
        Me.chkActivo.TabIndex = 13
        Me.chkActivo.UseVisualStyleBackColor = True
        '
        'lblObservaciones
        '
        Me.lblObservaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblObservaciones.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObservaciones.Location = New System.Drawing.Point(23, 300)
        Me.lblObservaciones.Name = "lblObservaciones"
        Me.lblObservaciones.Size = New System.Drawing.Size(190, 110)
        Me.lblObservaciones.TabIndex = 14
        Me.lblObservaciones.Text = "Observaciones:"
        Me.lblObservaciones.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtObservaciones
        '
        Me.txtObservaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtObservaciones.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObservaciones.Location = New System.Drawing.Point(219, 303)
        Me.txtObservaciones.Multiline = True
        Me.txtObservaciones.Name = "txtObservaciones"
        Me.txtObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObservaciones.Size = New System.Drawing.Size(358, 104)
        Me.txtObservaciones.TabIndex = 15
        '
        'pnlBotones
        '
        Me.pnlBotones.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlBotones.Controls.Add(Me.btnCancelar)
        Me.pnlBotones.Controls.Add(Me.btnGuardar)
        Me.pnlBotones.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBotones.Location = New System.Drawing.Point(0, 430)
        Me.pnlBotones.Name = "pnlBotones"
        Me.pnlBotones.Size = New System.Drawing.Size(600, 70)
        Me.pnlBotones.TabIndex = 1
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(330, 15)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(120, 40)
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnGuardar
        '
        Me.btnGuardar.BackColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(113, Byte), Integer))
        Me.btnGuardar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGuardar.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuardar.ForeColor = System.Drawing.Color.White
        Me.btnGuardar.Location = New System.Drawing.Point(200, 15)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(120, 40)
        Me.btnGuardar.TabIndex = 0
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = False
        '
        'frmEditarConfiguracion
        '
        Me.AcceptButton = Me.btnGuardar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(600, 500)
        Me.Controls.Add(Me.tableMain)
        Me.Controls.Add(Me.pnlBotones)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditarConfiguracion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Editar Configuración"
        Me.tableMain.ResumeLayout(False)
        Me.tableMain.PerformLayout()
        CType(Me.nudNivel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tableMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblTipoCompra As System.Windows.Forms.Label
    Friend WithEvents cmbTipoCompra As System.Windows.Forms.ComboBox
    Friend WithEvents lblNivel As System.Windows.Forms.Label
    Friend WithEvents nudNivel As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMontoMin As System.Windows.Forms.Label
    Friend WithEvents txtMontoMin As System.Windows.Forms.TextBox
    Friend WithEvents lblMontoMax As System.Windows.Forms.Label
    Friend WithEvents txtMontoMax As System.Windows.Forms.TextBox
    Friend WithEvents lblRolAprobador As System.Windows.Forms.Label
    Friend WithEvents cmbRolAprobador As System.Windows.Forms.ComboBox
    Friend WithEvents lblUsuario As System.Windows.Forms.Label
    Friend WithEvents cmbUsuario As System.Windows.Forms.ComboBox
    Friend WithEvents lblActivo As System.Windows.Forms.Label
    Friend WithEvents chkActivo As System.Windows.Forms.CheckBox
    Friend WithEvents lblObservaciones As System.Windows.Forms.Label
    Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox
    Friend WithEvents pnlBotones As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
End Class
