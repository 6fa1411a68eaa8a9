<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArticuloComp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArticuloComp))
        Me.TxtDato4 = New System.Windows.Forms.TextBox()
        Me.TxtDato0 = New System.Windows.Forms.TextBox()
        Me.LblId = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.CmdAceptar = New System.Windows.Forms.Button()
        Me.LblDesc = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TxtDato4
        '
        Me.TxtDato4.Location = New System.Drawing.Point(89, 35)
        Me.TxtDato4.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato4.MaxLength = 30
        Me.TxtDato4.Name = "TxtDato4"
        Me.TxtDato4.Size = New System.Drawing.Size(137, 22)
        Me.TxtDato4.TabIndex = 227
        Me.TxtDato4.Text = "0.00"
        Me.TxtDato4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxtDato0
        '
        Me.TxtDato0.Location = New System.Drawing.Point(89, 8)
        Me.TxtDato0.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato0.MaxLength = 20
        Me.TxtDato0.Name = "TxtDato0"
        Me.TxtDato0.Size = New System.Drawing.Size(137, 22)
        Me.TxtDato0.TabIndex = 225
        '
        'LblId
        '
        Me.LblId.AutoSize = True
        Me.LblId.Location = New System.Drawing.Point(14, 11)
        Me.LblId.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(52, 17)
        Me.LblId.TabIndex = 229
        Me.LblId.Text = "Código"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 38)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 17)
        Me.Label3.TabIndex = 230
        Me.Label3.Text = "Cantidad"
        '
        'CmdSalir
        '
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdSalir.Location = New System.Drawing.Point(405, 94)
        Me.CmdSalir.Margin = New System.Windows.Forms.Padding(4)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(179, 65)
        Me.CmdSalir.TabIndex = 232
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'CmdAceptar
        '
        Me.CmdAceptar.Enabled = False
        Me.CmdAceptar.Image = CType(resources.GetObject("CmdAceptar.Image"), System.Drawing.Image)
        Me.CmdAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdAceptar.Location = New System.Drawing.Point(208, 94)
        Me.CmdAceptar.Margin = New System.Windows.Forms.Padding(4)
        Me.CmdAceptar.Name = "CmdAceptar"
        Me.CmdAceptar.Size = New System.Drawing.Size(182, 65)
        Me.CmdAceptar.TabIndex = 231
        Me.CmdAceptar.Text = "Guardar"
        Me.CmdAceptar.UseVisualStyleBackColor = True
        '
        'LblDesc
        '
        Me.LblDesc.Location = New System.Drawing.Point(234, 8)
        Me.LblDesc.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblDesc.Name = "LblDesc"
        Me.LblDesc.Size = New System.Drawing.Size(350, 22)
        Me.LblDesc.TabIndex = 233
        '
        'ArticuloComp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(597, 215)
        Me.ControlBox = False
        Me.Controls.Add(Me.LblDesc)
        Me.Controls.Add(Me.TxtDato4)
        Me.Controls.Add(Me.TxtDato0)
        Me.Controls.Add(Me.LblId)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdAceptar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "ArticuloComp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Componente de artículos"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtDato4 As TextBox
    Friend WithEvents TxtDato0 As TextBox
    Friend WithEvents LblId As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents CmdSalir As Button
    Friend WithEvents CmdAceptar As Button
    Friend WithEvents LblDesc As Label
End Class
