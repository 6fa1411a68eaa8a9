<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CobrarCaja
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CobrarCaja))
        Me.TxtCardnumber = New System.Windows.Forms.TextBox()
        Me.ChkDoc = New System.Windows.Forms.CheckBox()
        Me.TxtDocumento = New System.Windows.Forms.TextBox()
        Me.DtTipo = New MetroFramework.Controls.MetroComboBox()
        Me.TxtPago = New System.Windows.Forms.TextBox()
        Me.imggen = New System.Windows.Forms.ImageList(Me.components)
        Me.Img = New System.Windows.Forms.ImageList(Me.components)
        Me.pan_pag = New System.Windows.Forms.FlowLayoutPanel()
        Me.LblSaldo = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LblCorrela = New System.Windows.Forms.Label()
        Me.LblSerie = New System.Windows.Forms.Label()
        Me.LblVuelto = New System.Windows.Forms.Label()
        Me.LblTotal = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LblTipDoc = New System.Windows.Forms.Label()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.CmdGuardar = New System.Windows.Forms.Button()
        Me.pan_pag.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtCardnumber
        '
        Me.TxtCardnumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtCardnumber.Enabled = False
        Me.TxtCardnumber.Location = New System.Drawing.Point(136, 376)
        Me.TxtCardnumber.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCardnumber.Name = "TxtCardnumber"
        Me.TxtCardnumber.Size = New System.Drawing.Size(417, 20)
        Me.TxtCardnumber.TabIndex = 2
        '
        'ChkDoc
        '
        Me.ChkDoc.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkDoc.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkDoc.Enabled = False
        Me.ChkDoc.FlatAppearance.BorderSize = 0
        Me.ChkDoc.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkDoc.Location = New System.Drawing.Point(3, 3)
        Me.ChkDoc.Name = "ChkDoc"
        Me.ChkDoc.Size = New System.Drawing.Size(103, 40)
        Me.ChkDoc.TabIndex = 95
        Me.ChkDoc.Text = "Cambiar Nro."
        Me.ChkDoc.UseVisualStyleBackColor = False
        Me.ChkDoc.Visible = False
        '
        'TxtDocumento
        '
        Me.TxtDocumento.Enabled = False
        Me.TxtDocumento.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDocumento.Location = New System.Drawing.Point(112, 3)
        Me.TxtDocumento.Name = "TxtDocumento"
        Me.TxtDocumento.Size = New System.Drawing.Size(132, 39)
        Me.TxtDocumento.TabIndex = 94
        Me.TxtDocumento.Text = "0"
        Me.TxtDocumento.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TxtDocumento.Visible = False
        '
        'DtTipo
        '
        Me.DtTipo.FontSize = MetroFramework.MetroComboBoxSize.Tall
        Me.DtTipo.FormattingEnabled = True
        Me.DtTipo.ItemHeight = 29
        Me.DtTipo.Location = New System.Drawing.Point(2, 10)
        Me.DtTipo.Name = "DtTipo"
        Me.DtTipo.Size = New System.Drawing.Size(423, 35)
        Me.DtTipo.TabIndex = 90
        Me.DtTipo.UseSelectable = True
        Me.DtTipo.Visible = False
        '
        'TxtPago
        '
        Me.TxtPago.Enabled = False
        Me.TxtPago.Font = New System.Drawing.Font("Microsoft Sans Serif", 19.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPago.Location = New System.Drawing.Point(136, 274)
        Me.TxtPago.Name = "TxtPago"
        Me.TxtPago.Size = New System.Drawing.Size(190, 36)
        Me.TxtPago.TabIndex = 1
        Me.TxtPago.Text = "0.00"
        Me.TxtPago.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'imggen
        '
        Me.imggen.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imggen.ImageSize = New System.Drawing.Size(24, 24)
        Me.imggen.TransparentColor = System.Drawing.Color.Transparent
        '
        'Img
        '
        Me.Img.ImageStream = CType(resources.GetObject("Img.ImageStream"), System.Windows.Forms.ImageListStreamer)
        If Me.Img.Images.Count = 0 Then Me.Img.Images.AddRange({New System.Drawing.Bitmap(16, 16), New System.Drawing.Bitmap(16, 16), New System.Drawing.Bitmap(16, 16)})
        Me.Img.TransparentColor = System.Drawing.Color.Transparent
        Me.Img.Images.SetKeyName(0, "imprimir1.png")
        Me.Img.Images.SetKeyName(1, "ok.png")
        Me.Img.Images.SetKeyName(2, "clear.png")
        '
        'pan_pag
        '
        Me.pan_pag.AutoScroll = True
        Me.pan_pag.Controls.Add(Me.ChkDoc)
        Me.pan_pag.Controls.Add(Me.TxtDocumento)
        Me.pan_pag.Location = New System.Drawing.Point(2, 41)
        Me.pan_pag.Margin = New System.Windows.Forms.Padding(2)
        Me.pan_pag.Name = "pan_pag"
        Me.pan_pag.Size = New System.Drawing.Size(550, 231)
        Me.pan_pag.TabIndex = 132
        '
        'LblSaldo
        '
        Me.LblSaldo.Font = New System.Drawing.Font("Segoe UI", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.LblSaldo.Location = New System.Drawing.Point(417, 274)
        Me.LblSaldo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblSaldo.Name = "LblSaldo"
        Me.LblSaldo.Size = New System.Drawing.Size(138, 32)
        Me.LblSaldo.TabIndex = 131
        Me.LblSaldo.Text = "0.00"
        Me.LblSaldo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(330, 274)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 32)
        Me.Label5.TabIndex = 130
        Me.Label5.Text = "Saldo a pagar"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCorrela
        '
        Me.LblCorrela.Font = New System.Drawing.Font("Segoe UI", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.LblCorrela.Location = New System.Drawing.Point(464, 3)
        Me.LblCorrela.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblCorrela.Name = "LblCorrela"
        Me.LblCorrela.Size = New System.Drawing.Size(88, 35)
        Me.LblCorrela.TabIndex = 129
        Me.LblCorrela.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblSerie
        '
        Me.LblSerie.Font = New System.Drawing.Font("Segoe UI", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.LblSerie.Location = New System.Drawing.Point(429, 5)
        Me.LblSerie.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(31, 35)
        Me.LblSerie.TabIndex = 128
        Me.LblSerie.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblVuelto
        '
        Me.LblVuelto.Font = New System.Drawing.Font("Segoe UI", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.LblVuelto.Location = New System.Drawing.Point(417, 314)
        Me.LblVuelto.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblVuelto.Name = "LblVuelto"
        Me.LblVuelto.Size = New System.Drawing.Size(138, 36)
        Me.LblVuelto.TabIndex = 127
        Me.LblVuelto.Text = "0.00"
        Me.LblVuelto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblTotal
        '
        Me.LblTotal.Font = New System.Drawing.Font("Segoe UI", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.LblTotal.Location = New System.Drawing.Point(139, 314)
        Me.LblTotal.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Size = New System.Drawing.Size(186, 36)
        Me.LblTotal.TabIndex = 126
        Me.LblTotal.Text = "0.00"
        Me.LblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Segoe UI Semibold", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label14.Location = New System.Drawing.Point(6, 374)
        Me.Label14.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(127, 22)
        Me.Label14.TabIndex = 119
        Me.Label14.Text = "Nro Op. / Ref."
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label13.Location = New System.Drawing.Point(6, 274)
        Me.Label13.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(127, 36)
        Me.Label13.TabIndex = 118
        Me.Label13.Text = "Abono / Pago"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(330, 314)
        Me.Label11.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 36)
        Me.Label11.TabIndex = 116
        Me.Label11.Text = "Vuelto / Cambio"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(6, 314)
        Me.Label10.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(127, 36)
        Me.Label10.TabIndex = 115
        Me.Label10.Text = "Monto Total"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblTipDoc
        '
        Me.LblTipDoc.Font = New System.Drawing.Font("Segoe UI", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.LblTipDoc.Location = New System.Drawing.Point(1, 3)
        Me.LblTipDoc.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblTipDoc.Name = "LblTipDoc"
        Me.LblTipDoc.Size = New System.Drawing.Size(424, 35)
        Me.LblTipDoc.TabIndex = 135
        Me.LblTipDoc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CmdSalir
        '
        Me.CmdSalir.FlatAppearance.BorderSize = 0
        Me.CmdSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdSalir.Location = New System.Drawing.Point(391, 438)
        Me.CmdSalir.Margin = New System.Windows.Forms.Padding(2)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(163, 53)
        Me.CmdSalir.TabIndex = 134
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'CmdGuardar
        '
        Me.CmdGuardar.Enabled = False
        Me.CmdGuardar.FlatAppearance.BorderSize = 0
        Me.CmdGuardar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CmdGuardar.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdGuardar.Image = CType(resources.GetObject("CmdGuardar.Image"), System.Drawing.Image)
        Me.CmdGuardar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdGuardar.Location = New System.Drawing.Point(226, 438)
        Me.CmdGuardar.Margin = New System.Windows.Forms.Padding(2)
        Me.CmdGuardar.Name = "CmdGuardar"
        Me.CmdGuardar.Size = New System.Drawing.Size(160, 53)
        Me.CmdGuardar.TabIndex = 133
        Me.CmdGuardar.Text = "Guardar"
        Me.CmdGuardar.UseVisualStyleBackColor = True
        '
        'CobrarCaja
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(565, 552)
        Me.Controls.Add(Me.LblTipDoc)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdGuardar)
        Me.Controls.Add(Me.LblCorrela)
        Me.Controls.Add(Me.pan_pag)
        Me.Controls.Add(Me.LblSerie)
        Me.Controls.Add(Me.LblSaldo)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.DtTipo)
        Me.Controls.Add(Me.TxtCardnumber)
        Me.Controls.Add(Me.LblVuelto)
        Me.Controls.Add(Me.LblTotal)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TxtPago)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CobrarCaja"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Emisión de comprobantes"
        Me.pan_pag.ResumeLayout(False)
        Me.pan_pag.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtCardnumber As TextBox
    Friend WithEvents ChkDoc As CheckBox
    Friend WithEvents TxtDocumento As TextBox
    Friend WithEvents DtTipo As MetroFramework.Controls.MetroComboBox
    Friend WithEvents TxtPago As TextBox
    Friend WithEvents imggen As ImageList
    Friend WithEvents Img As ImageList
    Friend WithEvents Label14 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents LblCorrela As Label
    Friend WithEvents LblSerie As Label
    Friend WithEvents LblVuelto As Label
    Friend WithEvents LblTotal As Label
    Friend WithEvents LblSaldo As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents pan_pag As FlowLayoutPanel
    Friend WithEvents CmdGuardar As Button
    Friend WithEvents CmdSalir As Button
    Friend WithEvents LblTipDoc As Label
End Class
