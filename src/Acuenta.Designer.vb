<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Acuenta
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Acuenta))
        Me.panHeader = New System.Windows.Forms.Panel()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblSerie = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblPedido = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DtTipo = New System.Windows.Forms.ComboBox()
        Me.Lbldocumento = New System.Windows.Forms.Label()
        Me.pan_pag = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtMonto = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxtCardnumber = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LblTotal = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LblSaldo = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LblVuelto = New System.Windows.Forms.Label()
        Me.CmdAperturar = New System.Windows.Forms.Button()
        Me.CmdCancelar = New System.Windows.Forms.Button()
        Me.panHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'panHeader
        '
        Me.panHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(31, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(141, Byte), Integer))
        Me.panHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.panHeader.Height = 40
        Me.panHeader.Name = "panHeader"
        Me.panHeader.TabIndex = 0
        Me.panHeader.Controls.Add(Me.lblCaption)
        '
        'lblCaption
        '
        Me.lblCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCaption.ForeColor = System.Drawing.Color.White
        Me.lblCaption.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblCaption.Text = "  PAGO A CUENTA"
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 28)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Serie"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblSerie
        '
        Me.LblSerie.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblSerie.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblSerie.ForeColor = System.Drawing.Color.FromArgb(CType(CType(31, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(141, Byte), Integer))
        Me.LblSerie.Location = New System.Drawing.Point(95, 50)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(120, 28)
        Me.LblSerie.TabIndex = 2
        Me.LblSerie.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(228, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 28)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Pedido"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblPedido
        '
        Me.LblPedido.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblPedido.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblPedido.ForeColor = System.Drawing.Color.FromArgb(CType(CType(31, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(141, Byte), Integer))
        Me.LblPedido.Location = New System.Drawing.Point(299, 50)
        Me.LblPedido.Name = "LblPedido"
        Me.LblPedido.Size = New System.Drawing.Size(140, 28)
        Me.LblPedido.TabIndex = 4
        Me.LblPedido.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 86)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 28)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Tipo Doc."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DtTipo
        '
        Me.DtTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtTipo.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.DtTipo.FormattingEnabled = True
        Me.DtTipo.Location = New System.Drawing.Point(95, 88)
        Me.DtTipo.Name = "DtTipo"
        Me.DtTipo.Size = New System.Drawing.Size(344, 25)
        Me.DtTipo.TabIndex = 6
        '
        'Lbldocumento
        '
        Me.Lbldocumento.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Lbldocumento.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.Lbldocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Lbldocumento.Location = New System.Drawing.Point(452, 86)
        Me.Lbldocumento.Name = "Lbldocumento"
        Me.Lbldocumento.Size = New System.Drawing.Size(310, 28)
        Me.Lbldocumento.TabIndex = 7
        Me.Lbldocumento.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pan_pag
        '
        Me.pan_pag.AutoScroll = True
        Me.pan_pag.Location = New System.Drawing.Point(12, 122)
        Me.pan_pag.Name = "pan_pag"
        Me.pan_pag.Size = New System.Drawing.Size(750, 300)
        Me.pan_pag.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 432)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 28)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Monto"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtMonto
        '
        Me.TxtMonto.Enabled = False
        Me.TxtMonto.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.TxtMonto.Location = New System.Drawing.Point(95, 432)
        Me.TxtMonto.Name = "TxtMonto"
        Me.TxtMonto.Size = New System.Drawing.Size(220, 30)
        Me.TxtMonto.TabIndex = 10
        Me.TxtMonto.Text = "0.00"
        Me.TxtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label14.Location = New System.Drawing.Point(12, 470)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(180, 26)
        Me.Label14.TabIndex = 11
        Me.Label14.Text = "BIN Card / Nro Op. / Ref."
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtCardnumber
        '
        Me.TxtCardnumber.Enabled = False
        Me.TxtCardnumber.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.TxtCardnumber.Location = New System.Drawing.Point(195, 472)
        Me.TxtCardnumber.Name = "TxtCardnumber"
        Me.TxtCardnumber.Size = New System.Drawing.Size(567, 25)
        Me.TxtCardnumber.TabIndex = 12
        '
        'panSep
        '
        Dim panSep As New Panel()
        panSep.BackColor = System.Drawing.Color.FromArgb(200, 200, 200)
        panSep.Location = New System.Drawing.Point(12, 505)
        panSep.Size = New System.Drawing.Size(750, 1)
        panSep.TabIndex = 99
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.Label10.Location = New System.Drawing.Point(12, 512)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(130, 38)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Monto Total"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblTotal
        '
        Me.LblTotal.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LblTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.LblTotal.Location = New System.Drawing.Point(145, 510)
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Size = New System.Drawing.Size(200, 42)
        Me.LblTotal.TabIndex = 14
        Me.LblTotal.Text = "0.00"
        Me.LblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(390, 512)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 38)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Saldo a pagar"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblSaldo
        '
        Me.LblSaldo.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LblSaldo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(43, Byte), Integer))
        Me.LblSaldo.Location = New System.Drawing.Point(513, 510)
        Me.LblSaldo.Name = "LblSaldo"
        Me.LblSaldo.Size = New System.Drawing.Size(180, 42)
        Me.LblSaldo.TabIndex = 16
        Me.LblSaldo.Text = "0.00"
        Me.LblSaldo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.Label11.Location = New System.Drawing.Point(12, 556)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(130, 38)
        Me.Label11.TabIndex = 17
        Me.Label11.Text = "Vuelto / Cambio"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblVuelto
        '
        Me.LblVuelto.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LblVuelto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(31, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(141, Byte), Integer))
        Me.LblVuelto.Location = New System.Drawing.Point(145, 554)
        Me.LblVuelto.Name = "LblVuelto"
        Me.LblVuelto.Size = New System.Drawing.Size(200, 42)
        Me.LblVuelto.TabIndex = 18
        Me.LblVuelto.Text = "0.00"
        Me.LblVuelto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmdAperturar
        '
        Me.CmdAperturar.Enabled = False
        Me.CmdAperturar.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.CmdAperturar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdAperturar.FlatAppearance.BorderSize = 0
        Me.CmdAperturar.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.CmdAperturar.ForeColor = System.Drawing.Color.White
        Me.CmdAperturar.Location = New System.Drawing.Point(240, 608)
        Me.CmdAperturar.Name = "CmdAperturar"
        Me.CmdAperturar.Size = New System.Drawing.Size(255, 50)
        Me.CmdAperturar.TabIndex = 20
        Me.CmdAperturar.Text = "✔  Guardar"
        Me.CmdAperturar.UseVisualStyleBackColor = False
        '
        'CmdCancelar
        '
        Me.CmdCancelar.BackColor = System.Drawing.Color.FromArgb(CType(CType(189, Byte), Integer), CType(CType(195, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.CmdCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancelar.FlatAppearance.BorderSize = 0
        Me.CmdCancelar.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.CmdCancelar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.CmdCancelar.Location = New System.Drawing.Point(507, 608)
        Me.CmdCancelar.Name = "CmdCancelar"
        Me.CmdCancelar.Size = New System.Drawing.Size(255, 50)
        Me.CmdCancelar.TabIndex = 21
        Me.CmdCancelar.Text = "✖  Salir"
        Me.CmdCancelar.UseVisualStyleBackColor = False
        '
        'Acuenta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(776, 672)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Acuenta"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pago a cuenta"
        Me.Controls.Add(Me.panHeader)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LblSerie)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LblPedido)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DtTipo)
        Me.Controls.Add(Me.Lbldocumento)
        Me.Controls.Add(Me.pan_pag)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtMonto)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TxtCardnumber)
        Me.Controls.Add(panSep)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.LblTotal)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.LblSaldo)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.LblVuelto)
        Me.Controls.Add(Me.CmdAperturar)
        Me.Controls.Add(Me.CmdCancelar)
        Me.panHeader.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents panHeader As Panel
    Friend WithEvents lblCaption As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents LblSerie As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents LblPedido As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents DtTipo As ComboBox
    Friend WithEvents Lbldocumento As Label
    Friend WithEvents pan_pag As FlowLayoutPanel
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtMonto As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents TxtCardnumber As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents LblTotal As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents LblSaldo As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents LblVuelto As Label
    Friend WithEvents CmdAperturar As Button
    Friend WithEvents CmdCancelar As Button
End Class
