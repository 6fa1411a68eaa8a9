<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PedidoGuia
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PnlHeader = New System.Windows.Forms.Panel()
        Me.LblTitulo = New System.Windows.Forms.Label()
        Me.LblSubtitulo = New System.Windows.Forms.Label()
        Me.PnlGuia = New System.Windows.Forms.Panel()
        Me.LblSerieGuia = New System.Windows.Forms.Label()
        Me.LblNumeroGuia = New System.Windows.Forms.Label()
        Me.LblSerieCap = New System.Windows.Forms.Label()
        Me.LblNumCap = New System.Windows.Forms.Label()
        Me.PnlForm = New System.Windows.Forms.Panel()
        Me.LblFechaEmisionCap = New System.Windows.Forms.Label()
        Me.TxtFechaEmision = New System.Windows.Forms.DateTimePicker()
        Me.LblFechaTrasladoCap = New System.Windows.Forms.Label()
        Me.TxtFechaTraslado = New System.Windows.Forms.DateTimePicker()
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdAplicar = New System.Windows.Forms.ToolStripButton()
        Me.CmdCancelar = New System.Windows.Forms.ToolStripButton()
        Me.TxtSerie = New System.Windows.Forms.TextBox()
        Me.TxtDocumento = New System.Windows.Forms.TextBox()
        Me.LblEstadoGuia = New System.Windows.Forms.Label()
        Me.PnlHeader.SuspendLayout()
        Me.PnlGuia.SuspendLayout()
        Me.PnlForm.SuspendLayout()
        Me.toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlHeader
        '
        Me.PnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.PnlHeader.Controls.Add(Me.LblTitulo)
        Me.PnlHeader.Controls.Add(Me.LblSubtitulo)
        Me.PnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlHeader.Location = New System.Drawing.Point(0, 32)
        Me.PnlHeader.Name = "PnlHeader"
        Me.PnlHeader.Size = New System.Drawing.Size(540, 68)
        Me.PnlHeader.TabIndex = 2
        '
        'LblTitulo
        '
        Me.LblTitulo.AutoSize = True
        Me.LblTitulo.BackColor = System.Drawing.Color.Transparent
        Me.LblTitulo.Font = New System.Drawing.Font("Segoe UI Semibold", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitulo.ForeColor = System.Drawing.Color.White
        Me.LblTitulo.Location = New System.Drawing.Point(22, 10)
        Me.LblTitulo.Name = "LblTitulo"
        Me.LblTitulo.Size = New System.Drawing.Size(243, 30)
        Me.LblTitulo.TabIndex = 0
        Me.LblTitulo.Text = "Emitir guía de remisión"
        '
        'LblSubtitulo
        '
        Me.LblSubtitulo.AutoSize = True
        Me.LblSubtitulo.BackColor = System.Drawing.Color.Transparent
        Me.LblSubtitulo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblSubtitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.LblSubtitulo.Location = New System.Drawing.Point(24, 42)
        Me.LblSubtitulo.Name = "LblSubtitulo"
        Me.LblSubtitulo.Size = New System.Drawing.Size(297, 15)
        Me.LblSubtitulo.TabIndex = 1
        Me.LblSubtitulo.Text = "Verifique los datos antes de aplicar el flujo de despacho"
        '
        'PnlGuia
        '
        Me.PnlGuia.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.PnlGuia.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlGuia.Controls.Add(Me.LblSerieGuia)
        Me.PnlGuia.Controls.Add(Me.LblNumeroGuia)
        Me.PnlGuia.Controls.Add(Me.LblSerieCap)
        Me.PnlGuia.Controls.Add(Me.LblNumCap)
        Me.PnlGuia.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlGuia.Location = New System.Drawing.Point(0, 100)
        Me.PnlGuia.Name = "PnlGuia"
        Me.PnlGuia.Size = New System.Drawing.Size(540, 84)
        Me.PnlGuia.TabIndex = 0
        '
        'LblSerieGuia
        '
        Me.LblSerieGuia.Font = New System.Drawing.Font("Segoe UI Semibold", 20.0!, System.Drawing.FontStyle.Bold)
        Me.LblSerieGuia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.LblSerieGuia.Location = New System.Drawing.Point(20, 28)
        Me.LblSerieGuia.Name = "LblSerieGuia"
        Me.LblSerieGuia.Size = New System.Drawing.Size(200, 40)
        Me.LblSerieGuia.TabIndex = 0
        Me.LblSerieGuia.Text = "—"
        Me.LblSerieGuia.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblNumeroGuia
        '
        Me.LblNumeroGuia.Font = New System.Drawing.Font("Segoe UI Semibold", 20.0!, System.Drawing.FontStyle.Bold)
        Me.LblNumeroGuia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.LblNumeroGuia.Location = New System.Drawing.Point(260, 28)
        Me.LblNumeroGuia.Name = "LblNumeroGuia"
        Me.LblNumeroGuia.Size = New System.Drawing.Size(220, 40)
        Me.LblNumeroGuia.TabIndex = 1
        Me.LblNumeroGuia.Text = "—"
        Me.LblNumeroGuia.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblSerieCap
        '
        Me.LblSerieCap.AutoSize = True
        Me.LblSerieCap.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblSerieCap.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(100, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.LblSerieCap.Location = New System.Drawing.Point(20, 10)
        Me.LblSerieCap.Name = "LblSerieCap"
        Me.LblSerieCap.Size = New System.Drawing.Size(86, 15)
        Me.LblSerieCap.TabIndex = 2
        Me.LblSerieCap.Text = "Serie de la guía"
        '
        'LblNumCap
        '
        Me.LblNumCap.AutoSize = True
        Me.LblNumCap.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblNumCap.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(100, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.LblNumCap.Location = New System.Drawing.Point(260, 10)
        Me.LblNumCap.Name = "LblNumCap"
        Me.LblNumCap.Size = New System.Drawing.Size(132, 15)
        Me.LblNumCap.TabIndex = 3
        Me.LblNumCap.Text = "Número de documento"
        '
        'PnlForm
        '
        Me.PnlForm.BackColor = System.Drawing.Color.White
        Me.PnlForm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlForm.Controls.Add(Me.LblFechaEmisionCap)
        Me.PnlForm.Controls.Add(Me.TxtFechaEmision)
        Me.PnlForm.Controls.Add(Me.LblFechaTrasladoCap)
        Me.PnlForm.Controls.Add(Me.TxtFechaTraslado)
        Me.PnlForm.Location = New System.Drawing.Point(0, 190)
        Me.PnlForm.Name = "PnlForm"
        Me.PnlForm.Size = New System.Drawing.Size(540, 110)
        Me.PnlForm.TabIndex = 1
        '
        'LblFechaEmisionCap
        '
        Me.LblFechaEmisionCap.AutoSize = True
        Me.LblFechaEmisionCap.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblFechaEmisionCap.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.LblFechaEmisionCap.Location = New System.Drawing.Point(22, 18)
        Me.LblFechaEmisionCap.Name = "LblFechaEmisionCap"
        Me.LblFechaEmisionCap.Size = New System.Drawing.Size(99, 15)
        Me.LblFechaEmisionCap.TabIndex = 0
        Me.LblFechaEmisionCap.Text = "Fecha de emisión"
        '
        'TxtFechaEmision
        '
        Me.TxtFechaEmision.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtFechaEmision.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtFechaEmision.Location = New System.Drawing.Point(180, 14)
        Me.TxtFechaEmision.Name = "TxtFechaEmision"
        Me.TxtFechaEmision.Size = New System.Drawing.Size(280, 25)
        Me.TxtFechaEmision.TabIndex = 1
        '
        'LblFechaTrasladoCap
        '
        Me.LblFechaTrasladoCap.AutoSize = True
        Me.LblFechaTrasladoCap.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblFechaTrasladoCap.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.LblFechaTrasladoCap.Location = New System.Drawing.Point(22, 60)
        Me.LblFechaTrasladoCap.Name = "LblFechaTrasladoCap"
        Me.LblFechaTrasladoCap.Size = New System.Drawing.Size(97, 15)
        Me.LblFechaTrasladoCap.TabIndex = 2
        Me.LblFechaTrasladoCap.Text = "Inicio de traslado"
        '
        'TxtFechaTraslado
        '
        Me.TxtFechaTraslado.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtFechaTraslado.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtFechaTraslado.Location = New System.Drawing.Point(180, 56)
        Me.TxtFechaTraslado.Name = "TxtFechaTraslado"
        Me.TxtFechaTraslado.Size = New System.Drawing.Size(280, 25)
        Me.TxtFechaTraslado.TabIndex = 2
        '
        'toolbar
        '
        Me.toolbar.AutoSize = False
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdAplicar, Me.CmdCancelar})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.toolbar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.toolbar.Size = New System.Drawing.Size(540, 32)
        Me.toolbar.TabIndex = 3
        '
        'CmdAplicar
        '
        Me.CmdAplicar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdAplicar.Enabled = False
        Me.CmdAplicar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(121, Byte), Integer), CType(CType(91, Byte), Integer))
        Me.CmdAplicar.Name = "CmdAplicar"
        Me.CmdAplicar.Size = New System.Drawing.Size(63, 29)
        Me.CmdAplicar.Text = "✓  Aplicar"
        '
        'CmdCancelar
        '
        Me.CmdCancelar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdCancelar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(117, Byte), Integer), CType(CType(125, Byte), Integer))
        Me.CmdCancelar.Name = "CmdCancelar"
        Me.CmdCancelar.Size = New System.Drawing.Size(73, 29)
        Me.CmdCancelar.Text = "✗  Cancelar"
        '
        'TxtSerie
        '
        Me.TxtSerie.Location = New System.Drawing.Point(0, 0)
        Me.TxtSerie.Name = "TxtSerie"
        Me.TxtSerie.Size = New System.Drawing.Size(10, 23)
        Me.TxtSerie.TabIndex = 4
        Me.TxtSerie.Visible = False
        '
        'TxtDocumento
        '
        Me.TxtDocumento.Location = New System.Drawing.Point(0, 0)
        Me.TxtDocumento.Name = "TxtDocumento"
        Me.TxtDocumento.Size = New System.Drawing.Size(10, 23)
        Me.TxtDocumento.TabIndex = 5
        Me.TxtDocumento.Visible = False
        '
        'LblEstadoGuia
        '
        Me.LblEstadoGuia.AutoSize = True
        Me.LblEstadoGuia.Location = New System.Drawing.Point(0, 0)
        Me.LblEstadoGuia.Name = "LblEstadoGuia"
        Me.LblEstadoGuia.Size = New System.Drawing.Size(0, 15)
        Me.LblEstadoGuia.TabIndex = 6
        Me.LblEstadoGuia.Visible = False
        '
        'PedidoGuia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(540, 319)
        Me.Controls.Add(Me.PnlGuia)
        Me.Controls.Add(Me.PnlForm)
        Me.Controls.Add(Me.PnlHeader)
        Me.Controls.Add(Me.toolbar)
        Me.Controls.Add(Me.TxtSerie)
        Me.Controls.Add(Me.TxtDocumento)
        Me.Controls.Add(Me.LblEstadoGuia)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PedidoGuia"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Emitir guía de despacho"
        Me.PnlHeader.ResumeLayout(False)
        Me.PnlHeader.PerformLayout()
        Me.PnlGuia.ResumeLayout(False)
        Me.PnlGuia.PerformLayout()
        Me.PnlForm.ResumeLayout(False)
        Me.PnlForm.PerformLayout()
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PnlHeader As Panel
    Friend WithEvents LblTitulo As Label
    Friend WithEvents LblSubtitulo As Label
    Friend WithEvents PnlGuia As Panel
    Friend WithEvents LblSerieCap As Label
    Friend WithEvents LblSerieGuia As Label
    Friend WithEvents LblNumCap As Label
    Friend WithEvents LblNumeroGuia As Label
    Friend WithEvents PnlForm As Panel
    Friend WithEvents LblFechaEmisionCap As Label
    Friend WithEvents TxtFechaEmision As DateTimePicker
    Friend WithEvents LblFechaTrasladoCap As Label
    Friend WithEvents TxtFechaTraslado As DateTimePicker
    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdAplicar As ToolStripButton
    Friend WithEvents CmdCancelar As ToolStripButton
    Friend WithEvents TxtSerie As TextBox
    Friend WithEvents TxtDocumento As TextBox
    Friend WithEvents LblEstadoGuia As Label
End Class
