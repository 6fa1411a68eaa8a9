<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Usuario
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Usuario))
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.CmdAceptar = New System.Windows.Forms.Button()
        Me.CmdClonar = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.QTabPage1 = New System.Windows.Forms.TabPage()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtDir = New System.Windows.Forms.TextBox()
        Me.ChkEst = New System.Windows.Forms.CheckBox()
        Me.LblAut = New System.Windows.Forms.Label()
        Me.pic_foto = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmdExaminar = New System.Windows.Forms.Button()
        Me.TxtId = New System.Windows.Forms.TextBox()
        Me.TxtNomb = New System.Windows.Forms.TextBox()
        Me.chkadmin = New System.Windows.Forms.CheckBox()
        Me.TxtRepass = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtPass = New System.Windows.Forms.TextBox()
        Me.QTabPage2 = New System.Windows.Forms.TabPage()
        Me.gpbd = New System.Windows.Forms.GroupBox()
        Me.QTabPage3 = New System.Windows.Forms.TabPage()
        Me.lstDetalle = New System.Windows.Forms.ListView()
        Me.TabControl1.SuspendLayout()
        Me.QTabPage1.SuspendLayout()
        CType(Me.pic_foto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.QTabPage2.SuspendLayout()
        Me.QTabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmdSalir
        '
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdSalir.Location = New System.Drawing.Point(584, 446)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(93, 29)
        Me.CmdSalir.TabIndex = 26
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'CmdAceptar
        '
        Me.CmdAceptar.Image = CType(resources.GetObject("CmdAceptar.Image"), System.Drawing.Image)
        Me.CmdAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdAceptar.Location = New System.Drawing.Point(476, 446)
        Me.CmdAceptar.Name = "CmdAceptar"
        Me.CmdAceptar.Size = New System.Drawing.Size(93, 29)
        Me.CmdAceptar.TabIndex = 25
        Me.CmdAceptar.Text = "Guardar"
        Me.CmdAceptar.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.CmdAceptar.UseVisualStyleBackColor = True
        '
        'CmdClonar
        '
        Me.CmdClonar.Location = New System.Drawing.Point(368, 446)
        Me.CmdClonar.Name = "CmdClonar"
        Me.CmdClonar.Size = New System.Drawing.Size(93, 29)
        Me.CmdClonar.TabIndex = 24
        Me.CmdClonar.Text = "Clonar"
        Me.CmdClonar.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.CmdClonar.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.QTabPage1)
        Me.TabControl1.Controls.Add(Me.QTabPage2)
        Me.TabControl1.Controls.Add(Me.QTabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(706, 438)
        Me.TabControl1.TabIndex = 28
        '
        'QTabPage1
        '
        Me.QTabPage1.Controls.Add(Me.Label5)
        Me.QTabPage1.Controls.Add(Me.TxtDir)
        Me.QTabPage1.Controls.Add(Me.ChkEst)
        Me.QTabPage1.Controls.Add(Me.LblAut)
        Me.QTabPage1.Controls.Add(Me.pic_foto)
        Me.QTabPage1.Controls.Add(Me.Label1)
        Me.QTabPage1.Controls.Add(Me.Label2)
        Me.QTabPage1.Controls.Add(Me.CmdExaminar)
        Me.QTabPage1.Controls.Add(Me.TxtId)
        Me.QTabPage1.Controls.Add(Me.TxtNomb)
        Me.QTabPage1.Controls.Add(Me.chkadmin)
        Me.QTabPage1.Controls.Add(Me.TxtRepass)
        Me.QTabPage1.Controls.Add(Me.Label4)
        Me.QTabPage1.Controls.Add(Me.Label3)
        Me.QTabPage1.Controls.Add(Me.TxtPass)
        Me.QTabPage1.Location = New System.Drawing.Point(4, 24)
        Me.QTabPage1.Name = "QTabPage1"
        Me.QTabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.QTabPage1.Size = New System.Drawing.Size(698, 410)
        Me.QTabPage1.TabIndex = 0
        Me.QTabPage1.Text = "Usuario"
        Me.QTabPage1.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 121)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 15)
        Me.Label5.TabIndex = 74
        Me.Label5.Text = "Dirección"
        '
        'TxtDir
        '
        Me.TxtDir.Location = New System.Drawing.Point(134, 118)
        Me.TxtDir.Name = "TxtDir"
        Me.TxtDir.Size = New System.Drawing.Size(359, 23)
        Me.TxtDir.TabIndex = 4
        '
        'ChkEst
        '
        Me.ChkEst.AutoSize = True
        Me.ChkEst.Location = New System.Drawing.Point(134, 165)
        Me.ChkEst.Name = "ChkEst"
        Me.ChkEst.Size = New System.Drawing.Size(136, 19)
        Me.ChkEst.TabIndex = 9
        Me.ChkEst.Text = "Es un usuario activo?"
        Me.ChkEst.UseVisualStyleBackColor = True
        '
        'LblAut
        '
        Me.LblAut.AutoSize = True
        Me.LblAut.Location = New System.Drawing.Point(350, 8)
        Me.LblAut.Name = "LblAut"
        Me.LblAut.Size = New System.Drawing.Size(0, 15)
        Me.LblAut.TabIndex = 72
        '
        'pic_foto
        '
        Me.pic_foto.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pic_foto.Image = CType(resources.GetObject("pic_foto.Image"), System.Drawing.Image)
        Me.pic_foto.Location = New System.Drawing.Point(524, 8)
        Me.pic_foto.Name = "pic_foto"
        Me.pic_foto.Size = New System.Drawing.Size(172, 191)
        Me.pic_foto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_foto.TabIndex = 69
        Me.pic_foto.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 15)
        Me.Label1.TabIndex = 58
        Me.Label1.Text = "Id de Usuario"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 93)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 15)
        Me.Label2.TabIndex = 59
        Me.Label2.Text = "Nombre completo"
        '
        'CmdExaminar
        '
        Me.CmdExaminar.Image = CType(resources.GetObject("CmdExaminar.Image"), System.Drawing.Image)
        Me.CmdExaminar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdExaminar.Location = New System.Drawing.Point(546, 205)
        Me.CmdExaminar.Name = "CmdExaminar"
        Me.CmdExaminar.Size = New System.Drawing.Size(130, 29)
        Me.CmdExaminar.TabIndex = 10
        Me.CmdExaminar.Text = "Examinar"
        Me.CmdExaminar.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.CmdExaminar.UseVisualStyleBackColor = True
        '
        'TxtId
        '
        Me.TxtId.Location = New System.Drawing.Point(134, 4)
        Me.TxtId.Name = "TxtId"
        Me.TxtId.Size = New System.Drawing.Size(212, 23)
        Me.TxtId.TabIndex = 0
        '
        'TxtNomb
        '
        Me.TxtNomb.Location = New System.Drawing.Point(134, 89)
        Me.TxtNomb.Name = "TxtNomb"
        Me.TxtNomb.Size = New System.Drawing.Size(359, 23)
        Me.TxtNomb.TabIndex = 3
        '
        'chkadmin
        '
        Me.chkadmin.AutoSize = True
        Me.chkadmin.Location = New System.Drawing.Point(134, 146)
        Me.chkadmin.Name = "chkadmin"
        Me.chkadmin.Size = New System.Drawing.Size(136, 19)
        Me.chkadmin.TabIndex = 5
        Me.chkadmin.Text = "Es un administrador?"
        Me.chkadmin.UseVisualStyleBackColor = True
        '
        'TxtRepass
        '
        Me.TxtRepass.Location = New System.Drawing.Point(134, 60)
        Me.TxtRepass.Name = "TxtRepass"
        Me.TxtRepass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtRepass.Size = New System.Drawing.Size(212, 23)
        Me.TxtRepass.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 64)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(118, 15)
        Me.Label4.TabIndex = 66
        Me.Label4.Text = "Re Ingresar Password"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 15)
        Me.Label3.TabIndex = 64
        Me.Label3.Text = "Password"
        '
        'TxtPass
        '
        Me.TxtPass.Location = New System.Drawing.Point(134, 33)
        Me.TxtPass.Name = "TxtPass"
        Me.TxtPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPass.Size = New System.Drawing.Size(212, 23)
        Me.TxtPass.TabIndex = 1
        '
        'QTabPage2
        '
        Me.QTabPage2.Controls.Add(Me.gpbd)
        Me.QTabPage2.Location = New System.Drawing.Point(4, 24)
        Me.QTabPage2.Name = "QTabPage2"
        Me.QTabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.QTabPage2.Size = New System.Drawing.Size(698, 410)
        Me.QTabPage2.TabIndex = 1
        Me.QTabPage2.Text = "Bases de Datos"
        Me.QTabPage2.UseVisualStyleBackColor = True
        '
        'gpbd
        '
        Me.gpbd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gpbd.Location = New System.Drawing.Point(0, 0)
        Me.gpbd.Name = "gpbd"
        Me.gpbd.Size = New System.Drawing.Size(692, 404)
        Me.gpbd.TabIndex = 73
        Me.gpbd.TabStop = False
        '
        'QTabPage3
        '
        Me.QTabPage3.Controls.Add(Me.lstDetalle)
        Me.QTabPage3.Location = New System.Drawing.Point(4, 24)
        Me.QTabPage3.Name = "QTabPage3"
        Me.QTabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.QTabPage3.Size = New System.Drawing.Size(698, 410)
        Me.QTabPage3.TabIndex = 2
        Me.QTabPage3.Text = "Puntos de venta"
        Me.QTabPage3.UseVisualStyleBackColor = True
        '
        'lstDetalle
        '
        Me.lstDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstDetalle.HideSelection = False
        Me.lstDetalle.Location = New System.Drawing.Point(0, 0)
        Me.lstDetalle.Name = "lstDetalle"
        Me.lstDetalle.Size = New System.Drawing.Size(692, 404)
        Me.lstDetalle.TabIndex = 0
        Me.lstDetalle.UseCompatibleStateImageBehavior = False
        '
        'Usuario
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(706, 479)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdAceptar)
        Me.Controls.Add(Me.CmdClonar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Usuario"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Usuario"
        Me.TabControl1.ResumeLayout(False)
        Me.QTabPage1.ResumeLayout(False)
        Me.QTabPage1.PerformLayout()
        CType(Me.pic_foto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.QTabPage2.ResumeLayout(False)
        Me.QTabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CmdSalir As Button
    Friend WithEvents CmdAceptar As Button
    Friend WithEvents CmdClonar As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents QTabPage1 As TabPage
    Friend WithEvents pic_foto As PictureBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents CmdExaminar As Button
    Friend WithEvents TxtId As TextBox
    Friend WithEvents TxtNomb As TextBox
    Friend WithEvents chkadmin As CheckBox
    Friend WithEvents TxtRepass As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtPass As TextBox
    Friend WithEvents QTabPage2 As TabPage
    Friend WithEvents gpbd As GroupBox
    Friend WithEvents QTabPage3 As TabPage
    Friend WithEvents LblAut As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtDir As TextBox
    Friend WithEvents lstDetalle As ListView
    Friend WithEvents ChkEst As CheckBox

End Class
