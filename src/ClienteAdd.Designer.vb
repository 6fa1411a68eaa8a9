<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClienteAdd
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ClienteAdd))
        Me.TxtTelf = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtEmail = New System.Windows.Forms.TextBox()
        Me.lblPais = New System.Windows.Forms.Label()
        Me.LblRegion = New System.Windows.Forms.Label()
        Me.Lblprovincia = New System.Windows.Forms.Label()
        Me.LblDistrito = New System.Windows.Forms.Label()
        Me.TxtUbigeo = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDir = New System.Windows.Forms.TextBox()
        Me.TxtNom = New System.Windows.Forms.TextBox()
        Me.TxtRuc = New System.Windows.Forms.TextBox()
        Me.CboTipo = New Qios.DevSuite.Components.QComboBox()
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.btnVerifica = New System.Windows.Forms.ToolStripButton()
        Me.toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtTelf
        '
        Me.TxtTelf.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtTelf.Location = New System.Drawing.Point(199, 205)
        Me.TxtTelf.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtTelf.MaxLength = 15
        Me.TxtTelf.Name = "TxtTelf"
        Me.TxtTelf.Size = New System.Drawing.Size(514, 30)
        Me.TxtTelf.TabIndex = 5
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(19, 205)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(173, 30)
        Me.Label10.TabIndex = 220
        Me.Label10.Text = "Teléfono"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(19, 237)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(175, 30)
        Me.Label9.TabIndex = 219
        Me.Label9.Text = "Email"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtEmail
        '
        Me.TxtEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtEmail.Location = New System.Drawing.Point(199, 237)
        Me.TxtEmail.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtEmail.MaxLength = 100
        Me.TxtEmail.Name = "TxtEmail"
        Me.TxtEmail.Size = New System.Drawing.Size(514, 30)
        Me.TxtEmail.TabIndex = 6
        '
        'lblPais
        '
        Me.lblPais.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPais.Location = New System.Drawing.Point(199, 414)
        Me.lblPais.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPais.Name = "lblPais"
        Me.lblPais.Size = New System.Drawing.Size(514, 32)
        Me.lblPais.TabIndex = 218
        Me.lblPais.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblRegion
        '
        Me.LblRegion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblRegion.Location = New System.Drawing.Point(199, 378)
        Me.LblRegion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblRegion.Name = "LblRegion"
        Me.LblRegion.Size = New System.Drawing.Size(514, 32)
        Me.LblRegion.TabIndex = 217
        Me.LblRegion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Lblprovincia
        '
        Me.Lblprovincia.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lblprovincia.Location = New System.Drawing.Point(199, 343)
        Me.Lblprovincia.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Lblprovincia.Name = "Lblprovincia"
        Me.Lblprovincia.Size = New System.Drawing.Size(514, 32)
        Me.Lblprovincia.TabIndex = 216
        Me.Lblprovincia.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblDistrito
        '
        Me.LblDistrito.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDistrito.Location = New System.Drawing.Point(199, 307)
        Me.LblDistrito.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblDistrito.Name = "LblDistrito"
        Me.LblDistrito.Size = New System.Drawing.Size(514, 32)
        Me.LblDistrito.TabIndex = 215
        Me.LblDistrito.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtUbigeo
        '
        Me.TxtUbigeo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtUbigeo.Location = New System.Drawing.Point(199, 268)
        Me.TxtUbigeo.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtUbigeo.MaxLength = 100
        Me.TxtUbigeo.Name = "TxtUbigeo"
        Me.TxtUbigeo.Size = New System.Drawing.Size(514, 30)
        Me.TxtUbigeo.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(19, 268)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(175, 30)
        Me.Label7.TabIndex = 214
        Me.Label7.Text = "Distrito"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(19, 173)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(175, 30)
        Me.Label4.TabIndex = 213
        Me.Label4.Text = "Dirección"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(19, 141)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(175, 30)
        Me.Label3.TabIndex = 212
        Me.Label3.Text = "Razón social"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 104)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(175, 30)
        Me.Label2.TabIndex = 211
        Me.Label2.Text = "Nro. de documento"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(17, 64)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(175, 30)
        Me.Label1.TabIndex = 210
        Me.Label1.Text = "Tipo de documento"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDir
        '
        Me.txtDir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDir.Location = New System.Drawing.Point(199, 173)
        Me.txtDir.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDir.MaxLength = 100
        Me.txtDir.Name = "txtDir"
        Me.txtDir.Size = New System.Drawing.Size(514, 30)
        Me.txtDir.TabIndex = 4
        '
        'TxtNom
        '
        Me.TxtNom.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNom.Location = New System.Drawing.Point(199, 141)
        Me.TxtNom.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtNom.MaxLength = 100
        Me.TxtNom.Name = "TxtNom"
        Me.TxtNom.Size = New System.Drawing.Size(514, 30)
        Me.TxtNom.TabIndex = 3
        '
        'TxtRuc
        '
        Me.TxtRuc.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtRuc.Location = New System.Drawing.Point(199, 104)
        Me.TxtRuc.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtRuc.MaxLength = 11
        Me.TxtRuc.Name = "TxtRuc"
        Me.TxtRuc.Size = New System.Drawing.Size(513, 30)
        Me.TxtRuc.TabIndex = 0
        '
        'CboTipo
        '
        Me.CboTipo.Enabled = False
        Me.CboTipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboTipo.Location = New System.Drawing.Point(199, 66)
        Me.CboTipo.Name = "CboTipo"
        Me.CboTipo.Size = New System.Drawing.Size(513, 31)
        Me.CboTipo.TabIndex = 1
        '
        'toolbar
        '
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave, Me.ToolStripSeparator1, Me.btnVerifica})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(732, 39)
        Me.toolbar.TabIndex = 227
        Me.toolbar.Text = "ToolStrip1"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'btnVerifica
        '
        Me.btnVerifica.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnVerifica.Name = "btnVerifica"
        Me.btnVerifica.Size = New System.Drawing.Size(36, 36)
        Me.btnVerifica.Text = "🔎 Verificar cliente"
        '
        'ClienteAdd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(732, 494)
        Me.Controls.Add(Me.toolbar)
        Me.Controls.Add(Me.CboTipo)
        Me.Controls.Add(Me.TxtTelf)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtEmail)
        Me.Controls.Add(Me.lblPais)
        Me.Controls.Add(Me.LblRegion)
        Me.Controls.Add(Me.Lblprovincia)
        Me.Controls.Add(Me.LblDistrito)
        Me.Controls.Add(Me.TxtUbigeo)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtDir)
        Me.Controls.Add(Me.TxtNom)
        Me.Controls.Add(Me.TxtRuc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ClienteAdd"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cliente"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtTelf As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblPais As System.Windows.Forms.Label
    Friend WithEvents LblRegion As System.Windows.Forms.Label
    Friend WithEvents Lblprovincia As System.Windows.Forms.Label
    Friend WithEvents LblDistrito As System.Windows.Forms.Label
    Friend WithEvents TxtUbigeo As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDir As System.Windows.Forms.TextBox
    Friend WithEvents TxtNom As System.Windows.Forms.TextBox
    Friend WithEvents TxtRuc As System.Windows.Forms.TextBox
    Friend WithEvents CboTipo As Qios.DevSuite.Components.QComboBox
    Friend WithEvents toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents CmdSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnVerifica As System.Windows.Forms.ToolStripButton
End Class
