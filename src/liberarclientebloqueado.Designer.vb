<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class liberarclientebloqueado
    Inherits System.Windows.Forms.Form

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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblCliente = New System.Windows.Forms.Label()
        Me.LstDocumentos = New System.Windows.Forms.ListView()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtMotivo = New System.Windows.Forms.TextBox()
        Me.CmdLiberar = New System.Windows.Forms.Button()
        Me.CmdCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 13)
        Me.Label1.Text = "Cliente"
        '
        'LblCliente
        '
        Me.LblCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblCliente.Location = New System.Drawing.Point(70, 12)
        Me.LblCliente.Name = "LblCliente"
        Me.LblCliente.Size = New System.Drawing.Size(470, 16)
        '
        'LstDocumentos
        '
        Me.LstDocumentos.FullRowSelect = True
        Me.LstDocumentos.GridLines = True
        Me.LstDocumentos.HideSelection = False
        Me.LstDocumentos.Location = New System.Drawing.Point(12, 36)
        Me.LstDocumentos.Name = "LstDocumentos"
        Me.LstDocumentos.Size = New System.Drawing.Size(528, 170)
        Me.LstDocumentos.UseCompatibleStateImageBehavior = False
        Me.LstDocumentos.View = System.Windows.Forms.View.Details
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 218)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.Text = "Motivo"
        '
        'TxtMotivo
        '
        Me.TxtMotivo.Location = New System.Drawing.Point(70, 215)
        Me.TxtMotivo.MaxLength = 200
        Me.TxtMotivo.Name = "TxtMotivo"
        Me.TxtMotivo.Size = New System.Drawing.Size(470, 20)
        '
        'CmdLiberar
        '
        Me.CmdLiberar.Location = New System.Drawing.Point(344, 246)
        Me.CmdLiberar.Name = "CmdLiberar"
        Me.CmdLiberar.Size = New System.Drawing.Size(96, 28)
        Me.CmdLiberar.Text = "Liberar cliente"
        Me.CmdLiberar.UseVisualStyleBackColor = True
        '
        'CmdCancelar
        '
        Me.CmdCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancelar.Location = New System.Drawing.Point(444, 246)
        Me.CmdCancelar.Name = "CmdCancelar"
        Me.CmdCancelar.Size = New System.Drawing.Size(96, 28)
        Me.CmdCancelar.Text = "Cancelar"
        Me.CmdCancelar.UseVisualStyleBackColor = True
        '
        'liberarclientebloqueado
        '
        Me.AcceptButton = Me.CmdLiberar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CmdCancelar
        Me.ClientSize = New System.Drawing.Size(552, 286)
        Me.Controls.Add(Me.CmdCancelar)
        Me.Controls.Add(Me.CmdLiberar)
        Me.Controls.Add(Me.TxtMotivo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LstDocumentos)
        Me.Controls.Add(Me.LblCliente)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "liberarclientebloqueado"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Liberar cliente bloqueado"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents LblCliente As Label
    Friend WithEvents LstDocumentos As ListView
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtMotivo As TextBox
    Friend WithEvents CmdLiberar As Button
    Friend WithEvents CmdCancelar As Button
End Class
