<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmAsignarModuloPerfiles
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PnlTop = New System.Windows.Forms.Panel()
        Me.LblModulo = New System.Windows.Forms.Label()
        Me.PnlAcciones = New System.Windows.Forms.Panel()
        Me.LblTitAcciones = New System.Windows.Forms.Label()
        Me.chkVer = New System.Windows.Forms.CheckBox()
        Me.chkInsertar = New System.Windows.Forms.CheckBox()
        Me.chkEditar = New System.Windows.Forms.CheckBox()
        Me.chkEliminar = New System.Windows.Forms.CheckBox()
        Me.LblTitPerfiles = New System.Windows.Forms.Label()
        Me.ClstPerfiles = New System.Windows.Forms.CheckedListBox()
        Me.btnSeleccionarTodos = New System.Windows.Forms.Button()
        Me.btnDeseleccionarTodos = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.PnlTop.SuspendLayout()
        Me.PnlAcciones.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlTop
        '
        Me.PnlTop.BackColor = System.Drawing.Color.FromArgb(12, 68, 124)
        Me.PnlTop.Controls.Add(Me.LblModulo)
        Me.PnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlTop.Padding = New System.Windows.Forms.Padding(16, 10, 16, 10)
        Me.PnlTop.Size = New System.Drawing.Size(480, 50)
        '
        'LblModulo
        '
        Me.LblModulo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblModulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblModulo.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblModulo.ForeColor = System.Drawing.Color.White
        Me.LblModulo.Text = "Asignar módulo"
        '
        'PnlAcciones
        '
        Me.PnlAcciones.BackColor = System.Drawing.Color.FromArgb(245, 247, 250)
        Me.PnlAcciones.Controls.Add(Me.chkEliminar)
        Me.PnlAcciones.Controls.Add(Me.chkEditar)
        Me.PnlAcciones.Controls.Add(Me.chkInsertar)
        Me.PnlAcciones.Controls.Add(Me.chkVer)
        Me.PnlAcciones.Controls.Add(Me.LblTitAcciones)
        Me.PnlAcciones.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlAcciones.Padding = New System.Windows.Forms.Padding(16, 10, 16, 10)
        Me.PnlAcciones.Location = New System.Drawing.Point(0, 50)
        Me.PnlAcciones.Size = New System.Drawing.Size(480, 70)
        '
        'LblTitAcciones
        '
        Me.LblTitAcciones.AutoSize = True
        Me.LblTitAcciones.Location = New System.Drawing.Point(16, 14)
        Me.LblTitAcciones.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitAcciones.Text = "Acciones permitidas:"
        '
        'chkVer
        '
        Me.chkVer.AutoSize = True
        Me.chkVer.Location = New System.Drawing.Point(16, 38)
        Me.chkVer.Text = "Ver"
        '
        'chkInsertar
        '
        Me.chkInsertar.AutoSize = True
        Me.chkInsertar.Location = New System.Drawing.Point(80, 38)
        Me.chkInsertar.Text = "Insertar"
        '
        'chkEditar
        '
        Me.chkEditar.AutoSize = True
        Me.chkEditar.Location = New System.Drawing.Point(180, 38)
        Me.chkEditar.Text = "Editar"
        '
        'chkEliminar
        '
        Me.chkEliminar.AutoSize = True
        Me.chkEliminar.Location = New System.Drawing.Point(260, 38)
        Me.chkEliminar.Text = "Eliminar"
        '
        'LblTitPerfiles
        '
        Me.LblTitPerfiles.AutoSize = True
        Me.LblTitPerfiles.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitPerfiles.ForeColor = System.Drawing.Color.FromArgb(12, 68, 124)
        Me.LblTitPerfiles.Location = New System.Drawing.Point(16, 130)
        Me.LblTitPerfiles.Text = "Asignar a los siguientes perfiles:"
        '
        'ClstPerfiles
        '
        Me.ClstPerfiles.CheckOnClick = True
        Me.ClstPerfiles.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ClstPerfiles.IntegralHeight = False
        Me.ClstPerfiles.Location = New System.Drawing.Point(16, 154)
        Me.ClstPerfiles.Size = New System.Drawing.Size(450, 230)
        '
        'btnSeleccionarTodos
        '
        Me.btnSeleccionarTodos.Location = New System.Drawing.Point(16, 392)
        Me.btnSeleccionarTodos.Size = New System.Drawing.Size(110, 28)
        Me.btnSeleccionarTodos.Text = "Marcar todos"
        '
        'btnDeseleccionarTodos
        '
        Me.btnDeseleccionarTodos.Location = New System.Drawing.Point(132, 392)
        Me.btnDeseleccionarTodos.Size = New System.Drawing.Size(120, 28)
        Me.btnDeseleccionarTodos.Text = "Desmarcar todos"
        '
        'btnAceptar
        '
        Me.btnAceptar.BackColor = System.Drawing.Color.FromArgb(12, 68, 124)
        Me.btnAceptar.FlatAppearance.BorderSize = 0
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAceptar.Font = New System.Drawing.Font("Segoe UI Semibold", 9.5!)
        Me.btnAceptar.ForeColor = System.Drawing.Color.White
        Me.btnAceptar.Location = New System.Drawing.Point(282, 432)
        Me.btnAceptar.Size = New System.Drawing.Size(95, 32)
        Me.btnAceptar.Text = "💾 Guardar"
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'btnCancelar
        '
        Me.btnCancelar.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.btnCancelar.FlatAppearance.BorderSize = 1
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelar.Location = New System.Drawing.Point(383, 432)
        Me.btnCancelar.Size = New System.Drawing.Size(85, 32)
        Me.btnCancelar.Text = "Cancelar"
        '
        'frmAsignarModuloPerfiles
        '
        Me.AcceptButton = Me.btnAceptar
        Me.CancelButton = Me.btnCancelar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(480, 480)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnDeseleccionarTodos)
        Me.Controls.Add(Me.btnSeleccionarTodos)
        Me.Controls.Add(Me.ClstPerfiles)
        Me.Controls.Add(Me.LblTitPerfiles)
        Me.Controls.Add(Me.PnlAcciones)
        Me.Controls.Add(Me.PnlTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAsignarModuloPerfiles"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Asignar módulo a perfiles"
        Me.PnlTop.ResumeLayout(False)
        Me.PnlAcciones.ResumeLayout(False)
        Me.PnlAcciones.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PnlTop As System.Windows.Forms.Panel
    Friend WithEvents LblModulo As System.Windows.Forms.Label
    Friend WithEvents PnlAcciones As System.Windows.Forms.Panel
    Friend WithEvents LblTitAcciones As System.Windows.Forms.Label
    Friend WithEvents chkVer As System.Windows.Forms.CheckBox
    Friend WithEvents chkInsertar As System.Windows.Forms.CheckBox
    Friend WithEvents chkEditar As System.Windows.Forms.CheckBox
    Friend WithEvents chkEliminar As System.Windows.Forms.CheckBox
    Friend WithEvents LblTitPerfiles As System.Windows.Forms.Label
    Friend WithEvents ClstPerfiles As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccionarTodos As System.Windows.Forms.Button
    Friend WithEvents btnDeseleccionarTodos As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
End Class
