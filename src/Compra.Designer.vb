<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Compra
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Compra))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblCliente = New System.Windows.Forms.Label()
        Me.btncliente = New System.Windows.Forms.Button()
        Me.TxtRuc = New System.Windows.Forms.TextBox()
        Me.dtTipo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtSerie = New System.Windows.Forms.TextBox()
        Me.TxtCorre = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtTotal = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LblIgv = New System.Windows.Forms.Label()
        Me.LblSubTotal = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.CmdGuardar = New System.Windows.Forms.Button()
        Me.TxtfEmision = New System.Windows.Forms.MaskedTextBox()
        Me.TxtfVence = New System.Windows.Forms.MaskedTextBox()
        Me.TxtFactor = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtTc = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LblCliente)
        Me.Panel1.Controls.Add(Me.btncliente)
        Me.Panel1.Controls.Add(Me.TxtRuc)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(694, 71)
        Me.Panel1.TabIndex = 0
        '
        'LblCliente
        '
        Me.LblCliente.Location = New System.Drawing.Point(192, 24)
        Me.LblCliente.Name = "LblCliente"
        Me.LblCliente.Size = New System.Drawing.Size(491, 20)
        Me.LblCliente.TabIndex = 32
        Me.LblCliente.Text = "Nombre"
        '
        'btncliente
        '
        Me.btncliente.FlatAppearance.BorderSize = 0
        Me.btncliente.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btncliente.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btncliente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btncliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btncliente.ForeColor = System.Drawing.Color.Gainsboro
        Me.btncliente.Image = CType(resources.GetObject("btncliente.Image"), System.Drawing.Image)
        Me.btncliente.Location = New System.Drawing.Point(12, 11)
        Me.btncliente.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btncliente.Name = "btncliente"
        Me.btncliente.Size = New System.Drawing.Size(40, 43)
        Me.btncliente.TabIndex = 1
        Me.btncliente.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btncliente.UseVisualStyleBackColor = True
        '
        'TxtRuc
        '
        Me.TxtRuc.Location = New System.Drawing.Point(58, 22)
        Me.TxtRuc.Name = "TxtRuc"
        Me.TxtRuc.Size = New System.Drawing.Size(128, 22)
        Me.TxtRuc.TabIndex = 0
        '
        'dtTipo
        '
        Me.dtTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtTipo.FormattingEnabled = True
        Me.dtTipo.Location = New System.Drawing.Point(229, 84)
        Me.dtTipo.Name = "dtTipo"
        Me.dtTipo.Size = New System.Drawing.Size(454, 24)
        Me.dtTipo.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 87)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(199, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Tipo de comprobante de pago"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 135)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Serie"
        '
        'TxtSerie
        '
        Me.TxtSerie.Location = New System.Drawing.Point(12, 155)
        Me.TxtSerie.MaxLength = 5
        Me.TxtSerie.Name = "TxtSerie"
        Me.TxtSerie.Size = New System.Drawing.Size(64, 22)
        Me.TxtSerie.TabIndex = 4
        '
        'TxtCorre
        '
        Me.TxtCorre.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCorre.Location = New System.Drawing.Point(90, 155)
        Me.TxtCorre.MaxLength = 10
        Me.TxtCorre.Name = "TxtCorre"
        Me.TxtCorre.Size = New System.Drawing.Size(132, 22)
        Me.TxtCorre.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(90, 135)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(132, 17)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Correlativo"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(226, 135)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(119, 17)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Fecha de emisión"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(362, 135)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(146, 17)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Fecha de vencimiento"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(10, 200)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(132, 19)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Total"
        '
        'TxtTotal
        '
        Me.TxtTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtTotal.Location = New System.Drawing.Point(13, 222)
        Me.TxtTotal.Name = "TxtTotal"
        Me.TxtTotal.Size = New System.Drawing.Size(132, 22)
        Me.TxtTotal.TabIndex = 11
        Me.TxtTotal.Text = "0.00"
        Me.TxtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(234, 200)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(45, 21)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Igv"
        '
        'LblIgv
        '
        Me.LblIgv.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblIgv.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblIgv.Location = New System.Drawing.Point(154, 223)
        Me.LblIgv.Name = "LblIgv"
        Me.LblIgv.Size = New System.Drawing.Size(128, 20)
        Me.LblIgv.TabIndex = 14
        Me.LblIgv.Text = "0.00"
        Me.LblIgv.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblSubTotal
        '
        Me.LblSubTotal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSubTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSubTotal.Location = New System.Drawing.Point(288, 222)
        Me.LblSubTotal.Name = "LblSubTotal"
        Me.LblSubTotal.Size = New System.Drawing.Size(143, 20)
        Me.LblSubTotal.TabIndex = 16
        Me.LblSubTotal.Text = "0.00"
        Me.LblSubTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(351, 200)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(80, 18)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "Sub Total"
        '
        'CmdSalir
        '
        Me.CmdSalir.FlatAppearance.BorderSize = 0
        Me.CmdSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdSalir.Location = New System.Drawing.Point(466, 281)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(217, 65)
        Me.CmdSalir.TabIndex = 138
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
        Me.CmdGuardar.Location = New System.Drawing.Point(246, 281)
        Me.CmdGuardar.Name = "CmdGuardar"
        Me.CmdGuardar.Size = New System.Drawing.Size(214, 65)
        Me.CmdGuardar.TabIndex = 137
        Me.CmdGuardar.Text = "Guardar"
        Me.CmdGuardar.UseVisualStyleBackColor = True
        '
        'TxtfEmision
        '
        Me.TxtfEmision.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtfEmision.Location = New System.Drawing.Point(229, 155)
        Me.TxtfEmision.Mask = "##-##-####"
        Me.TxtfEmision.Name = "TxtfEmision"
        Me.TxtfEmision.Size = New System.Drawing.Size(130, 22)
        Me.TxtfEmision.TabIndex = 7
        '
        'TxtfVence
        '
        Me.TxtfVence.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtfVence.Location = New System.Drawing.Point(365, 155)
        Me.TxtfVence.Mask = "##-##-####"
        Me.TxtfVence.Name = "TxtfVence"
        Me.TxtfVence.Size = New System.Drawing.Size(143, 22)
        Me.TxtfVence.TabIndex = 8
        '
        'TxtFactor
        '
        Me.TxtFactor.Location = New System.Drawing.Point(517, 155)
        Me.TxtFactor.MaxLength = 5
        Me.TxtFactor.Name = "TxtFactor"
        Me.TxtFactor.Size = New System.Drawing.Size(75, 22)
        Me.TxtFactor.TabIndex = 9
        Me.TxtFactor.Text = "0.00"
        Me.TxtFactor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(514, 135)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(78, 19)
        Me.Label8.TabIndex = 139
        Me.Label8.Text = "Factor IGV"
        '
        'TxtTc
        '
        Me.TxtTc.Location = New System.Drawing.Point(598, 155)
        Me.TxtTc.MaxLength = 5
        Me.TxtTc.Name = "TxtTc"
        Me.TxtTc.Size = New System.Drawing.Size(85, 22)
        Me.TxtTc.TabIndex = 10
        Me.TxtTc.Text = "0.00"
        Me.TxtTc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(595, 135)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(88, 19)
        Me.Label9.TabIndex = 141
        Me.Label9.Text = "Tip. Cambio"
        '
        'Compra
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(694, 380)
        Me.Controls.Add(Me.TxtTc)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtFactor)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxtfVence)
        Me.Controls.Add(Me.TxtfEmision)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdGuardar)
        Me.Controls.Add(Me.LblSubTotal)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.LblIgv)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxtTotal)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtCorre)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtSerie)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dtTipo)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Compra"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Registrar compra"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TxtRuc As System.Windows.Forms.TextBox
    Friend WithEvents btncliente As System.Windows.Forms.Button
    Friend WithEvents LblCliente As System.Windows.Forms.Label
    Friend WithEvents dtTipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtSerie As System.Windows.Forms.TextBox
    Friend WithEvents TxtCorre As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LblIgv As System.Windows.Forms.Label
    Friend WithEvents LblSubTotal As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CmdSalir As System.Windows.Forms.Button
    Friend WithEvents CmdGuardar As System.Windows.Forms.Button
    Friend WithEvents TxtfEmision As System.Windows.Forms.MaskedTextBox
    Friend WithEvents TxtfVence As System.Windows.Forms.MaskedTextBox
    Friend WithEvents TxtFactor As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents TxtTc As TextBox
    Friend WithEvents Label9 As Label
End Class
