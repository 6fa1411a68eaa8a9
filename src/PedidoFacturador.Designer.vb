<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PedidoFacturador
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form invalida a Dispose para limpiar la lista de componentes.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PedidoFacturador))
        Me.PnlHeader = New System.Windows.Forms.Panel()
        Me.LblTitulo = New System.Windows.Forms.Label()
        Me.PnlPedido = New System.Windows.Forms.Panel()
        Me.LblNumeroPedido = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LblSeriePedido = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PnlForm = New System.Windows.Forms.Panel()
        Me.TxtDocumento = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DtTipo = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PnlFooter = New System.Windows.Forms.Panel()
        Me.LblMensaje = New System.Windows.Forms.Label()
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.CmdCancelar = New System.Windows.Forms.ToolStripButton()
        Me.PnlHeader.SuspendLayout()
        Me.PnlPedido.SuspendLayout()
        Me.PnlForm.SuspendLayout()
        Me.PnlFooter.SuspendLayout()
        Me.toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlHeader
        '
        Me.PnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.PnlHeader.Controls.Add(Me.LblTitulo)
        Me.PnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlHeader.Location = New System.Drawing.Point(0, 32)
        Me.PnlHeader.Name = "PnlHeader"
        Me.PnlHeader.Size = New System.Drawing.Size(520, 60)
        Me.PnlHeader.TabIndex = 3
        '
        'LblTitulo
        '
        Me.LblTitulo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblTitulo.Font = New System.Drawing.Font("Segoe UI Semibold", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitulo.ForeColor = System.Drawing.Color.White
        Me.LblTitulo.Location = New System.Drawing.Point(0, 0)
        Me.LblTitulo.Name = "LblTitulo"
        Me.LblTitulo.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.LblTitulo.Size = New System.Drawing.Size(520, 60)
        Me.LblTitulo.TabIndex = 0
        Me.LblTitulo.Text = "Facturar pedido"
        Me.LblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PnlPedido
        '
        Me.PnlPedido.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.PnlPedido.Controls.Add(Me.LblNumeroPedido)
        Me.PnlPedido.Controls.Add(Me.Label11)
        Me.PnlPedido.Controls.Add(Me.LblSeriePedido)
        Me.PnlPedido.Controls.Add(Me.Label5)
        Me.PnlPedido.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlPedido.Location = New System.Drawing.Point(0, 92)
        Me.PnlPedido.Name = "PnlPedido"
        Me.PnlPedido.Padding = New System.Windows.Forms.Padding(20, 12, 20, 12)
        Me.PnlPedido.Size = New System.Drawing.Size(520, 80)
        Me.PnlPedido.TabIndex = 2
        '
        'LblNumeroPedido
        '
        Me.LblNumeroPedido.Font = New System.Drawing.Font("Segoe UI Semibold", 22.0!, System.Drawing.FontStyle.Bold)
        Me.LblNumeroPedido.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.LblNumeroPedido.Location = New System.Drawing.Point(270, 30)
        Me.LblNumeroPedido.Name = "LblNumeroPedido"
        Me.LblNumeroPedido.Size = New System.Drawing.Size(220, 38)
        Me.LblNumeroPedido.TabIndex = 0
        Me.LblNumeroPedido.Text = "0"
        Me.LblNumeroPedido.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.Label11.Location = New System.Drawing.Point(270, 14)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(140, 18)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "N° de pedido"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblSeriePedido
        '
        Me.LblSeriePedido.Font = New System.Drawing.Font("Segoe UI Semibold", 22.0!, System.Drawing.FontStyle.Bold)
        Me.LblSeriePedido.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.LblSeriePedido.Location = New System.Drawing.Point(20, 30)
        Me.LblSeriePedido.Name = "LblSeriePedido"
        Me.LblSeriePedido.Size = New System.Drawing.Size(220, 38)
        Me.LblSeriePedido.TabIndex = 2
        Me.LblSeriePedido.Text = "0"
        Me.LblSeriePedido.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(20, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(140, 18)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Serie del pedido"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PnlForm
        '
        Me.PnlForm.BackColor = System.Drawing.Color.White
        Me.PnlForm.Controls.Add(Me.TxtDocumento)
        Me.PnlForm.Controls.Add(Me.Label1)
        Me.PnlForm.Controls.Add(Me.DtTipo)
        Me.PnlForm.Controls.Add(Me.Label2)
        Me.PnlForm.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlForm.Location = New System.Drawing.Point(0, 172)
        Me.PnlForm.Name = "PnlForm"
        Me.PnlForm.Padding = New System.Windows.Forms.Padding(20, 18, 20, 18)
        Me.PnlForm.Size = New System.Drawing.Size(520, 130)
        Me.PnlForm.TabIndex = 1
        '
        'TxtDocumento
        '
        Me.TxtDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.TxtDocumento.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtDocumento.Enabled = False
        Me.TxtDocumento.Font = New System.Drawing.Font("Segoe UI Semibold", 13.0!, System.Drawing.FontStyle.Bold)
        Me.TxtDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.TxtDocumento.Location = New System.Drawing.Point(190, 63)
        Me.TxtDocumento.Name = "TxtDocumento"
        Me.TxtDocumento.Size = New System.Drawing.Size(150, 31)
        Me.TxtDocumento.TabIndex = 1
        Me.TxtDocumento.Text = "0"
        Me.TxtDocumento.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(90, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(20, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 22)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "N° del comprobante"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DtTipo
        '
        Me.DtTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtTipo.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.DtTipo.FormattingEnabled = True
        Me.DtTipo.Location = New System.Drawing.Point(190, 17)
        Me.DtTipo.Name = "DtTipo"
        Me.DtTipo.Size = New System.Drawing.Size(290, 27)
        Me.DtTipo.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(90, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(20, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(160, 20)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Tipo de comprobante"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PnlFooter
        '
        Me.PnlFooter.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.PnlFooter.Controls.Add(Me.LblMensaje)
        Me.PnlFooter.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlFooter.Location = New System.Drawing.Point(0, 302)
        Me.PnlFooter.Name = "PnlFooter"
        Me.PnlFooter.Padding = New System.Windows.Forms.Padding(20, 8, 20, 8)
        Me.PnlFooter.Size = New System.Drawing.Size(520, 40)
        Me.PnlFooter.TabIndex = 0
        '
        'LblMensaje
        '
        Me.LblMensaje.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblMensaje.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Italic)
        Me.LblMensaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(120, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(145, Byte), Integer))
        Me.LblMensaje.Location = New System.Drawing.Point(20, 8)
        Me.LblMensaje.Name = "LblMensaje"
        Me.LblMensaje.Size = New System.Drawing.Size(480, 24)
        Me.LblMensaje.TabIndex = 0
        Me.LblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'toolbar
        '
        Me.toolbar.AutoSize = False
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave, Me.CmdCancelar})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.toolbar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.toolbar.Size = New System.Drawing.Size(520, 32)
        Me.toolbar.TabIndex = 4
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(121, Byte), Integer), CType(CType(91, Byte), Integer))
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(71, 29)
        Me.CmdSave.Text = "💾  Guardar"
        Me.CmdSave.ToolTipText = "Guardar y emitir el comprobante"
        '
        'CmdCancelar
        '
        Me.CmdCancelar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdCancelar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(117, Byte), Integer), CType(CType(125, Byte), Integer))
        Me.CmdCancelar.Name = "CmdCancelar"
        Me.CmdCancelar.Size = New System.Drawing.Size(73, 29)
        Me.CmdCancelar.Text = "✗  Cancelar"
        Me.CmdCancelar.ToolTipText = "Cerrar sin emitir"
        '
        'PedidoFacturador
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(520, 348)
        Me.Controls.Add(Me.PnlFooter)
        Me.Controls.Add(Me.PnlForm)
        Me.Controls.Add(Me.PnlPedido)
        Me.Controls.Add(Me.PnlHeader)
        Me.Controls.Add(Me.toolbar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PedidoFacturador"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Facturador de Pedidos"
        Me.PnlHeader.ResumeLayout(False)
        Me.PnlPedido.ResumeLayout(False)
        Me.PnlForm.ResumeLayout(False)
        Me.PnlForm.PerformLayout()
        Me.PnlFooter.ResumeLayout(False)
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PnlHeader As Panel
    Friend WithEvents PnlPedido As Panel
    Friend WithEvents PnlForm As Panel
    Friend WithEvents PnlFooter As Panel
    Friend WithEvents LblTitulo As Label
    Friend WithEvents LblSeriePedido As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents LblNumeroPedido As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtDocumento As TextBox
    Friend WithEvents DtTipo As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents CmdCancelar As ToolStripButton
    Friend WithEvents LblMensaje As Label
End Class
