<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NumPAD
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.cmddiv = New MetroFramework.Controls.MetroTile()
        Me.CmdMul = New MetroFramework.Controls.MetroTile()
        Me.Cmdmen = New MetroFramework.Controls.MetroTile()
        Me.Cmd7 = New MetroFramework.Controls.MetroTile()
        Me.Cmd8 = New MetroFramework.Controls.MetroTile()
        Me.Cmd9 = New MetroFramework.Controls.MetroTile()
        Me.CmdMas = New MetroFramework.Controls.MetroTile()
        Me.Cmd4 = New MetroFramework.Controls.MetroTile()
        Me.Cmd5 = New MetroFramework.Controls.MetroTile()
        Me.Cmd6 = New MetroFramework.Controls.MetroTile()
        Me.Cmdent = New MetroFramework.Controls.MetroTile()
        Me.Cmd1 = New MetroFramework.Controls.MetroTile()
        Me.Cmd2 = New MetroFramework.Controls.MetroTile()
        Me.Cmd3 = New MetroFramework.Controls.MetroTile()
        Me.Cmd0 = New MetroFramework.Controls.MetroTile()
        Me.Cmdpun = New MetroFramework.Controls.MetroTile()
        Me.CmdBack = New MetroFramework.Controls.MetroTile()
        Me.SuspendLayout()
        '
        'cmddiv
        '
        Me.cmddiv.ActiveControl = Nothing
        Me.cmddiv.Location = New System.Drawing.Point(145, 16)
        Me.cmddiv.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmddiv.Name = "cmddiv"
        Me.cmddiv.Size = New System.Drawing.Size(119, 73)
        Me.cmddiv.TabIndex = 0
        Me.cmddiv.Text = "/"
        Me.cmddiv.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmddiv.TileImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmddiv.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.cmddiv.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.cmddiv.UseSelectable = True
        '
        'CmdMul
        '
        Me.CmdMul.ActiveControl = Nothing
        Me.CmdMul.Location = New System.Drawing.Point(272, 16)
        Me.CmdMul.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CmdMul.Name = "CmdMul"
        Me.CmdMul.Size = New System.Drawing.Size(119, 73)
        Me.CmdMul.TabIndex = 1
        Me.CmdMul.Text = "*"
        Me.CmdMul.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CmdMul.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.CmdMul.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.CmdMul.UseSelectable = True
        '
        'Cmdmen
        '
        Me.Cmdmen.ActiveControl = Nothing
        Me.Cmdmen.Location = New System.Drawing.Point(399, 16)
        Me.Cmdmen.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmdmen.Name = "Cmdmen"
        Me.Cmdmen.Size = New System.Drawing.Size(104, 73)
        Me.Cmdmen.TabIndex = 2
        Me.Cmdmen.Text = "-"
        Me.Cmdmen.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmdmen.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmdmen.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmdmen.UseSelectable = True
        '
        'Cmd7
        '
        Me.Cmd7.ActiveControl = Nothing
        Me.Cmd7.Location = New System.Drawing.Point(19, 96)
        Me.Cmd7.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd7.Name = "Cmd7"
        Me.Cmd7.Size = New System.Drawing.Size(119, 73)
        Me.Cmd7.TabIndex = 3
        Me.Cmd7.Text = "7"
        Me.Cmd7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd7.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd7.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd7.UseSelectable = True
        '
        'Cmd8
        '
        Me.Cmd8.ActiveControl = Nothing
        Me.Cmd8.Location = New System.Drawing.Point(145, 96)
        Me.Cmd8.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd8.Name = "Cmd8"
        Me.Cmd8.Size = New System.Drawing.Size(119, 73)
        Me.Cmd8.TabIndex = 4
        Me.Cmd8.Text = "8"
        Me.Cmd8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd8.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd8.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd8.UseSelectable = True
        '
        'Cmd9
        '
        Me.Cmd9.ActiveControl = Nothing
        Me.Cmd9.Location = New System.Drawing.Point(272, 96)
        Me.Cmd9.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd9.Name = "Cmd9"
        Me.Cmd9.Size = New System.Drawing.Size(119, 73)
        Me.Cmd9.TabIndex = 5
        Me.Cmd9.Text = "9"
        Me.Cmd9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd9.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd9.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd9.UseSelectable = True
        '
        'CmdMas
        '
        Me.CmdMas.ActiveControl = Nothing
        Me.CmdMas.Location = New System.Drawing.Point(399, 96)
        Me.CmdMas.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CmdMas.Name = "CmdMas"
        Me.CmdMas.Size = New System.Drawing.Size(104, 153)
        Me.CmdMas.TabIndex = 6
        Me.CmdMas.Text = "+"
        Me.CmdMas.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CmdMas.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.CmdMas.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.CmdMas.UseSelectable = True
        '
        'Cmd4
        '
        Me.Cmd4.ActiveControl = Nothing
        Me.Cmd4.Location = New System.Drawing.Point(19, 176)
        Me.Cmd4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd4.Name = "Cmd4"
        Me.Cmd4.Size = New System.Drawing.Size(119, 73)
        Me.Cmd4.TabIndex = 7
        Me.Cmd4.Text = "4"
        Me.Cmd4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd4.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd4.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd4.UseSelectable = True
        '
        'Cmd5
        '
        Me.Cmd5.ActiveControl = Nothing
        Me.Cmd5.Location = New System.Drawing.Point(145, 176)
        Me.Cmd5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd5.Name = "Cmd5"
        Me.Cmd5.Size = New System.Drawing.Size(119, 73)
        Me.Cmd5.TabIndex = 8
        Me.Cmd5.Text = "5"
        Me.Cmd5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd5.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd5.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd5.UseSelectable = True
        '
        'Cmd6
        '
        Me.Cmd6.ActiveControl = Nothing
        Me.Cmd6.Location = New System.Drawing.Point(272, 176)
        Me.Cmd6.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd6.Name = "Cmd6"
        Me.Cmd6.Size = New System.Drawing.Size(119, 73)
        Me.Cmd6.TabIndex = 9
        Me.Cmd6.Text = "6"
        Me.Cmd6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd6.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd6.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd6.UseSelectable = True
        '
        'Cmdent
        '
        Me.Cmdent.ActiveControl = Nothing
        Me.Cmdent.Location = New System.Drawing.Point(399, 256)
        Me.Cmdent.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmdent.Name = "Cmdent"
        Me.Cmdent.Size = New System.Drawing.Size(104, 153)
        Me.Cmdent.TabIndex = 10
        Me.Cmdent.Text = "Enter"
        Me.Cmdent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmdent.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmdent.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmdent.UseSelectable = True
        '
        'Cmd1
        '
        Me.Cmd1.ActiveControl = Nothing
        Me.Cmd1.Location = New System.Drawing.Point(19, 256)
        Me.Cmd1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd1.Name = "Cmd1"
        Me.Cmd1.Size = New System.Drawing.Size(119, 73)
        Me.Cmd1.TabIndex = 11
        Me.Cmd1.Text = "1"
        Me.Cmd1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd1.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd1.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd1.UseSelectable = True
        '
        'Cmd2
        '
        Me.Cmd2.ActiveControl = Nothing
        Me.Cmd2.Location = New System.Drawing.Point(145, 256)
        Me.Cmd2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd2.Name = "Cmd2"
        Me.Cmd2.Size = New System.Drawing.Size(119, 73)
        Me.Cmd2.TabIndex = 12
        Me.Cmd2.Text = "2"
        Me.Cmd2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd2.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd2.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd2.UseSelectable = True
        '
        'Cmd3
        '
        Me.Cmd3.ActiveControl = Nothing
        Me.Cmd3.Location = New System.Drawing.Point(272, 256)
        Me.Cmd3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd3.Name = "Cmd3"
        Me.Cmd3.Size = New System.Drawing.Size(119, 73)
        Me.Cmd3.TabIndex = 13
        Me.Cmd3.Text = "3"
        Me.Cmd3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd3.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd3.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd3.UseSelectable = True
        '
        'Cmd0
        '
        Me.Cmd0.ActiveControl = Nothing
        Me.Cmd0.Location = New System.Drawing.Point(19, 336)
        Me.Cmd0.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd0.Name = "Cmd0"
        Me.Cmd0.Size = New System.Drawing.Size(245, 73)
        Me.Cmd0.TabIndex = 14
        Me.Cmd0.Text = "0"
        Me.Cmd0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmd0.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmd0.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmd0.UseSelectable = True
        '
        'Cmdpun
        '
        Me.Cmdpun.ActiveControl = Nothing
        Me.Cmdpun.Location = New System.Drawing.Point(272, 336)
        Me.Cmdpun.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmdpun.Name = "Cmdpun"
        Me.Cmdpun.Size = New System.Drawing.Size(119, 73)
        Me.Cmdpun.TabIndex = 15
        Me.Cmdpun.Text = "."
        Me.Cmdpun.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Cmdpun.TileTextFontSize = MetroFramework.MetroTileTextSize.Tall
        Me.Cmdpun.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.Cmdpun.UseSelectable = True
        '
        'CmdBack
        '
        Me.CmdBack.ActiveControl = Nothing
        Me.CmdBack.Location = New System.Drawing.Point(19, 16)
        Me.CmdBack.Margin = New System.Windows.Forms.Padding(4)
        Me.CmdBack.Name = "CmdBack"
        Me.CmdBack.Size = New System.Drawing.Size(119, 73)
        Me.CmdBack.TabIndex = 16
        Me.CmdBack.Text = "Back Space"
        Me.CmdBack.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CmdBack.TileImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CmdBack.TileTextFontSize = MetroFramework.MetroTileTextSize.Small
        Me.CmdBack.TileTextFontWeight = MetroFramework.MetroTileTextWeight.Bold
        Me.CmdBack.UseSelectable = True
        '
        'NumPAD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CmdBack)
        Me.Controls.Add(Me.Cmdpun)
        Me.Controls.Add(Me.Cmd0)
        Me.Controls.Add(Me.Cmd3)
        Me.Controls.Add(Me.Cmd2)
        Me.Controls.Add(Me.Cmd1)
        Me.Controls.Add(Me.Cmdent)
        Me.Controls.Add(Me.Cmd6)
        Me.Controls.Add(Me.Cmd5)
        Me.Controls.Add(Me.Cmd4)
        Me.Controls.Add(Me.CmdMas)
        Me.Controls.Add(Me.Cmd9)
        Me.Controls.Add(Me.Cmd8)
        Me.Controls.Add(Me.Cmd7)
        Me.Controls.Add(Me.Cmdmen)
        Me.Controls.Add(Me.CmdMul)
        Me.Controls.Add(Me.cmddiv)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "NumPAD"
        Me.Size = New System.Drawing.Size(525, 431)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents cmddiv As MetroFramework.Controls.MetroTile
    Private WithEvents CmdMul As MetroFramework.Controls.MetroTile
    Private WithEvents Cmdmen As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd7 As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd8 As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd9 As MetroFramework.Controls.MetroTile
    Private WithEvents CmdMas As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd4 As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd5 As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd6 As MetroFramework.Controls.MetroTile
    Private WithEvents Cmdent As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd1 As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd2 As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd3 As MetroFramework.Controls.MetroTile
    Private WithEvents Cmd0 As MetroFramework.Controls.MetroTile
    Private WithEvents Cmdpun As MetroFramework.Controls.MetroTile
    Private WithEvents CmdBack As MetroFramework.Controls.MetroTile
End Class
