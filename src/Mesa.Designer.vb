<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Mesa
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Mesa))
        Me.Txtdato2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LblId = New System.Windows.Forms.Label()
        Me.DtArea = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtDato1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DtEstado = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'Txtdato2
        '
        Me.Txtdato2.Location = New System.Drawing.Point(172, 116)
        Me.Txtdato2.Margin = New System.Windows.Forms.Padding(4)
        Me.Txtdato2.MaxLength = 256
        Me.Txtdato2.Name = "Txtdato2"
        Me.Txtdato2.Size = New System.Drawing.Size(452, 22)
        Me.Txtdato2.TabIndex = 107
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(29, 116)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 17)
        Me.Label2.TabIndex = 116
        Me.Label2.Text = "Número"
        '
        'LblId
        '
        Me.LblId.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblId.Location = New System.Drawing.Point(172, 54)
        Me.LblId.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(116, 20)
        Me.LblId.TabIndex = 115
        '
        'DtArea
        '
        Me.DtArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtArea.FormattingEnabled = True
        Me.DtArea.Location = New System.Drawing.Point(172, 148)
        Me.DtArea.Margin = New System.Windows.Forms.Padding(4)
        Me.DtArea.Name = "DtArea"
        Me.DtArea.Size = New System.Drawing.Size(289, 24)
        Me.DtArea.TabIndex = 108
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(28, 152)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(38, 17)
        Me.Label7.TabIndex = 114
        Me.Label7.Text = "Area"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(28, 58)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 17)
        Me.Label4.TabIndex = 113
        Me.Label4.Text = "Id"
        '
        'TxtDato1
        '
        Me.TxtDato1.Location = New System.Drawing.Point(172, 86)
        Me.TxtDato1.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato1.MaxLength = 256
        Me.TxtDato1.Name = "TxtDato1"
        Me.TxtDato1.Size = New System.Drawing.Size(452, 22)
        Me.TxtDato1.TabIndex = 106
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(29, 86)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 17)
        Me.Label1.TabIndex = 112
        Me.Label1.Text = "Descripción"
        '
        'DtEstado
        '
        Me.DtEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtEstado.FormattingEnabled = True
        Me.DtEstado.Items.AddRange(New Object() {"Libre", "Ocupado", "Reservado"})
        Me.DtEstado.Location = New System.Drawing.Point(172, 180)
        Me.DtEstado.Margin = New System.Windows.Forms.Padding(4)
        Me.DtEstado.Name = "DtEstado"
        Me.DtEstado.Size = New System.Drawing.Size(289, 24)
        Me.DtEstado.TabIndex = 117
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(29, 183)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 17)
        Me.Label3.TabIndex = 118
        Me.Label3.Text = "Estado"
        '
        'toolbar
        '
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(643, 39)
        Me.toolbar.TabIndex = 228
        Me.toolbar.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'Mesa
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 236)
        Me.Controls.Add(Me.toolbar)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DtEstado)
        Me.Controls.Add(Me.Txtdato2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LblId)
        Me.Controls.Add(Me.DtArea)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtDato1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Mesa"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mesa"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Txtdato2 As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents LblId As Label
    Friend WithEvents DtArea As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtDato1 As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents DtEstado As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
End Class
