<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Cupon
    Inherits Qios.DevSuite.Components.Ribbon.QRibbonForm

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
        Me.QRibbonCaption1 = New Qios.DevSuite.Components.Ribbon.QRibbonCaption()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblCodigo = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtNumero = New System.Windows.Forms.TextBox()
        Me.LblVigencia = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LblEstado = New System.Windows.Forms.Label()
        Me.CmdAceptar = New System.Windows.Forms.Button()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.LblDscto = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        CType(Me.QRibbonCaption1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'QRibbonCaption1
        '
        Me.QRibbonCaption1.Location = New System.Drawing.Point(0, 0)
        Me.QRibbonCaption1.Name = "QRibbonCaption1"
        Me.QRibbonCaption1.Size = New System.Drawing.Size(528, 29)
        Me.QRibbonCaption1.TabIndex = 1
        Me.QRibbonCaption1.Text = "Cupon"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(29, 86)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Código de Cliente"
        '
        'LblCodigo
        '
        Me.LblCodigo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblCodigo.Location = New System.Drawing.Point(166, 81)
        Me.LblCodigo.Name = "LblCodigo"
        Me.LblCodigo.Size = New System.Drawing.Size(188, 27)
        Me.LblCodigo.TabIndex = 3
        Me.LblCodigo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(29, 130)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(123, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Numero de Cupón"
        '
        'TxtNumero
        '
        Me.TxtNumero.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNumero.Location = New System.Drawing.Point(166, 124)
        Me.TxtNumero.MaxLength = 15
        Me.TxtNumero.Name = "TxtNumero"
        Me.TxtNumero.Size = New System.Drawing.Size(319, 26)
        Me.TxtNumero.TabIndex = 5
        '
        'LblVigencia
        '
        Me.LblVigencia.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblVigencia.Location = New System.Drawing.Point(166, 167)
        Me.LblVigencia.Name = "LblVigencia"
        Me.LblVigencia.Size = New System.Drawing.Size(322, 28)
        Me.LblVigencia.TabIndex = 6
        Me.LblVigencia.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(29, 173)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Vigencia"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(34, 217)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Estado"
        '
        'LblEstado
        '
        Me.LblEstado.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblEstado.Location = New System.Drawing.Point(166, 212)
        Me.LblEstado.Name = "LblEstado"
        Me.LblEstado.Size = New System.Drawing.Size(188, 27)
        Me.LblEstado.TabIndex = 9
        Me.LblEstado.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CmdAceptar
        '
        Me.CmdAceptar.Location = New System.Drawing.Point(174, 306)
        Me.CmdAceptar.Name = "CmdAceptar"
        Me.CmdAceptar.Size = New System.Drawing.Size(162, 38)
        Me.CmdAceptar.TabIndex = 10
        Me.CmdAceptar.Text = "Obtener"
        Me.CmdAceptar.UseVisualStyleBackColor = True
        '
        'CmdSalir
        '
        Me.CmdSalir.Location = New System.Drawing.Point(342, 306)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(162, 38)
        Me.CmdSalir.TabIndex = 11
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'LblDscto
        '
        Me.LblDscto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDscto.Location = New System.Drawing.Point(166, 251)
        Me.LblDscto.Name = "LblDscto"
        Me.LblDscto.Size = New System.Drawing.Size(188, 27)
        Me.LblDscto.TabIndex = 13
        Me.LblDscto.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(34, 256)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 17)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "%Descuento"
        '
        'Cupon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(528, 370)
        Me.Controls.Add(Me.LblDscto)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdAceptar)
        Me.Controls.Add(Me.LblEstado)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LblVigencia)
        Me.Controls.Add(Me.TxtNumero)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LblCodigo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.QRibbonCaption1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Cupon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cupon"
        CType(Me.QRibbonCaption1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents QRibbonCaption1 As Qios.DevSuite.Components.Ribbon.QRibbonCaption
    Friend WithEvents Label1 As Label
    Friend WithEvents LblCodigo As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtNumero As TextBox
    Friend WithEvents LblVigencia As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents LblEstado As Label
    Friend WithEvents CmdAceptar As Button
    Friend WithEvents CmdSalir As Button
    Friend WithEvents LblDscto As Label
    Friend WithEvents Label6 As Label
End Class
