<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Almacen
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Almacen))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtAlm = New System.Windows.Forms.TextBox()
        Me.TxtDir = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtContact = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ChkEstado = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LblId = New System.Windows.Forms.Label()
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.toolbar.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 61)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 17)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Almacén"
        '
        'TxtAlm
        '
        Me.TxtAlm.Location = New System.Drawing.Point(79, 59)
        Me.TxtAlm.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtAlm.Name = "TxtAlm"
        Me.TxtAlm.Size = New System.Drawing.Size(368, 22)
        Me.TxtAlm.TabIndex = 2
        '
        'TxtDir
        '
        Me.TxtDir.Location = New System.Drawing.Point(79, 91)
        Me.TxtDir.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDir.Name = "TxtDir"
        Me.TxtDir.Size = New System.Drawing.Size(368, 22)
        Me.TxtDir.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 93)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Dirección"
        '
        'TxtContact
        '
        Me.TxtContact.Location = New System.Drawing.Point(79, 123)
        Me.TxtContact.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtContact.Name = "TxtContact"
        Me.TxtContact.Size = New System.Drawing.Size(368, 22)
        Me.TxtContact.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 125)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 17)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Contacto"
        '
        'ChkEstado
        '
        Me.ChkEstado.AutoSize = True
        Me.ChkEstado.Location = New System.Drawing.Point(80, 166)
        Me.ChkEstado.Margin = New System.Windows.Forms.Padding(4)
        Me.ChkEstado.Name = "ChkEstado"
        Me.ChkEstado.Size = New System.Drawing.Size(154, 21)
        Me.ChkEstado.TabIndex = 7
        Me.ChkEstado.Text = "Estado del almacén"
        Me.ChkEstado.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(50, 24)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 17)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Id"
        '
        'LblId
        '
        Me.LblId.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblId.Location = New System.Drawing.Point(80, 19)
        Me.LblId.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(116, 20)
        Me.LblId.TabIndex = 11
        '
        'toolbar
        '
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(477, 39)
        Me.toolbar.TabIndex = 230
        Me.toolbar.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(0, 39)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(477, 241)
        Me.TabControl1.TabIndex = 231
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TxtAlm)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.LblId)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.TxtDir)
        Me.TabPage1.Controls.Add(Me.ChkEstado)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.TxtContact)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(469, 212)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Almacén"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Almacen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(477, 309)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.toolbar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Almacen"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Almacén"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents TxtAlm As TextBox
    Friend WithEvents TxtDir As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtContact As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents ChkEstado As CheckBox
    Friend WithEvents Label4 As Label
    Friend WithEvents LblId As Label
    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
End Class
