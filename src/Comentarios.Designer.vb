<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Comentarios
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
        Me.TxtComentarios = New System.Windows.Forms.TextBox()
        Me.CmdCancelar = New System.Windows.Forms.Button()
        Me.CmdAperturar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TxtComentarios
        '
        Me.TxtComentarios.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtComentarios.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.TxtComentarios.Location = New System.Drawing.Point(16, 16)
        Me.TxtComentarios.Multiline = True
        Me.TxtComentarios.Name = "TxtComentarios"
        Me.TxtComentarios.Size = New System.Drawing.Size(618, 262)
        Me.TxtComentarios.TabIndex = 0
        Me.TxtComentarios.AcceptsReturn = True
        Me.TxtComentarios.WordWrap = True
        '
        'CmdAperturar
        '
        Me.CmdAperturar.Enabled = False
        Me.CmdAperturar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdAperturar.BackColor = System.Drawing.Color.FromArgb(39, 174, 96)
        Me.CmdAperturar.ForeColor = System.Drawing.Color.White
        Me.CmdAperturar.Font = New System.Drawing.Font("Segoe UI Semibold", 10.5!)
        Me.CmdAperturar.Location = New System.Drawing.Point(16, 296)
        Me.CmdAperturar.Name = "CmdAperturar"
        Me.CmdAperturar.Size = New System.Drawing.Size(404, 48)
        Me.CmdAperturar.TabIndex = 1
        Me.CmdAperturar.Text = "Guardar"
        Me.CmdAperturar.UseVisualStyleBackColor = False
        '
        'CmdCancelar
        '
        Me.CmdCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancelar.BackColor = System.Drawing.Color.FromArgb(231, 76, 60)
        Me.CmdCancelar.ForeColor = System.Drawing.Color.White
        Me.CmdCancelar.Font = New System.Drawing.Font("Segoe UI Semibold", 10.5!)
        Me.CmdCancelar.Location = New System.Drawing.Point(432, 296)
        Me.CmdCancelar.Name = "CmdCancelar"
        Me.CmdCancelar.Size = New System.Drawing.Size(202, 48)
        Me.CmdCancelar.TabIndex = 2
        Me.CmdCancelar.Text = "Salir"
        Me.CmdCancelar.UseVisualStyleBackColor = False
        '
        'Comentarios
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(650, 360)
        Me.Controls.Add(Me.CmdCancelar)
        Me.Controls.Add(Me.CmdAperturar)
        Me.Controls.Add(Me.TxtComentarios)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Comentarios"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Observaciones"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtComentarios As TextBox
    Friend WithEvents CmdCancelar As Button
    Friend WithEvents CmdAperturar As Button
End Class
