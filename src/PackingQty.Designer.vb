<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class PackingQty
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PackingQty))
        Me.TxtCantidad = New System.Windows.Forms.TextBox()
        Me.LblText = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TxtCantidad
        '
        Me.TxtCantidad.Location = New System.Drawing.Point(245, 54)
        Me.TxtCantidad.Name = "TxtCantidad"
        Me.TxtCantidad.Size = New System.Drawing.Size(111, 20)
        Me.TxtCantidad.TabIndex = 112
        Me.TxtCantidad.Text = "0.00"
        Me.TxtCantidad.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LblText
        '
        Me.LblText.AutoSize = True
        Me.LblText.Location = New System.Drawing.Point(62, 57)
        Me.LblText.Name = "LblText"
        Me.LblText.Size = New System.Drawing.Size(166, 13)
        Me.LblText.TabIndex = 113
        Me.LblText.Text = "Ingrese la cantidad total de bultos"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(175, 115)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(138, 31)
        Me.Button1.TabIndex = 114
        Me.Button1.Text = "Imprimir PDF"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PackingQty
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(491, 173)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TxtCantidad)
        Me.Controls.Add(Me.LblText)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PackingQty"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Indicar cantidad de bultos"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtCantidad As TextBox
    Friend WithEvents LblText As Label
    Friend WithEvents Button1 As Button
End Class
