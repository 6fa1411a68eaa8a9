<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Loguin
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Loguin))
        Me.PnlMain = New System.Windows.Forms.Panel()
        Me.CmdCancelar = New System.Windows.Forms.Button()
        Me.Cmdok = New System.Windows.Forms.Button()
        Me.TxtDato = New System.Windows.Forms.TextBox()
        Me.LblPassword = New System.Windows.Forms.Label()
        Me.LblUserName = New System.Windows.Forms.Label()
        Me.LblUsuario = New System.Windows.Forms.Label()
        Me.LblTitulo = New System.Windows.Forms.Label()
        Me.PnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlMain
        '
        Me.PnlMain.BackColor = System.Drawing.Color.White
        Me.PnlMain.Controls.Add(Me.CmdCancelar)
        Me.PnlMain.Controls.Add(Me.Cmdok)
        Me.PnlMain.Controls.Add(Me.TxtDato)
        Me.PnlMain.Controls.Add(Me.LblPassword)
        Me.PnlMain.Controls.Add(Me.LblUserName)
        Me.PnlMain.Controls.Add(Me.LblUsuario)
        Me.PnlMain.Controls.Add(Me.LblTitulo)
        Me.PnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlMain.Location = New System.Drawing.Point(0, 0)
        Me.PnlMain.Name = "PnlMain"
        Me.PnlMain.Size = New System.Drawing.Size(343, 199)
        Me.PnlMain.TabIndex = 0
        '
        'CmdCancelar
        '
        Me.CmdCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancelar.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.CmdCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancelar.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.CmdCancelar.ForeColor = System.Drawing.Color.Gray
        Me.CmdCancelar.Location = New System.Drawing.Point(178, 147)
        Me.CmdCancelar.Name = "CmdCancelar"
        Me.CmdCancelar.Size = New System.Drawing.Size(137, 33)
        Me.CmdCancelar.TabIndex = 2
        Me.CmdCancelar.Text = "Cancelar"
        '
        'Cmdok
        '
        Me.Cmdok.BackColor = System.Drawing.Color.SteelBlue
        Me.Cmdok.FlatAppearance.BorderSize = 0
        Me.Cmdok.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cmdok.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Cmdok.ForeColor = System.Drawing.Color.White
        Me.Cmdok.Location = New System.Drawing.Point(27, 147)
        Me.Cmdok.Name = "Cmdok"
        Me.Cmdok.Size = New System.Drawing.Size(137, 33)
        Me.Cmdok.TabIndex = 1
        Me.Cmdok.Text = "Ingresar"
        Me.Cmdok.UseVisualStyleBackColor = False
        '
        'TxtDato
        '
        Me.TxtDato.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.TxtDato.Location = New System.Drawing.Point(27, 101)
        Me.TxtDato.MaxLength = 50
        Me.TxtDato.Name = "TxtDato"
        Me.TxtDato.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.TxtDato.Size = New System.Drawing.Size(289, 27)
        Me.TxtDato.TabIndex = 0
        '
        'LblPassword
        '
        Me.LblPassword.AutoSize = True
        Me.LblPassword.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblPassword.ForeColor = System.Drawing.Color.Gray
        Me.LblPassword.Location = New System.Drawing.Point(27, 80)
        Me.LblPassword.Name = "LblPassword"
        Me.LblPassword.Size = New System.Drawing.Size(70, 15)
        Me.LblPassword.TabIndex = 3
        Me.LblPassword.Text = "Contrasena:"
        '
        'LblUserName
        '
        Me.LblUserName.AutoSize = True
        Me.LblUserName.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblUserName.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblUserName.Location = New System.Drawing.Point(94, 49)
        Me.LblUserName.Name = "LblUserName"
        Me.LblUserName.Size = New System.Drawing.Size(0, 19)
        Me.LblUserName.TabIndex = 4
        '
        'LblUsuario
        '
        Me.LblUsuario.AutoSize = True
        Me.LblUsuario.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblUsuario.ForeColor = System.Drawing.Color.Gray
        Me.LblUsuario.Location = New System.Drawing.Point(27, 50)
        Me.LblUsuario.Name = "LblUsuario"
        Me.LblUsuario.Size = New System.Drawing.Size(50, 15)
        Me.LblUsuario.TabIndex = 5
        Me.LblUsuario.Text = "Usuario:"
        '
        'LblTitulo
        '
        Me.LblTitulo.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitulo.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitulo.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblTitulo.Location = New System.Drawing.Point(0, 0)
        Me.LblTitulo.Name = "LblTitulo"
        Me.LblTitulo.Padding = New System.Windows.Forms.Padding(27, 0, 0, 0)
        Me.LblTitulo.Size = New System.Drawing.Size(343, 38)
        Me.LblTitulo.TabIndex = 6
        Me.LblTitulo.Text = "Control de acceso"
        Me.LblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Loguin
        '
        Me.AcceptButton = Me.Cmdok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CancelButton = Me.CmdCancelar
        Me.ClientSize = New System.Drawing.Size(343, 199)
        Me.Controls.Add(Me.PnlMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Loguin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Control de acceso"
        Me.PnlMain.ResumeLayout(False)
        Me.PnlMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PnlMain As Panel
    Friend WithEvents LblTitulo As Label
    Friend WithEvents LblUsuario As Label
    Friend WithEvents LblUserName As Label
    Friend WithEvents LblPassword As Label
    Friend WithEvents TxtDato As TextBox
    Friend WithEvents Cmdok As Button
    Friend WithEvents CmdCancelar As Button
End Class
