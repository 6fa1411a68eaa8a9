<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CobrarCliente
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CobrarCliente))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtReferencia = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtComentarios = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LblLiquidacion = New System.Windows.Forms.Label()
        Me.Dtmetodo = New System.Windows.Forms.ComboBox()
        Me.TxtAbono = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LblSaldo = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cboBanco = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(559, 39)
        Me.ToolStrip1.TabIndex = 229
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
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 142)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 17)
        Me.Label1.TabIndex = 231
        Me.Label1.Text = "Tipo de pago"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 173)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 17)
        Me.Label2.TabIndex = 232
        Me.Label2.Text = "Referencia"
        '
        'TxtReferencia
        '
        Me.TxtReferencia.Location = New System.Drawing.Point(124, 170)
        Me.TxtReferencia.Name = "TxtReferencia"
        Me.TxtReferencia.Size = New System.Drawing.Size(422, 22)
        Me.TxtReferencia.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 17)
        Me.Label3.TabIndex = 234
        Me.Label3.Text = "Monto a liquidar"
        '
        'TxtComentarios
        '
        Me.TxtComentarios.Location = New System.Drawing.Point(124, 198)
        Me.TxtComentarios.Name = "TxtComentarios"
        Me.TxtComentarios.Size = New System.Drawing.Size(422, 22)
        Me.TxtComentarios.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 201)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 17)
        Me.Label4.TabIndex = 236
        Me.Label4.Text = "Comentarios"
        '
        'LblLiquidacion
        '
        Me.LblLiquidacion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblLiquidacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLiquidacion.Location = New System.Drawing.Point(124, 54)
        Me.LblLiquidacion.Name = "LblLiquidacion"
        Me.LblLiquidacion.Size = New System.Drawing.Size(195, 40)
        Me.LblLiquidacion.TabIndex = 238
        Me.LblLiquidacion.Text = "0.00"
        Me.LblLiquidacion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Dtmetodo
        '
        Me.Dtmetodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Dtmetodo.FormattingEnabled = True
        Me.Dtmetodo.Location = New System.Drawing.Point(124, 139)
        Me.Dtmetodo.Margin = New System.Windows.Forms.Padding(4)
        Me.Dtmetodo.Name = "Dtmetodo"
        Me.Dtmetodo.Size = New System.Drawing.Size(422, 24)
        Me.Dtmetodo.TabIndex = 2
        '
        'TxtAbono
        '
        Me.TxtAbono.Location = New System.Drawing.Point(124, 226)
        Me.TxtAbono.Name = "TxtAbono"
        Me.TxtAbono.Size = New System.Drawing.Size(195, 22)
        Me.TxtAbono.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(5, 229)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(108, 17)
        Me.Label5.TabIndex = 240
        Me.Label5.Text = "Monto Abonado"
        '
        'LblSaldo
        '
        Me.LblSaldo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSaldo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSaldo.Location = New System.Drawing.Point(405, 226)
        Me.LblSaldo.Name = "LblSaldo"
        Me.LblSaldo.Size = New System.Drawing.Size(141, 27)
        Me.LblSaldo.TabIndex = 241
        Me.LblSaldo.Text = "0.00"
        Me.LblSaldo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(355, 231)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(44, 17)
        Me.Label7.TabIndex = 242
        Me.Label7.Text = "Saldo"
        '
        'cboBanco
        '
        Me.cboBanco.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBanco.FormattingEnabled = True
        Me.cboBanco.Location = New System.Drawing.Point(124, 107)
        Me.cboBanco.Margin = New System.Windows.Forms.Padding(4)
        Me.cboBanco.Name = "cboBanco"
        Me.cboBanco.Size = New System.Drawing.Size(422, 24)
        Me.cboBanco.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(4, 110)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 17)
        Me.Label6.TabIndex = 244
        Me.Label6.Text = "Banco"
        '
        'TxtDesde
        '
        Me.TxtDesde.Checked = False
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(407, 61)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(139, 22)
        Me.TxtDesde.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(325, 61)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(76, 27)
        Me.Label8.TabIndex = 246
        Me.Label8.Text = "Fecha"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CobrarCliente
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(559, 267)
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
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CobrarCliente"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cancelación de documentos"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtReferencia As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtComentarios As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents LblLiquidacion As Label
    Friend WithEvents Dtmetodo As ComboBox
    Friend WithEvents TxtAbono As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents LblSaldo As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents cboBanco As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label8 As Label
End Class
