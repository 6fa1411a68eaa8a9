<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sendmail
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sendmail))
        Me.PnlHeader = New System.Windows.Forms.Panel()
        Me.LblTitulo = New System.Windows.Forms.Label()
        Me.LblDocInfo = New System.Windows.Forms.Label()
        Me.PnlBody = New System.Windows.Forms.Panel()
        Me.LblPara = New System.Windows.Forms.Label()
        Me.TxtEmail = New System.Windows.Forms.TextBox()
        Me.LblParaHint = New System.Windows.Forms.Label()
        Me.LblCC = New System.Windows.Forms.Label()
        Me.TxtCC = New System.Windows.Forms.TextBox()
        Me.LblAsunto = New System.Windows.Forms.Label()
        Me.TxtAsunto = New System.Windows.Forms.TextBox()
        Me.LblMensaje = New System.Windows.Forms.Label()
        Me.TxtMensaje = New System.Windows.Forms.TextBox()
        Me.LblAdjuntos = New System.Windows.Forms.Label()
        Me.LblEstado = New System.Windows.Forms.Label()
        Me.PnlFooter = New System.Windows.Forms.Panel()
        Me.CmdSave = New RalraLio.StyledButton()
        Me.CmdCancelar = New RalraLio.StyledButton()
        Me.PnlHeader.SuspendLayout()
        Me.PnlBody.SuspendLayout()
        Me.PnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlHeader
        '
        Me.PnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.PnlHeader.Controls.Add(Me.LblTitulo)
        Me.PnlHeader.Controls.Add(Me.LblDocInfo)
        Me.PnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlHeader.Height = 72
        Me.PnlHeader.Name = "PnlHeader"
        '
        'LblTitulo
        '
        Me.LblTitulo.AutoSize = True
        Me.LblTitulo.BackColor = System.Drawing.Color.Transparent
        Me.LblTitulo.Font = New System.Drawing.Font("Segoe UI Semibold", 14.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitulo.ForeColor = System.Drawing.Color.White
        Me.LblTitulo.Location = New System.Drawing.Point(22, 12)
        Me.LblTitulo.Name = "LblTitulo"
        Me.LblTitulo.Text = "Enviar documento por correo"
        '
        'LblDocInfo
        '
        Me.LblDocInfo.AutoSize = True
        Me.LblDocInfo.BackColor = System.Drawing.Color.Transparent
        Me.LblDocInfo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblDocInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.LblDocInfo.Location = New System.Drawing.Point(24, 42)
        Me.LblDocInfo.Name = "LblDocInfo"
        Me.LblDocInfo.Text = "—"
        '
        'PnlBody
        '
        Me.PnlBody.BackColor = System.Drawing.Color.White
        Me.PnlBody.Padding = New System.Windows.Forms.Padding(22, 18, 22, 14)
        Me.PnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlBody.Controls.Add(Me.TxtMensaje)
        Me.PnlBody.Controls.Add(Me.LblMensaje)
        Me.PnlBody.Controls.Add(Me.TxtAsunto)
        Me.PnlBody.Controls.Add(Me.LblAsunto)
        Me.PnlBody.Controls.Add(Me.TxtCC)
        Me.PnlBody.Controls.Add(Me.LblCC)
        Me.PnlBody.Controls.Add(Me.LblParaHint)
        Me.PnlBody.Controls.Add(Me.TxtEmail)
        Me.PnlBody.Controls.Add(Me.LblPara)
        Me.PnlBody.Controls.Add(Me.LblAdjuntos)
        '
        'LblPara
        '
        Me.LblPara.AutoSize = True
        Me.LblPara.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblPara.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.LblPara.Location = New System.Drawing.Point(24, 22)
        Me.LblPara.Name = "LblPara"
        Me.LblPara.Text = "Para *"
        '
        'TxtEmail
        '
        Me.TxtEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtEmail.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtEmail.Location = New System.Drawing.Point(24, 42)
        Me.TxtEmail.Name = "TxtEmail"
        Me.TxtEmail.Size = New System.Drawing.Size(636, 25)
        Me.TxtEmail.TabIndex = 0
        '
        'LblParaHint
        '
        Me.LblParaHint.AutoSize = True
        Me.LblParaHint.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.LblParaHint.ForeColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.LblParaHint.Location = New System.Drawing.Point(24, 70)
        Me.LblParaHint.Name = "LblParaHint"
        Me.LblParaHint.Text = "Separa varios emails con coma o punto y coma"
        '
        'LblCC
        '
        Me.LblCC.AutoSize = True
        Me.LblCC.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblCC.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.LblCC.Location = New System.Drawing.Point(24, 92)
        Me.LblCC.Name = "LblCC"
        Me.LblCC.Text = "Con copia (CC)"
        '
        'TxtCC
        '
        Me.TxtCC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtCC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtCC.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtCC.Location = New System.Drawing.Point(24, 112)
        Me.TxtCC.Name = "TxtCC"
        Me.TxtCC.Size = New System.Drawing.Size(636, 25)
        Me.TxtCC.TabIndex = 1
        '
        'LblAsunto
        '
        Me.LblAsunto.AutoSize = True
        Me.LblAsunto.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblAsunto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.LblAsunto.Location = New System.Drawing.Point(24, 145)
        Me.LblAsunto.Name = "LblAsunto"
        Me.LblAsunto.Text = "Asunto"
        '
        'TxtAsunto
        '
        Me.TxtAsunto.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtAsunto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtAsunto.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtAsunto.Location = New System.Drawing.Point(24, 165)
        Me.TxtAsunto.Name = "TxtAsunto"
        Me.TxtAsunto.Size = New System.Drawing.Size(636, 25)
        Me.TxtAsunto.TabIndex = 2
        '
        'LblMensaje
        '
        Me.LblMensaje.AutoSize = True
        Me.LblMensaje.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblMensaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.LblMensaje.Location = New System.Drawing.Point(24, 198)
        Me.LblMensaje.Name = "LblMensaje"
        Me.LblMensaje.Text = "Mensaje"
        '
        'TxtMensaje
        '
        Me.TxtMensaje.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtMensaje.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtMensaje.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtMensaje.Location = New System.Drawing.Point(24, 218)
        Me.TxtMensaje.Multiline = True
        Me.TxtMensaje.Name = "TxtMensaje"
        Me.TxtMensaje.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtMensaje.Size = New System.Drawing.Size(636, 110)
        Me.TxtMensaje.TabIndex = 3
        '
        'LblAdjuntos
        '
        Me.LblAdjuntos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblAdjuntos.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.LblAdjuntos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(110, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.LblAdjuntos.Location = New System.Drawing.Point(24, 340)
        Me.LblAdjuntos.Size = New System.Drawing.Size(636, 18)
        Me.LblAdjuntos.Name = "LblAdjuntos"
        Me.LblAdjuntos.Text = "📎 Se adjuntará el PDF y el XML del documento."
        '
        'PnlFooter
        '
        Me.PnlFooter.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.PnlFooter.Controls.Add(Me.CmdSave)
        Me.PnlFooter.Controls.Add(Me.CmdCancelar)
        Me.PnlFooter.Controls.Add(Me.LblEstado)
        Me.PnlFooter.Padding = New System.Windows.Forms.Padding(8, 10, 10, 4)
        Me.PnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlFooter.Height = 72
        Me.PnlFooter.Name = "PnlFooter"
        '
        'LblEstado
        '
        Me.LblEstado.AutoSize = False
        Me.LblEstado.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LblEstado.Height = 24
        Me.LblEstado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblEstado.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblEstado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(100, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.LblEstado.Name = "LblEstado"
        Me.LblEstado.Text = ""
        '
        'CmdCancelar
        '
        Me.CmdCancelar.Dock = System.Windows.Forms.DockStyle.Right
        Me.CmdCancelar.Look = RalraLio.StyledButton.ButtonLook.Secondary
        Me.CmdCancelar.SizeMode = RalraLio.StyledButton.ButtonSize.Medium
        Me.CmdCancelar.Width = 120
        Me.CmdCancelar.Margin = New System.Windows.Forms.Padding(6, 0, 0, 0)
        Me.CmdCancelar.Name = "CmdCancelar"
        Me.CmdCancelar.TabIndex = 5
        Me.CmdCancelar.Text = "Cancelar"
        '
        'CmdSave
        '
        Me.CmdSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.CmdSave.Look = RalraLio.StyledButton.ButtonLook.SoftPrimary
        Me.CmdSave.SizeMode = RalraLio.StyledButton.ButtonSize.Medium
        Me.CmdSave.Width = 170
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.TabIndex = 4
        Me.CmdSave.Text = "Enviar correo"
        Me.CmdSave.Enabled = False
        '
        'sendmail
        '
        Me.AcceptButton = Me.CmdSave
        Me.CancelButton = Me.CmdCancelar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 460)
        Me.MinimumSize = New System.Drawing.Size(620, 460)
        Me.Controls.Add(Me.PnlBody)
        Me.Controls.Add(Me.PnlFooter)
        Me.Controls.Add(Me.PnlHeader)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sendmail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Enviar documento por correo electrónico"
        Me.PnlHeader.ResumeLayout(False)
        Me.PnlHeader.PerformLayout()
        Me.PnlBody.ResumeLayout(False)
        Me.PnlBody.PerformLayout()
        Me.PnlFooter.ResumeLayout(False)
        Me.PnlFooter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PnlHeader As Panel
    Friend WithEvents LblTitulo As Label
    Friend WithEvents LblDocInfo As Label
    Friend WithEvents PnlBody As Panel
    Friend WithEvents LblPara As Label
    Friend WithEvents TxtEmail As TextBox
    Friend WithEvents LblParaHint As Label
    Friend WithEvents LblCC As Label
    Friend WithEvents TxtCC As TextBox
    Friend WithEvents LblAsunto As Label
    Friend WithEvents TxtAsunto As TextBox
    Friend WithEvents LblMensaje As Label
    Friend WithEvents TxtMensaje As TextBox
    Friend WithEvents LblAdjuntos As Label
    Friend WithEvents PnlFooter As Panel
    Friend WithEvents LblEstado As Label
    Friend WithEvents CmdSave As StyledButton
    Friend WithEvents CmdCancelar As StyledButton
End Class
