<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Packing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Packing))
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.CmdAceptar = New System.Windows.Forms.Button()
        Me.TxtCantidad = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblArt = New System.Windows.Forms.Label()
        Me.TxtCodigo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtUmed = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.dtumedm = New System.Windows.Forms.ComboBox()
        Me.TxtDistribucion = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LblRegistro = New System.Windows.Forms.Label()
        Me.TxtColor = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 61)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 13)
        Me.Label4.TabIndex = 113
        Me.Label4.Text = "Descripción"
        '
        'CmdSalir
        '
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdSalir.Location = New System.Drawing.Point(442, 245)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(93, 29)
        Me.CmdSalir.TabIndex = 7
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'CmdAceptar
        '
        Me.CmdAceptar.Image = CType(resources.GetObject("CmdAceptar.Image"), System.Drawing.Image)
        Me.CmdAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdAceptar.Location = New System.Drawing.Point(334, 245)
        Me.CmdAceptar.Name = "CmdAceptar"
        Me.CmdAceptar.Size = New System.Drawing.Size(93, 29)
        Me.CmdAceptar.TabIndex = 6
        Me.CmdAceptar.Text = "Guardar"
        Me.CmdAceptar.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.CmdAceptar.UseVisualStyleBackColor = True
        '
        'TxtCantidad
        '
        Me.TxtCantidad.Location = New System.Drawing.Point(160, 143)
        Me.TxtCantidad.Name = "TxtCantidad"
        Me.TxtCantidad.Size = New System.Drawing.Size(111, 20)
        Me.TxtCantidad.TabIndex = 3
        Me.TxtCantidad.Text = "0.00"
        Me.TxtCantidad.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(95, 145)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(49, 13)
        Me.Label3.TabIndex = 111
        Me.Label3.Text = "Cantidad"
        '
        'LblArt
        '
        Me.LblArt.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblArt.Location = New System.Drawing.Point(77, 57)
        Me.LblArt.Name = "LblArt"
        Me.LblArt.Size = New System.Drawing.Size(455, 21)
        Me.LblArt.TabIndex = 107
        Me.LblArt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtCodigo
        '
        Me.TxtCodigo.Location = New System.Drawing.Point(77, 34)
        Me.TxtCodigo.Name = "TxtCodigo"
        Me.TxtCodigo.Size = New System.Drawing.Size(111, 20)
        Me.TxtCodigo.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 106
        Me.Label1.Text = "Código"
        '
        'dtUmed
        '
        Me.dtUmed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtUmed.FormattingEnabled = True
        Me.dtUmed.Location = New System.Drawing.Point(160, 116)
        Me.dtUmed.Name = "dtUmed"
        Me.dtUmed.Size = New System.Drawing.Size(375, 21)
        Me.dtUmed.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(132, 13)
        Me.Label2.TabIndex = 115
        Me.Label2.Text = "Unidad de media  Packing"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 184)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(125, 13)
        Me.Label5.TabIndex = 117
        Me.Label5.Text = "Unidad de media  minima"
        '
        'dtumedm
        '
        Me.dtumedm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtumedm.FormattingEnabled = True
        Me.dtumedm.Location = New System.Drawing.Point(160, 181)
        Me.dtumedm.Name = "dtumedm"
        Me.dtumedm.Size = New System.Drawing.Size(375, 21)
        Me.dtumedm.TabIndex = 4
        '
        'TxtDistribucion
        '
        Me.TxtDistribucion.Location = New System.Drawing.Point(160, 208)
        Me.TxtDistribucion.MaxLength = 100
        Me.TxtDistribucion.Name = "TxtDistribucion"
        Me.TxtDistribucion.Size = New System.Drawing.Size(375, 20)
        Me.TxtDistribucion.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(15, 211)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(97, 13)
        Me.Label6.TabIndex = 119
        Me.Label6.Text = "Distribución interna"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 9)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(46, 13)
        Me.Label7.TabIndex = 120
        Me.Label7.Text = "Registro"
        '
        'LblRegistro
        '
        Me.LblRegistro.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblRegistro.Location = New System.Drawing.Point(77, 5)
        Me.LblRegistro.Name = "LblRegistro"
        Me.LblRegistro.Size = New System.Drawing.Size(111, 21)
        Me.LblRegistro.TabIndex = 121
        Me.LblRegistro.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtColor
        '
        Me.TxtColor.Location = New System.Drawing.Point(77, 81)
        Me.TxtColor.MaxLength = 20
        Me.TxtColor.Name = "TxtColor"
        Me.TxtColor.Size = New System.Drawing.Size(170, 20)
        Me.TxtColor.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 84)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 123
        Me.Label8.Text = "Color"
        '
        'Packing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(544, 300)
        Me.Controls.Add(Me.TxtColor)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.LblRegistro)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxtDistribucion)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.dtumedm)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.dtUmed)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdAceptar)
        Me.Controls.Add(Me.TxtCantidad)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LblArt)
        Me.Controls.Add(Me.TxtCodigo)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Packing"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuración de Packing"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label4 As Label
    Friend WithEvents CmdSalir As Button
    Friend WithEvents CmdAceptar As Button
    Friend WithEvents TxtCantidad As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents LblArt As Label
    Friend WithEvents TxtCodigo As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents dtUmed As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents dtumedm As ComboBox
    Friend WithEvents TxtDistribucion As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents LblRegistro As Label
    Friend WithEvents TxtColor As TextBox
    Friend WithEvents Label8 As Label
End Class
