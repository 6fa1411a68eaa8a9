<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Download
    Inherits Qios.DevSuite.Components.Ribbon.QRibbonForm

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
        Me.components = New System.ComponentModel.Container()
        Me.LblMensaje = New System.Windows.Forms.Label()
        Me.pbi = New System.Windows.Forms.ProgressBar()
        Me.Pbd = New System.Windows.Forms.ProgressBar()
        Me.CmdCerrar = New System.Windows.Forms.Button()
        Me.tm = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'LblMensaje
        '
        Me.LblMensaje.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMensaje.Location = New System.Drawing.Point(19, 23)
        Me.LblMensaje.Name = "LblMensaje"
        Me.LblMensaje.Size = New System.Drawing.Size(685, 112)
        Me.LblMensaje.TabIndex = 0
        '
        'pbi
        '
        Me.pbi.Location = New System.Drawing.Point(22, 218)
        Me.pbi.Name = "pbi"
        Me.pbi.Size = New System.Drawing.Size(682, 39)
        Me.pbi.TabIndex = 1
        Me.pbi.Visible = False
        '
        'Pbd
        '
        Me.Pbd.Location = New System.Drawing.Point(22, 158)
        Me.Pbd.Name = "Pbd"
        Me.Pbd.Size = New System.Drawing.Size(682, 39)
        Me.Pbd.TabIndex = 2
        Me.Pbd.Visible = False
        '
        'CmdCerrar
        '
        Me.CmdCerrar.Location = New System.Drawing.Point(520, 290)
        Me.CmdCerrar.Name = "CmdCerrar"
        Me.CmdCerrar.Size = New System.Drawing.Size(184, 36)
        Me.CmdCerrar.TabIndex = 3
        Me.CmdCerrar.Text = "Cerrar"
        Me.CmdCerrar.UseVisualStyleBackColor = True
        '
        'tm
        '
        Me.tm.Interval = 50
        '
        'Download
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(740, 373)
        Me.ControlBox = False
        Me.Controls.Add(Me.CmdCerrar)
        Me.Controls.Add(Me.Pbd)
        Me.Controls.Add(Me.pbi)
        Me.Controls.Add(Me.LblMensaje)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "Download"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Download"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblMensaje As Label
    Friend WithEvents pbi As ProgressBar
    Friend WithEvents Pbd As ProgressBar
    Friend WithEvents CmdCerrar As Button
    Friend WithEvents tm As Timer
End Class
