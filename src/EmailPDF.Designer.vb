<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailPDF
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'dockContent reemplaza a Form Omite a Dispose para limpiar la lista de componentes.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailPDF))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnEnviar = New System.Windows.Forms.ToolStripButton()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.lblSubtitulo = New System.Windows.Forms.Label()
        Me.pnlBody = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtEmail = New System.Windows.Forms.DataGridView()
        Me.Email = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblAsunto = New System.Windows.Forms.Label()
        Me.txtAsunto = New System.Windows.Forms.TextBox()
        Me.lblMensaje = New System.Windows.Forms.Label()
        Me.txtMensaje = New System.Windows.Forms.TextBox()
        Me.lblAdjuntos = New System.Windows.Forms.Label()
        Me.lblAdjuntosDet = New System.Windows.Forms.Label()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnEnviarBtn = New System.Windows.Forms.Button()
        Me.ToolStrip.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.pnlBody.SuspendLayout()
        Me.pnlFooter.SuspendLayout()
        CType(Me.dtEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.Visible = False
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnEnviar})
        Me.ToolStrip.Name = "ToolStrip"
        '
        'btnEnviar
        '
        Me.btnEnviar.Name = "btnEnviar"
        Me.btnEnviar.Text = "📧 Enviar"
        '
        'pnlHeader
        '
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Height = 70
        Me.pnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(38, Byte), Integer), CType(CType(50, Byte), Integer), CType(CType(56, Byte), Integer))
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(20, 12, 20, 12)
        Me.pnlHeader.Controls.Add(Me.lblSubtitulo)
        Me.pnlHeader.Controls.Add(Me.lblTitulo)
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Location = New System.Drawing.Point(20, 12)
        Me.lblTitulo.Text = "✉  Enviar reporte por correo"
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        '
        'lblSubtitulo
        '
        Me.lblSubtitulo.AutoSize = True
        Me.lblSubtitulo.Location = New System.Drawing.Point(22, 42)
        Me.lblSubtitulo.Text = "El documento se adjuntará automáticamente al correo."
        Me.lblSubtitulo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblSubtitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(220, Byte), Integer))
        '
        'pnlBody
        '
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.BackColor = System.Drawing.Color.White
        Me.pnlBody.Padding = New System.Windows.Forms.Padding(20, 88, 20, 18)
        '
        'Label1
        '
        Me.Label1.AutoSize = False
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Height = 22
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label1.Text = "DESTINATARIOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtEmail
        '
        Me.dtEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtEmail.Name = "dtEmail"
        Me.dtEmail.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Email})
        Me.dtEmail.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dtEmail.RowTemplate.Height = 26
        Me.dtEmail.BackgroundColor = System.Drawing.Color.White
        Me.dtEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dtEmail.AllowUserToResizeRows = False
        Me.dtEmail.RowHeadersVisible = False
        Me.dtEmail.GridColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.dtEmail.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Email.HeaderText = "Correo electrónico"
        Me.Email.Name = "Email"
        Me.Email.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        '
        'lblAsunto
        '
        Me.lblAsunto.AutoSize = False
        Me.lblAsunto.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblAsunto.Height = 22
        Me.lblAsunto.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAsunto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblAsunto.Text = "ASUNTO"
        Me.lblAsunto.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAsunto
        '
        Me.txtAsunto.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtAsunto.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.txtAsunto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'lblMensaje
        '
        Me.lblMensaje.AutoSize = False
        Me.lblMensaje.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMensaje.Height = 22
        Me.lblMensaje.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblMensaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblMensaje.Text = "MENSAJE"
        Me.lblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMensaje
        '
        Me.txtMensaje.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMensaje.Multiline = True
        Me.txtMensaje.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMensaje.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.txtMensaje.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'lblAdjuntos
        '
        Me.lblAdjuntos.AutoSize = False
        Me.lblAdjuntos.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblAdjuntos.Height = 22
        Me.lblAdjuntos.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAdjuntos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblAdjuntos.Text = "📎 ADJUNTOS"
        Me.lblAdjuntos.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAdjuntosDet
        '
        Me.lblAdjuntosDet.AutoSize = False
        Me.lblAdjuntosDet.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblAdjuntosDet.Height = 45
        Me.lblAdjuntosDet.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblAdjuntosDet.ForeColor = System.Drawing.Color.FromArgb(CType(CType(38, Byte), Integer), CType(CType(50, Byte), Integer), CType(CType(56, Byte), Integer))
        Me.lblAdjuntosDet.Text = ""
        '
        'Order of layout is reversed in WinForms: last added docks first
        '
        Dim pnlDestinatarios As New System.Windows.Forms.Panel()
        pnlDestinatarios.Dock = System.Windows.Forms.DockStyle.Top
        pnlDestinatarios.Height = 155
        pnlDestinatarios.BackColor = System.Drawing.Color.White
        pnlDestinatarios.Controls.Add(Me.dtEmail)
        pnlDestinatarios.Controls.Add(Me.Label1)

        Dim pnlAsunto As New System.Windows.Forms.Panel()
        pnlAsunto.Dock = System.Windows.Forms.DockStyle.Top
        pnlAsunto.Height = 60
        pnlAsunto.BackColor = System.Drawing.Color.White
        pnlAsunto.Controls.Add(Me.txtAsunto)
        pnlAsunto.Controls.Add(Me.lblAsunto)

        Dim pnlAdjuntos As New System.Windows.Forms.Panel()
        pnlAdjuntos.Dock = System.Windows.Forms.DockStyle.Bottom
        pnlAdjuntos.Height = 95
        pnlAdjuntos.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(248, Byte), Integer))
        pnlAdjuntos.Padding = New System.Windows.Forms.Padding(12, 8, 12, 8)
        AddHandler pnlAdjuntos.Paint, Sub(s, e)
                                          Dim p = CType(s, System.Windows.Forms.Panel)
                                          Using borderPen = New System.Drawing.Pen(System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(220, Byte), Integer)))
                                              e.Graphics.DrawLine(borderPen, 0, 0, p.Width, 0)
                                          End Using
                                      End Sub
        pnlAdjuntos.Controls.Add(Me.lblAdjuntosDet)
        pnlAdjuntos.Controls.Add(Me.lblAdjuntos)

        Dim pnlMensaje As New System.Windows.Forms.Panel()
        pnlMensaje.Dock = System.Windows.Forms.DockStyle.Fill
        pnlMensaje.BackColor = System.Drawing.Color.White
        pnlMensaje.Controls.Add(Me.txtMensaje)
        pnlMensaje.Controls.Add(Me.lblMensaje)

        Me.pnlBody.Controls.Add(pnlMensaje)
        Me.pnlBody.Controls.Add(pnlAdjuntos)
        Me.pnlBody.Controls.Add(pnlAsunto)
        Me.pnlBody.Controls.Add(pnlDestinatarios)
        '
        'pnlFooter
        '
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Height = 64
        Me.pnlFooter.BackColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlFooter.Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)
        Me.pnlFooter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle

        Dim botonesPanel As New System.Windows.Forms.FlowLayoutPanel()
        botonesPanel.Dock = System.Windows.Forms.DockStyle.Fill
        botonesPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        botonesPanel.WrapContents = False
        botonesPanel.Padding = New System.Windows.Forms.Padding(15, 12, 20, 12)
        botonesPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(250, Byte), Integer))

        Me.btnEnviarBtn.Text = "📧  Enviar"
        Me.btnEnviarBtn.Size = New System.Drawing.Size(140, 38)
        Me.btnEnviarBtn.Margin = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.btnEnviarBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEnviarBtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(38, Byte), Integer), CType(CType(50, Byte), Integer), CType(CType(56, Byte), Integer))
        Me.btnEnviarBtn.ForeColor = System.Drawing.Color.White
        Me.btnEnviarBtn.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.btnEnviarBtn.Name = "btnEnviarBtn"
        Me.btnEnviarBtn.FlatAppearance.BorderSize = 0

        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(110, 38)
        Me.btnCancelar.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelar.BackColor = System.Drawing.Color.White
        Me.btnCancelar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.btnCancelar.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(220, Byte), Integer))

        botonesPanel.Controls.Add(Me.btnEnviarBtn)
        botonesPanel.Controls.Add(Me.btnCancelar)
        Me.pnlFooter.Controls.Add(botonesPanel)
        '
        'EmailPDF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 620)
        Me.Controls.Add(Me.ToolStrip)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.pnlBody)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EmailPDF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Enviar reporte por correo"
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BackColor = System.Drawing.Color.White
        Me.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolStrip.ResumeLayout(False)
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.pnlBody.ResumeLayout(False)
        Me.pnlFooter.ResumeLayout(False)
        CType(Me.dtEmail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnEnviar As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents lblSubtitulo As System.Windows.Forms.Label
    Friend WithEvents pnlBody As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtEmail As System.Windows.Forms.DataGridView
    Friend WithEvents Email As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblAsunto As System.Windows.Forms.Label
    Friend WithEvents txtAsunto As System.Windows.Forms.TextBox
    Friend WithEvents lblMensaje As System.Windows.Forms.Label
    Friend WithEvents txtMensaje As System.Windows.Forms.TextBox
    Friend WithEvents lblAdjuntos As System.Windows.Forms.Label
    Friend WithEvents lblAdjuntosDet As System.Windows.Forms.Label
    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnEnviarBtn As System.Windows.Forms.Button
End Class
