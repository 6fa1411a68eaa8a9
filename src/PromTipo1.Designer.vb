<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PromTipo1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PromTipo1))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TxtCodigo = New System.Windows.Forms.TextBox()
        Me.TxtPrecio = New System.Windows.Forms.TextBox()
        Me.LblCod = New System.Windows.Forms.Label()
        Me.LblFactor = New System.Windows.Forms.Label()
        Me.LblDescripcion = New System.Windows.Forms.Label()
        Me.LblCantidad = New System.Windows.Forms.Label()
        Me.TxtComentarios = New System.Windows.Forms.TextBox()
        Me.TxtCant = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TxtHora = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblId = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CboTipoTienda = New System.Windows.Forms.ComboBox()
        Me.Tm = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(684, 27)
        Me.ToolStrip1.TabIndex = 87
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(24, 36)
        Me.CmdSave.Text = "💾 Guardar promoción"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 27)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(684, 301)
        Me.TabControl1.TabIndex = 90
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.CboTipoTienda)
        Me.TabPage1.Controls.Add(Me.LblId)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.TxtCodigo)
        Me.TabPage1.Controls.Add(Me.TxtPrecio)
        Me.TabPage1.Controls.Add(Me.LblCod)
        Me.TabPage1.Controls.Add(Me.LblFactor)
        Me.TabPage1.Controls.Add(Me.LblDescripcion)
        Me.TabPage1.Controls.Add(Me.LblCantidad)
        Me.TabPage1.Controls.Add(Me.TxtComentarios)
        Me.TabPage1.Controls.Add(Me.TxtCant)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(676, 272)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Regla de promoción"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(676, 272)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Vigencia [Duración de la promoción]"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TxtCodigo
        '
        Me.TxtCodigo.Location = New System.Drawing.Point(112, 46)
        Me.TxtCodigo.MaxLength = 10
        Me.TxtCodigo.Name = "TxtCodigo"
        Me.TxtCodigo.Size = New System.Drawing.Size(165, 22)
        Me.TxtCodigo.TabIndex = 90
        '
        'TxtPrecio
        '
        Me.TxtPrecio.Location = New System.Drawing.Point(112, 158)
        Me.TxtPrecio.MaxLength = 10
        Me.TxtPrecio.Name = "TxtPrecio"
        Me.TxtPrecio.Size = New System.Drawing.Size(165, 22)
        Me.TxtPrecio.TabIndex = 92
        Me.TxtPrecio.Text = "0.00"
        Me.TxtPrecio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LblCod
        '
        Me.LblCod.AutoSize = True
        Me.LblCod.Location = New System.Drawing.Point(15, 49)
        Me.LblCod.Name = "LblCod"
        Me.LblCod.Size = New System.Drawing.Size(52, 17)
        Me.LblCod.TabIndex = 94
        Me.LblCod.Text = "Código"
        '
        'LblFactor
        '
        Me.LblFactor.AutoSize = True
        Me.LblFactor.Location = New System.Drawing.Point(15, 161)
        Me.LblFactor.Name = "LblFactor"
        Me.LblFactor.Size = New System.Drawing.Size(48, 17)
        Me.LblFactor.TabIndex = 98
        Me.LblFactor.Text = "Precio"
        '
        'LblDescripcion
        '
        Me.LblDescripcion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDescripcion.Location = New System.Drawing.Point(112, 71)
        Me.LblDescripcion.Name = "LblDescripcion"
        Me.LblDescripcion.Size = New System.Drawing.Size(547, 46)
        Me.LblDescripcion.TabIndex = 95
        Me.LblDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCantidad
        '
        Me.LblCantidad.AutoSize = True
        Me.LblCantidad.Location = New System.Drawing.Point(15, 133)
        Me.LblCantidad.Name = "LblCantidad"
        Me.LblCantidad.Size = New System.Drawing.Size(64, 17)
        Me.LblCantidad.TabIndex = 96
        Me.LblCantidad.Text = "Cantidad"
        '
        'TxtComentarios
        '
        Me.TxtComentarios.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtComentarios.Location = New System.Drawing.Point(112, 189)
        Me.TxtComentarios.MaxLength = 100
        Me.TxtComentarios.Multiline = True
        Me.TxtComentarios.Name = "TxtComentarios"
        Me.TxtComentarios.Size = New System.Drawing.Size(547, 63)
        Me.TxtComentarios.TabIndex = 93
        '
        'TxtCant
        '
        Me.TxtCant.Location = New System.Drawing.Point(112, 130)
        Me.TxtCant.MaxLength = 10
        Me.TxtCant.Name = "TxtCant"
        Me.TxtCant.Size = New System.Drawing.Size(165, 22)
        Me.TxtCant.TabIndex = 91
        Me.TxtCant.Text = "0.00"
        Me.TxtCant.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 199)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 17)
        Me.Label2.TabIndex = 97
        Me.Label2.Text = "Descripción"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TxtHora)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.TxtHasta)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.TxtDesde)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(670, 120)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        '
        'TxtHora
        '
        Me.TxtHora.CustomFormat = "hh:mm:ss"
        Me.TxtHora.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.TxtHora.Location = New System.Drawing.Point(106, 77)
        Me.TxtHora.Name = "TxtHora"
        Me.TxtHora.ShowUpDown = True
        Me.TxtHora.Size = New System.Drawing.Size(132, 22)
        Me.TxtHora.TabIndex = 5
        Me.TxtHora.Value = New Date(2017, 11, 17, 0, 0, 0, 0)
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(95, 17)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Hora de inicio"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(106, 49)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(132, 22)
        Me.TxtHasta.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 51)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 17)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Hasta"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(106, 21)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(132, 22)
        Me.TxtDesde.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(49, 17)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Desde"
        '
        'LblId
        '
        Me.LblId.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblId.Location = New System.Drawing.Point(112, 11)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(165, 29)
        Me.LblId.TabIndex = 100
        Me.LblId.Text = "Id"
        Me.LblId.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(21, 17)
        Me.Label4.TabIndex = 99
        Me.Label4.Text = "ID"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(284, 12)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(83, 28)
        Me.Label7.TabIndex = 102
        Me.Label7.Text = "Válida en"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CboTipoTienda
        '
        Me.CboTipoTienda.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTipoTienda.FormattingEnabled = True
        Me.CboTipoTienda.Items.AddRange(New Object() {"NORTEX CONCEPTO", "NORTEX DESCUENTO", "VELARA DESCUENTO"})
        Me.CboTipoTienda.Location = New System.Drawing.Point(370, 15)
        Me.CboTipoTienda.Name = "CboTipoTienda"
        Me.CboTipoTienda.Size = New System.Drawing.Size(287, 24)
        Me.CboTipoTienda.TabIndex = 101
        '
        'Tm
        '
        '
        'PromTipo1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 328)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PromTipo1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Precio especial por cantidad mínima"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TxtCodigo As TextBox
    Friend WithEvents TxtPrecio As TextBox
    Friend WithEvents LblCod As Label
    Friend WithEvents LblFactor As Label
    Friend WithEvents LblDescripcion As Label
    Friend WithEvents LblCantidad As Label
    Friend WithEvents TxtComentarios As TextBox
    Friend WithEvents TxtCant As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TxtHora As DateTimePicker
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label3 As Label
    Friend WithEvents LblId As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents CboTipoTienda As ComboBox
    Friend WithEvents Tm As Timer
End Class
