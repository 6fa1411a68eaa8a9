<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Buscar
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Buscar))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtBuscar = New System.Windows.Forms.TextBox()
        Me.CmdBuscar = New System.Windows.Forms.Button()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Dato"
        '
        'TxtBuscar
        '
        Me.TxtBuscar.Location = New System.Drawing.Point(71, 5)
        Me.TxtBuscar.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtBuscar.Name = "TxtBuscar"
        Me.TxtBuscar.Size = New System.Drawing.Size(696, 22)
        Me.TxtBuscar.TabIndex = 1
        '
        'CmdBuscar
        '
        Me.CmdBuscar.Location = New System.Drawing.Point(769, 3)
        Me.CmdBuscar.Margin = New System.Windows.Forms.Padding(4)
        Me.CmdBuscar.Name = "CmdBuscar"
        Me.CmdBuscar.Size = New System.Drawing.Size(79, 26)
        Me.CmdBuscar.TabIndex = 2
        Me.CmdBuscar.Text = "Buscar"
        Me.CmdBuscar.UseVisualStyleBackColor = True
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 31)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(4)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(853, 298)
        Me.LstDetalle.TabIndex = 3
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'Buscar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(853, 329)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.CmdBuscar)
        Me.Controls.Add(Me.TxtBuscar)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Buscar"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Búsquedas"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents TxtBuscar As TextBox
    Friend WithEvents CmdBuscar As Button
    Friend WithEvents LstDetalle As ListView
End Class
