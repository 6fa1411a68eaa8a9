<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KeypadNum
    Inherits Qios.DevSuite.Components.Ribbon.QRibbonForm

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
        Me.Cmd7 = New Qios.DevSuite.Components.QButton()
        Me.Cmd8 = New Qios.DevSuite.Components.QButton()
        Me.Cmd9 = New Qios.DevSuite.Components.QButton()
        Me.Cmddel = New Qios.DevSuite.Components.QButton()
        Me.Cmd4 = New Qios.DevSuite.Components.QButton()
        Me.Cmd5 = New Qios.DevSuite.Components.QButton()
        Me.Cmd6 = New Qios.DevSuite.Components.QButton()
        Me.Cmd1 = New Qios.DevSuite.Components.QButton()
        Me.Cmd2 = New Qios.DevSuite.Components.QButton()
        Me.Cmd3 = New Qios.DevSuite.Components.QButton()
        Me.Cmd0 = New Qios.DevSuite.Components.QButton()
        Me.Cmdpun = New Qios.DevSuite.Components.QButton()
        Me.Cmdok = New Qios.DevSuite.Components.QButton()
        Me.QRibbonCaption1 = New Qios.DevSuite.Components.Ribbon.QRibbonCaption()
        Me.TxtDato = New Qios.DevSuite.Components.Ribbon.QRibbonInputBox()
        CType(Me.QRibbonCaption1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cmd7
        '
        Me.Cmd7.Image = Nothing
        Me.Cmd7.Location = New System.Drawing.Point(33, 91)
        Me.Cmd7.Name = "Cmd7"
        Me.Cmd7.Size = New System.Drawing.Size(80, 80)
        Me.Cmd7.TabIndex = 1
        Me.Cmd7.Text = "7"
        '
        'Cmd8
        '
        Me.Cmd8.Image = Nothing
        Me.Cmd8.Location = New System.Drawing.Point(119, 91)
        Me.Cmd8.Name = "Cmd8"
        Me.Cmd8.Size = New System.Drawing.Size(80, 80)
        Me.Cmd8.TabIndex = 2
        Me.Cmd8.Text = "8"
        '
        'Cmd9
        '
        Me.Cmd9.Image = Nothing
        Me.Cmd9.Location = New System.Drawing.Point(205, 91)
        Me.Cmd9.Name = "Cmd9"
        Me.Cmd9.Size = New System.Drawing.Size(80, 80)
        Me.Cmd9.TabIndex = 3
        Me.Cmd9.Text = "9"
        '
        'Cmddel
        '
        Me.Cmddel.Image = Nothing
        Me.Cmddel.Location = New System.Drawing.Point(291, 91)
        Me.Cmddel.Name = "Cmddel"
        Me.Cmddel.Size = New System.Drawing.Size(80, 80)
        Me.Cmddel.TabIndex = 4
        Me.Cmddel.Text = "<<"
        '
        'Cmd4
        '
        Me.Cmd4.Image = Nothing
        Me.Cmd4.Location = New System.Drawing.Point(33, 177)
        Me.Cmd4.Name = "Cmd4"
        Me.Cmd4.Size = New System.Drawing.Size(80, 80)
        Me.Cmd4.TabIndex = 5
        Me.Cmd4.Text = "4"
        '
        'Cmd5
        '
        Me.Cmd5.Image = Nothing
        Me.Cmd5.Location = New System.Drawing.Point(119, 177)
        Me.Cmd5.Name = "Cmd5"
        Me.Cmd5.Size = New System.Drawing.Size(80, 80)
        Me.Cmd5.TabIndex = 6
        Me.Cmd5.Text = "5"
        '
        'Cmd6
        '
        Me.Cmd6.Image = Nothing
        Me.Cmd6.Location = New System.Drawing.Point(205, 177)
        Me.Cmd6.Name = "Cmd6"
        Me.Cmd6.Size = New System.Drawing.Size(80, 80)
        Me.Cmd6.TabIndex = 7
        Me.Cmd6.Text = "6"
        '
        'Cmd1
        '
        Me.Cmd1.Image = Nothing
        Me.Cmd1.Location = New System.Drawing.Point(33, 263)
        Me.Cmd1.Name = "Cmd1"
        Me.Cmd1.Size = New System.Drawing.Size(80, 80)
        Me.Cmd1.TabIndex = 8
        Me.Cmd1.Text = "1"
        '
        'Cmd2
        '
        Me.Cmd2.Image = Nothing
        Me.Cmd2.Location = New System.Drawing.Point(119, 263)
        Me.Cmd2.Name = "Cmd2"
        Me.Cmd2.Size = New System.Drawing.Size(80, 80)
        Me.Cmd2.TabIndex = 9
        Me.Cmd2.Text = "2"
        '
        'Cmd3
        '
        Me.Cmd3.Image = Nothing
        Me.Cmd3.Location = New System.Drawing.Point(205, 263)
        Me.Cmd3.Name = "Cmd3"
        Me.Cmd3.Size = New System.Drawing.Size(80, 80)
        Me.Cmd3.TabIndex = 10
        Me.Cmd3.Text = "3"
        '
        'Cmd0
        '
        Me.Cmd0.Image = Nothing
        Me.Cmd0.Location = New System.Drawing.Point(33, 349)
        Me.Cmd0.Name = "Cmd0"
        Me.Cmd0.Size = New System.Drawing.Size(166, 80)
        Me.Cmd0.TabIndex = 11
        Me.Cmd0.Text = "0"
        '
        'Cmdpun
        '
        Me.Cmdpun.Image = Nothing
        Me.Cmdpun.Location = New System.Drawing.Point(205, 349)
        Me.Cmdpun.Name = "Cmdpun"
        Me.Cmdpun.Size = New System.Drawing.Size(80, 80)
        Me.Cmdpun.TabIndex = 12
        Me.Cmdpun.Text = "."
        '
        'Cmdok
        '
        Me.Cmdok.Image = Nothing
        Me.Cmdok.Location = New System.Drawing.Point(291, 177)
        Me.Cmdok.Name = "Cmdok"
        Me.Cmdok.Size = New System.Drawing.Size(80, 252)
        Me.Cmdok.TabIndex = 13
        Me.Cmdok.Text = "OK"
        '
        'QRibbonCaption1
        '
        Me.QRibbonCaption1.Location = New System.Drawing.Point(0, 0)
        Me.QRibbonCaption1.Name = "QRibbonCaption1"
        Me.QRibbonCaption1.Size = New System.Drawing.Size(401, 29)
        Me.QRibbonCaption1.TabIndex = 13
        Me.QRibbonCaption1.Text = "Teclado"
        '
        'TxtDato
        '
        Me.TxtDato.CueText = "Ingrese el dato"
        Me.TxtDato.Enabled = False
        Me.TxtDato.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDato.Location = New System.Drawing.Point(33, 44)
        Me.TxtDato.Name = "TxtDato"
        Me.TxtDato.Size = New System.Drawing.Size(338, 31)
        Me.TxtDato.TabIndex = 0
        Me.TxtDato.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'KeypadNum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(401, 465)
        Me.Controls.Add(Me.TxtDato)
        Me.Controls.Add(Me.QRibbonCaption1)
        Me.Controls.Add(Me.Cmdok)
        Me.Controls.Add(Me.Cmdpun)
        Me.Controls.Add(Me.Cmd0)
        Me.Controls.Add(Me.Cmd3)
        Me.Controls.Add(Me.Cmd2)
        Me.Controls.Add(Me.Cmd1)
        Me.Controls.Add(Me.Cmd6)
        Me.Controls.Add(Me.Cmd5)
        Me.Controls.Add(Me.Cmd4)
        Me.Controls.Add(Me.Cmddel)
        Me.Controls.Add(Me.Cmd9)
        Me.Controls.Add(Me.Cmd8)
        Me.Controls.Add(Me.Cmd7)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "KeypadNum"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Teclado"
        CType(Me.QRibbonCaption1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Cmd7 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmd8 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmd9 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmddel As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmd4 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmd5 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmd6 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmd1 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmd2 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmd3 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmd0 As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmdpun As Qios.DevSuite.Components.QButton
    Friend WithEvents Cmdok As Qios.DevSuite.Components.QButton
    Friend WithEvents QRibbonCaption1 As Qios.DevSuite.Components.Ribbon.QRibbonCaption
    Friend WithEvents TxtDato As Qios.DevSuite.Components.Ribbon.QRibbonInputBox
End Class
