<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ValidarTarjeta
    Inherits Qios.DevSuite.Components.Ribbon.QRibbonForm

    'Form overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtCard = New System.Windows.Forms.TextBox()
        Me.CmdValidar = New System.Windows.Forms.Button()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.Tm = New System.Windows.Forms.Timer(Me.components)
        Me.optCard = New System.Windows.Forms.RadioButton()
        Me.optCupon = New System.Windows.Forms.RadioButton()
        Me.dtCupon = New System.Windows.Forms.ComboBox()
        Me.Lblestado = New System.Windows.Forms.Label()
        Me.Lblbanco = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LblOferta = New System.Windows.Forms.TextBox()
        Me.LblNom = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(22, 84)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(145, 22)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "BIN de tarjeta"
        '
        'TxtCard
        '
        Me.TxtCard.Location = New System.Drawing.Point(173, 84)
        Me.TxtCard.Name = "TxtCard"
        Me.TxtCard.Size = New System.Drawing.Size(378, 22)
        Me.TxtCard.TabIndex = 1
        '
        'CmdValidar
        '
        Me.CmdValidar.Enabled = False
        Me.CmdValidar.Location = New System.Drawing.Point(173, 355)
        Me.CmdValidar.Name = "CmdValidar"
        Me.CmdValidar.Size = New System.Drawing.Size(186, 47)
        Me.CmdValidar.TabIndex = 2
        Me.CmdValidar.Text = "Aceptar"
        Me.CmdValidar.UseVisualStyleBackColor = True
        '
        'CmdSalir
        '
        Me.CmdSalir.Location = New System.Drawing.Point(365, 355)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(186, 47)
        Me.CmdSalir.TabIndex = 8
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'Tm
        '
        Me.Tm.Enabled = True
        '
        'optCard
        '
        Me.optCard.AutoSize = True
        Me.optCard.Checked = True
        Me.optCard.Location = New System.Drawing.Point(173, 24)
        Me.optCard.Name = "optCard"
        Me.optCard.Size = New System.Drawing.Size(74, 21)
        Me.optCard.TabIndex = 10
        Me.optCard.TabStop = True
        Me.optCard.Text = "Tarjeta"
        Me.optCard.UseVisualStyleBackColor = True
        '
        'optCupon
        '
        Me.optCupon.AutoSize = True
        Me.optCupon.Location = New System.Drawing.Point(354, 24)
        Me.optCupon.Name = "optCupon"
        Me.optCupon.Size = New System.Drawing.Size(70, 21)
        Me.optCupon.TabIndex = 11
        Me.optCupon.Text = "Cupon"
        Me.optCupon.UseVisualStyleBackColor = True
        '
        'dtCupon
        '
        Me.dtCupon.FormattingEnabled = True
        Me.dtCupon.Location = New System.Drawing.Point(173, 112)
        Me.dtCupon.Name = "dtCupon"
        Me.dtCupon.Size = New System.Drawing.Size(378, 24)
        Me.dtCupon.TabIndex = 12
        '
        'Lblestado
        '
        Me.Lblestado.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Lblestado.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lblestado.Location = New System.Drawing.Point(173, 169)
        Me.Lblestado.Name = "Lblestado"
        Me.Lblestado.Size = New System.Drawing.Size(378, 27)
        Me.Lblestado.TabIndex = 13
        Me.Lblestado.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Lblbanco
        '
        Me.Lblbanco.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Lblbanco.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lblbanco.Location = New System.Drawing.Point(173, 139)
        Me.Lblbanco.Name = "Lblbanco"
        Me.Lblbanco.Size = New System.Drawing.Size(378, 27)
        Me.Lblbanco.TabIndex = 14
        Me.Lblbanco.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(22, 115)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(145, 22)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Marca de tarjeta"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(22, 143)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(145, 22)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Banco Emisor"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(22, 174)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(145, 22)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Estado"
        '
        'LblOferta
        '
        Me.LblOferta.Location = New System.Drawing.Point(12, 232)
        Me.LblOferta.Multiline = True
        Me.LblOferta.Name = "LblOferta"
        Me.LblOferta.Size = New System.Drawing.Size(538, 117)
        Me.LblOferta.TabIndex = 18
        '
        'LblNom
        '
        Me.LblNom.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.LblNom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblNom.Location = New System.Drawing.Point(173, 199)
        Me.LblNom.Name = "LblNom"
        Me.LblNom.Size = New System.Drawing.Size(378, 27)
        Me.LblNom.TabIndex = 19
        Me.LblNom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(22, 201)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(145, 22)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Propietario/Titular"
        '
        'ValidarTarjeta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(573, 433)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.LblNom)
        Me.Controls.Add(Me.LblOferta)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Lblbanco)
        Me.Controls.Add(Me.Lblestado)
        Me.Controls.Add(Me.dtCupon)
        Me.Controls.Add(Me.optCupon)
        Me.Controls.Add(Me.optCard)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdValidar)
        Me.Controls.Add(Me.TxtCard)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "ValidarTarjeta"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ValidarTarjeta"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents TxtCard As TextBox
    Friend WithEvents CmdValidar As Button
    Friend WithEvents CmdSalir As Button
    Friend WithEvents Tm As Timer
    Friend WithEvents optCard As RadioButton
    Friend WithEvents optCupon As RadioButton
    Friend WithEvents dtCupon As ComboBox
    Friend WithEvents Lblestado As Label
    Friend WithEvents Lblbanco As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents LblOferta As TextBox
    Friend WithEvents LblNom As Label
    Friend WithEvents Label4 As Label
End Class
