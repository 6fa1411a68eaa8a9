<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Tomaconteofisico
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Tomaconteofisico))
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.CmdAceptar = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblId = New System.Windows.Forms.Label()
        Me.TxtDescripción = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.DtAlmacen = New System.Windows.Forms.ComboBox()
        Me.DtZona = New System.Windows.Forms.ComboBox()
        Me.TxtFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtResponsable = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.DtEstado = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(15, 127)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(63, 13)
        Me.Label6.TabIndex = 125
        Me.Label6.Text = "Descripción"
        '
        'CmdSalir
        '
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdSalir.Location = New System.Drawing.Point(400, 288)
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
        Me.CmdAceptar.Location = New System.Drawing.Point(292, 288)
        Me.CmdAceptar.Name = "CmdAceptar"
        Me.CmdAceptar.Size = New System.Drawing.Size(93, 29)
        Me.CmdAceptar.TabIndex = 6
        Me.CmdAceptar.Text = "Guardar"
        Me.CmdAceptar.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.CmdAceptar.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 124
        Me.Label1.Text = "Inventario"
        '
        'LblId
        '
        Me.LblId.AutoSize = True
        Me.LblId.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblId.Location = New System.Drawing.Point(115, 15)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(15, 15)
        Me.LblId.TabIndex = 126
        Me.LblId.Text = "0"
        '
        'TxtDescripción
        '
        Me.TxtDescripción.Location = New System.Drawing.Point(115, 124)
        Me.TxtDescripción.MaxLength = 100
        Me.TxtDescripción.Name = "TxtDescripción"
        Me.TxtDescripción.Size = New System.Drawing.Size(375, 20)
        Me.TxtDescripción.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 130
        Me.Label2.Text = "Zona"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 42)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 13)
        Me.Label5.TabIndex = 129
        Me.Label5.Text = "Almacén"
        '
        'DtAlmacen
        '
        Me.DtAlmacen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtAlmacen.FormattingEnabled = True
        Me.DtAlmacen.Location = New System.Drawing.Point(115, 39)
        Me.DtAlmacen.Name = "DtAlmacen"
        Me.DtAlmacen.Size = New System.Drawing.Size(375, 21)
        Me.DtAlmacen.TabIndex = 0
        '
        'DtZona
        '
        Me.DtZona.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtZona.FormattingEnabled = True
        Me.DtZona.Location = New System.Drawing.Point(115, 69)
        Me.DtZona.Name = "DtZona"
        Me.DtZona.Size = New System.Drawing.Size(375, 21)
        Me.DtZona.TabIndex = 1
        '
        'TxtFecha
        '
        Me.TxtFecha.Checked = False
        Me.TxtFecha.CustomFormat = "dd/MM/yyyy hh:mm:ss"
        Me.TxtFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtFecha.Location = New System.Drawing.Point(115, 97)
        Me.TxtFecha.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtFecha.Name = "TxtFecha"
        Me.TxtFecha.Size = New System.Drawing.Size(112, 20)
        Me.TxtFecha.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 97)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 13)
        Me.Label3.TabIndex = 133
        Me.Label3.Text = "Fecha"
        '
        'TxtResponsable
        '
        Me.TxtResponsable.Location = New System.Drawing.Point(115, 150)
        Me.TxtResponsable.MaxLength = 100
        Me.TxtResponsable.Name = "TxtResponsable"
        Me.TxtResponsable.Size = New System.Drawing.Size(375, 20)
        Me.TxtResponsable.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 153)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 13)
        Me.Label4.TabIndex = 134
        Me.Label4.Text = "Responsable"
        '
        'DtEstado
        '
        Me.DtEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtEstado.FormattingEnabled = True
        Me.DtEstado.Location = New System.Drawing.Point(115, 176)
        Me.DtEstado.Name = "DtEstado"
        Me.DtEstado.Size = New System.Drawing.Size(375, 21)
        Me.DtEstado.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 179)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(92, 13)
        Me.Label7.TabIndex = 136
        Me.Label7.Text = "Estado de la toma"
        '
        'Tomaconteofisico
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(506, 344)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.DtEstado)
        Me.Controls.Add(Me.TxtResponsable)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtFecha)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DtZona)
        Me.Controls.Add(Me.TxtDescripción)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.DtAlmacen)
        Me.Controls.Add(Me.LblId)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdAceptar)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Tomaconteofisico"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Programa un conteo fisico"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label6 As Label
    Friend WithEvents CmdSalir As Button
    Friend WithEvents CmdAceptar As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents LblId As Label
    Friend WithEvents TxtDescripción As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents DtAlmacen As ComboBox
    Friend WithEvents DtZona As ComboBox
    Friend WithEvents TxtFecha As DateTimePicker
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtResponsable As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents DtEstado As ComboBox
    Friend WithEvents Label7 As Label
End Class
