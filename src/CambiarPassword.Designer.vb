<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CambiarPassword
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PnlMain = New System.Windows.Forms.Panel()
        Me.LblTitulo = New System.Windows.Forms.Label()
        Me.LblUsuario = New System.Windows.Forms.Label()
        Me.LblUserName = New System.Windows.Forms.Label()
        Me.LblActual = New System.Windows.Forms.Label()
        Me.TxtActual = New System.Windows.Forms.TextBox()
        Me.LblNueva = New System.Windows.Forms.Label()
        Me.TxtNueva = New System.Windows.Forms.TextBox()
        Me.LblConfirma = New System.Windows.Forms.Label()
        Me.TxtConfirma = New System.Windows.Forms.TextBox()
        Me.LblIndicador = New System.Windows.Forms.Label()
        Me.CmdGuardar = New System.Windows.Forms.Button()
        Me.CmdCancelar = New System.Windows.Forms.Button()
        Me.PnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlMain
        '
        Me.PnlMain.BackColor = System.Drawing.Color.White
        Me.PnlMain.Controls.Add(Me.LblTitulo)
        Me.PnlMain.Controls.Add(Me.LblUsuario)
        Me.PnlMain.Controls.Add(Me.LblUserName)
        Me.PnlMain.Controls.Add(Me.LblActual)
        Me.PnlMain.Controls.Add(Me.TxtActual)
        Me.PnlMain.Controls.Add(Me.LblNueva)
        Me.PnlMain.Controls.Add(Me.TxtNueva)
        Me.PnlMain.Controls.Add(Me.LblConfirma)
        Me.PnlMain.Controls.Add(Me.TxtConfirma)
        Me.PnlMain.Controls.Add(Me.LblIndicador)
        Me.PnlMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlMain.Location = New System.Drawing.Point(0, 0)
        Me.PnlMain.Name = "PnlMain"
        Me.PnlMain.Size = New System.Drawing.Size(400, 230)
        Me.PnlMain.TabIndex = 0
        '
        'LblTitulo
        '
        Me.LblTitulo.BackColor = System.Drawing.Color.SteelBlue
        Me.LblTitulo.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitulo.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitulo.ForeColor = System.Drawing.Color.White
        Me.LblTitulo.Location = New System.Drawing.Point(0, 0)
        Me.LblTitulo.Name = "LblTitulo"
        Me.LblTitulo.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.LblTitulo.Size = New System.Drawing.Size(400, 36)
        Me.LblTitulo.TabIndex = 0
        Me.LblTitulo.Text = "Cambiar contrase" & Global.Microsoft.VisualBasic.ChrW(241) & "a"
        Me.LblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblUsuario
        '
        Me.LblUsuario.AutoSize = True
        Me.LblUsuario.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblUsuario.ForeColor = System.Drawing.Color.Gray
        Me.LblUsuario.Location = New System.Drawing.Point(20, 48)
        Me.LblUsuario.Name = "LblUsuario"
        Me.LblUsuario.Size = New System.Drawing.Size(52, 15)
        Me.LblUsuario.TabIndex = 1
        Me.LblUsuario.Text = "Usuario:"
        '
        'LblUserName
        '
        Me.LblUserName.AutoSize = True
        Me.LblUserName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblUserName.Location = New System.Drawing.Point(90, 48)
        Me.LblUserName.Name = "LblUserName"
        Me.LblUserName.Size = New System.Drawing.Size(60, 15)
        Me.LblUserName.TabIndex = 2
        Me.LblUserName.Text = "usuario"
        '
        'LblActual
        '
        Me.LblActual.AutoSize = True
        Me.LblActual.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblActual.Location = New System.Drawing.Point(20, 80)
        Me.LblActual.Name = "LblActual"
        Me.LblActual.Size = New System.Drawing.Size(116, 15)
        Me.LblActual.TabIndex = 3
        Me.LblActual.Text = "Contrase" & Global.Microsoft.VisualBasic.ChrW(241) & "a actual:"
        '
        'TxtActual
        '
        Me.TxtActual.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TxtActual.Location = New System.Drawing.Point(160, 77)
        Me.TxtActual.MaxLength = 50
        Me.TxtActual.Name = "TxtActual"
        Me.TxtActual.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtActual.Size = New System.Drawing.Size(210, 23)
        Me.TxtActual.TabIndex = 0
        '
        'LblNueva
        '
        Me.LblNueva.AutoSize = True
        Me.LblNueva.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblNueva.Location = New System.Drawing.Point(20, 115)
        Me.LblNueva.Name = "LblNueva"
        Me.LblNueva.Size = New System.Drawing.Size(110, 15)
        Me.LblNueva.TabIndex = 4
        Me.LblNueva.Text = "Nueva contrase" & Global.Microsoft.VisualBasic.ChrW(241) & "a:"
        '
        'TxtNueva
        '
        Me.TxtNueva.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TxtNueva.Location = New System.Drawing.Point(160, 112)
        Me.TxtNueva.MaxLength = 50
        Me.TxtNueva.Name = "TxtNueva"
        Me.TxtNueva.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtNueva.Size = New System.Drawing.Size(210, 23)
        Me.TxtNueva.TabIndex = 1
        '
        'LblConfirma
        '
        Me.LblConfirma.AutoSize = True
        Me.LblConfirma.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblConfirma.Location = New System.Drawing.Point(20, 150)
        Me.LblConfirma.Name = "LblConfirma"
        Me.LblConfirma.Size = New System.Drawing.Size(130, 15)
        Me.LblConfirma.TabIndex = 5
        Me.LblConfirma.Text = "Confirmar contrase" & Global.Microsoft.VisualBasic.ChrW(241) & "a:"
        '
        'TxtConfirma
        '
        Me.TxtConfirma.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TxtConfirma.Location = New System.Drawing.Point(160, 147)
        Me.TxtConfirma.MaxLength = 50
        Me.TxtConfirma.Name = "TxtConfirma"
        Me.TxtConfirma.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtConfirma.Size = New System.Drawing.Size(210, 23)
        Me.TxtConfirma.TabIndex = 2
        '
        'LblIndicador
        '
        Me.LblIndicador.AutoSize = True
        Me.LblIndicador.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.LblIndicador.ForeColor = System.Drawing.Color.Gray
        Me.LblIndicador.Location = New System.Drawing.Point(160, 175)
        Me.LblIndicador.Name = "LblIndicador"
        Me.LblIndicador.Size = New System.Drawing.Size(0, 13)
        Me.LblIndicador.TabIndex = 6
        '
        'CmdGuardar
        '
        Me.CmdGuardar.BackColor = System.Drawing.Color.SteelBlue
        Me.CmdGuardar.FlatAppearance.BorderSize = 0
        Me.CmdGuardar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdGuardar.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.CmdGuardar.ForeColor = System.Drawing.Color.White
        Me.CmdGuardar.Location = New System.Drawing.Point(195, 238)
        Me.CmdGuardar.Name = "CmdGuardar"
        Me.CmdGuardar.Size = New System.Drawing.Size(90, 28)
        Me.CmdGuardar.TabIndex = 3
        Me.CmdGuardar.Text = "Guardar"
        Me.CmdGuardar.UseVisualStyleBackColor = False
        '
        'CmdCancelar
        '
        Me.CmdCancelar.FlatAppearance.BorderColor = System.Drawing.Color.SteelBlue
        Me.CmdCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancelar.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.CmdCancelar.Location = New System.Drawing.Point(295, 238)
        Me.CmdCancelar.Name = "CmdCancelar"
        Me.CmdCancelar.Size = New System.Drawing.Size(90, 28)
        Me.CmdCancelar.TabIndex = 4
        Me.CmdCancelar.Text = "Cancelar"
        Me.CmdCancelar.UseVisualStyleBackColor = True
        '
        'CambiarPassword
        '
        Me.AcceptButton = Me.CmdGuardar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CmdCancelar
        Me.ClientSize = New System.Drawing.Size(400, 278)
        Me.Controls.Add(Me.PnlMain)
        Me.Controls.Add(Me.CmdGuardar)
        Me.Controls.Add(Me.CmdCancelar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CambiarPassword"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cambiar contrase" & Global.Microsoft.VisualBasic.ChrW(241) & "a"
        Me.PnlMain.ResumeLayout(False)
        Me.PnlMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PnlMain As Panel
    Friend WithEvents LblTitulo As Label
    Friend WithEvents LblUsuario As Label
    Friend WithEvents LblUserName As Label
    Friend WithEvents LblActual As Label
    Friend WithEvents TxtActual As TextBox
    Friend WithEvents LblNueva As Label
    Friend WithEvents TxtNueva As TextBox
    Friend WithEvents LblConfirma As Label
    Friend WithEvents TxtConfirma As TextBox
    Friend WithEvents LblIndicador As Label
    Friend WithEvents CmdGuardar As Button
    Friend WithEvents CmdCancelar As Button
End Class
