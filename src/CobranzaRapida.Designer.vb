<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CobranzaRapida
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CobranzaRapida))
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cboBanco = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LblSaldo = New System.Windows.Forms.Label()
        Me.TxtAbono = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Dtmetodo = New System.Windows.Forms.ComboBox()
        Me.LblLiquidacion = New System.Windows.Forms.Label()
        Me.TxtComentarios = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtReferencia = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.LblCliente = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LblSerie = New System.Windows.Forms.Label()
        Me.LblNumero = New System.Windows.Forms.Label()
        Me.LblTipo = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtDesde
        '
        Me.TxtDesde.Checked = False
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(420, 173)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(139, 22)
        Me.TxtDesde.TabIndex = 247
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(338, 173)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(76, 27)
        Me.Label8.TabIndex = 264
        Me.Label8.Text = "Fecha"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboBanco
        '
        Me.cboBanco.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBanco.FormattingEnabled = True
        Me.cboBanco.Location = New System.Drawing.Point(137, 219)
        Me.cboBanco.Margin = New System.Windows.Forms.Padding(4)
        Me.cboBanco.Name = "cboBanco"
        Me.cboBanco.Size = New System.Drawing.Size(422, 24)
        Me.cboBanco.TabIndex = 248
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 222)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 17)
        Me.Label6.TabIndex = 263
        Me.Label6.Text = "Banco"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(368, 343)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(44, 17)
        Me.Label7.TabIndex = 262
        Me.Label7.Text = "Saldo"
        '
        'LblSaldo
        '
        Me.LblSaldo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSaldo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSaldo.Location = New System.Drawing.Point(418, 338)
        Me.LblSaldo.Name = "LblSaldo"
        Me.LblSaldo.Size = New System.Drawing.Size(141, 27)
        Me.LblSaldo.TabIndex = 261
        Me.LblSaldo.Text = "0.00"
        Me.LblSaldo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtAbono
        '
        Me.TxtAbono.Location = New System.Drawing.Point(137, 338)
        Me.TxtAbono.Name = "TxtAbono"
        Me.TxtAbono.Size = New System.Drawing.Size(195, 22)
        Me.TxtAbono.TabIndex = 252
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 341)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(108, 17)
        Me.Label5.TabIndex = 260
        Me.Label5.Text = "Monto Abonado"
        '
        'Dtmetodo
        '
        Me.Dtmetodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Dtmetodo.FormattingEnabled = True
        Me.Dtmetodo.Location = New System.Drawing.Point(137, 251)
        Me.Dtmetodo.Margin = New System.Windows.Forms.Padding(4)
        Me.Dtmetodo.Name = "Dtmetodo"
        Me.Dtmetodo.Size = New System.Drawing.Size(422, 24)
        Me.Dtmetodo.TabIndex = 249
        '
        'LblLiquidacion
        '
        Me.LblLiquidacion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblLiquidacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLiquidacion.Location = New System.Drawing.Point(137, 166)
        Me.LblLiquidacion.Name = "LblLiquidacion"
        Me.LblLiquidacion.Size = New System.Drawing.Size(195, 40)
        Me.LblLiquidacion.TabIndex = 259
        Me.LblLiquidacion.Text = "0.00"
        Me.LblLiquidacion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtComentarios
        '
        Me.TxtComentarios.Location = New System.Drawing.Point(137, 310)
        Me.TxtComentarios.Name = "TxtComentarios"
        Me.TxtComentarios.Size = New System.Drawing.Size(422, 22)
        Me.TxtComentarios.TabIndex = 251
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 313)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 17)
        Me.Label4.TabIndex = 258
        Me.Label4.Text = "Comentarios"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 178)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 17)
        Me.Label3.TabIndex = 257
        Me.Label3.Text = "Monto a liquidar"
        '
        'TxtReferencia
        '
        Me.TxtReferencia.Location = New System.Drawing.Point(137, 282)
        Me.TxtReferencia.Name = "TxtReferencia"
        Me.TxtReferencia.Size = New System.Drawing.Size(422, 22)
        Me.TxtReferencia.TabIndex = 250
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 285)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 17)
        Me.Label2.TabIndex = 256
        Me.Label2.Text = "Referencia"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 254)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 17)
        Me.Label1.TabIndex = 255
        Me.Label1.Text = "Tipo de pago"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(575, 39)
        Me.ToolStrip1.TabIndex = 254
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Enabled = False
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar "
        Me.CmdSave.ToolTipText = "Cancelar documentos seleccionados"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 50)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(51, 17)
        Me.Label9.TabIndex = 265
        Me.Label9.Text = "Cliente"
        '
        'LblCliente
        '
        Me.LblCliente.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCliente.Location = New System.Drawing.Point(137, 42)
        Me.LblCliente.Name = "LblCliente"
        Me.LblCliente.Size = New System.Drawing.Size(422, 27)
        Me.LblCliente.TabIndex = 266
        Me.LblCliente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(9, 83)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(41, 17)
        Me.Label10.TabIndex = 268
        Me.Label10.Text = "Serie"
        '
        'LblSerie
        '
        Me.LblSerie.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSerie.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSerie.Location = New System.Drawing.Point(137, 78)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(59, 27)
        Me.LblSerie.TabIndex = 267
        Me.LblSerie.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblNumero
        '
        Me.LblNumero.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblNumero.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNumero.Location = New System.Drawing.Point(341, 78)
        Me.LblNumero.Name = "LblNumero"
        Me.LblNumero.Size = New System.Drawing.Size(218, 27)
        Me.LblNumero.TabIndex = 269
        Me.LblNumero.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblTipo
        '
        Me.LblTipo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblTipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTipo.Location = New System.Drawing.Point(137, 114)
        Me.LblTipo.Name = "LblTipo"
        Me.LblTipo.Size = New System.Drawing.Size(422, 27)
        Me.LblTipo.TabIndex = 270
        Me.LblTipo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(242, 83)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(80, 17)
        Me.Label11.TabIndex = 271
        Me.Label11.Text = "Documento"
        '
        'CobranzaRapida
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(575, 395)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.LblTipo)
        Me.Controls.Add(Me.LblNumero)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.LblSerie)
        Me.Controls.Add(Me.LblCliente)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtDesde)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cboBanco)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.LblSaldo)
        Me.Controls.Add(Me.TxtAbono)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Dtmetodo)
        Me.Controls.Add(Me.LblLiquidacion)
        Me.Controls.Add(Me.TxtComentarios)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtReferencia)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CobranzaRapida"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cobranza Rapida"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label8 As Label
    Friend WithEvents cboBanco As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents LblSaldo As Label
    Friend WithEvents TxtAbono As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Dtmetodo As ComboBox
    Friend WithEvents LblLiquidacion As Label
    Friend WithEvents TxtComentarios As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtReferencia As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents Label9 As Label
    Friend WithEvents LblCliente As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents LblSerie As Label
    Friend WithEvents LblNumero As Label
    Friend WithEvents LblTipo As Label
    Friend WithEvents Label11 As Label
End Class
