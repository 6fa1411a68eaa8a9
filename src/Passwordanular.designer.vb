<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Passwordanular
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.components = New System.ComponentModel.Container()
        Me.imgm = New System.Windows.Forms.ImageList(Me.components)
        Me.TxtPassact = New System.Windows.Forms.TextBox()
        Me.TxtPassnew = New System.Windows.Forms.TextBox()
        Me.TxtRepePas = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.NumPAD1 = New RalraLio.NumPAD()
        Me.SuspendLayout()
        '
        'imgm
        '
        Me.imgm.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgm.ImageSize = New System.Drawing.Size(64, 64)
        Me.imgm.TransparentColor = System.Drawing.Color.Transparent
        '
        'TxtPassact
        '
        Me.TxtPassact.BackColor = System.Drawing.Color.Red
        Me.TxtPassact.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPassact.Location = New System.Drawing.Point(215, 12)
        Me.TxtPassact.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TxtPassact.Name = "TxtPassact"
        Me.TxtPassact.Size = New System.Drawing.Size(305, 30)
        Me.TxtPassact.TabIndex = 0
        Me.TxtPassact.UseSystemPasswordChar = True
        '
        'TxtPassnew
        '
        Me.TxtPassnew.Enabled = False
        Me.TxtPassnew.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPassnew.Location = New System.Drawing.Point(215, 52)
        Me.TxtPassnew.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TxtPassnew.Name = "TxtPassnew"
        Me.TxtPassnew.Size = New System.Drawing.Size(305, 30)
        Me.TxtPassnew.TabIndex = 1
        Me.TxtPassnew.UseSystemPasswordChar = True
        '
        'TxtRepePas
        '
        Me.TxtRepePas.Enabled = False
        Me.TxtRepePas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtRepePas.Location = New System.Drawing.Point(215, 87)
        Me.TxtRepePas.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TxtRepePas.Name = "TxtRepePas"
        Me.TxtRepePas.Size = New System.Drawing.Size(305, 30)
        Me.TxtRepePas.TabIndex = 2
        Me.TxtRepePas.UseSystemPasswordChar = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(36, 22)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 17)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Password Actual"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(36, 62)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(114, 17)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Nuevo Password"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(36, 97)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(119, 17)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Repetir Password"
        '
        'NumPAD1
        '
        Me.NumPAD1.Location = New System.Drawing.Point(14, 126)
        Me.NumPAD1.Margin = New System.Windows.Forms.Padding(5)
        Me.NumPAD1.Name = "NumPAD1"
        Me.NumPAD1.Size = New System.Drawing.Size(525, 427)
        Me.NumPAD1.TabIndex = 3
        '
        'Password
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(544, 538)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumPAD1)
        Me.Controls.Add(Me.TxtRepePas)
        Me.Controls.Add(Me.TxtPassnew)
        Me.Controls.Add(Me.TxtPassact)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "Password"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents imgm As ImageList
    Friend WithEvents TxtPassact As TextBox
    Friend WithEvents TxtPassnew As TextBox
    Friend WithEvents TxtRepePas As TextBox
    Friend WithEvents NumPAD1 As NumPAD
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
End Class
