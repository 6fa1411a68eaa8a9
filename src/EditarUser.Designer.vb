<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditarUser
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.imgm = New System.Windows.Forms.ImageList(Me.components)
        Me.TxtMonto = New System.Windows.Forms.TextBox()
        Me.lblTitle = New MetroFramework.Controls.MetroLabel()
        Me.NumPAD1 = New RalraLio.NumPAD()
        Me.SuspendLayout()
        '
        'imgm
        '
        Me.imgm.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgm.ImageSize = New System.Drawing.Size(64, 64)
        Me.imgm.TransparentColor = System.Drawing.Color.Transparent
        '
        'TxtMonto
        '
        Me.TxtMonto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMonto.Location = New System.Drawing.Point(223, 38)
        Me.TxtMonto.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TxtMonto.Name = "TxtMonto"
        Me.TxtMonto.Size = New System.Drawing.Size(305, 30)
        Me.TxtMonto.TabIndex = 10
        '
        'lblTitle
        '
        Me.lblTitle.FontWeight = MetroFramework.MetroLabelWeight.Bold
        Me.lblTitle.Location = New System.Drawing.Point(43, 39)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(176, 31)
        Me.lblTitle.TabIndex = 12
        Me.lblTitle.Text = "Cantidad"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTitle.UseStyleColors = True
        '
        'NumPAD1
        '
        Me.NumPAD1.Location = New System.Drawing.Point(25, 78)
        Me.NumPAD1.Margin = New System.Windows.Forms.Padding(5)
        Me.NumPAD1.Name = "NumPAD1"
        Me.NumPAD1.Size = New System.Drawing.Size(520, 425)
        Me.NumPAD1.TabIndex = 11
        '
        'EditarUser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.NumPAD1)
        Me.Controls.Add(Me.TxtMonto)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "EditarUser"
        Me.Size = New System.Drawing.Size(568, 542)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents imgm As ImageList
    Friend WithEvents TxtMonto As TextBox
    Friend WithEvents NumPAD1 As NumPAD
    Friend WithEvents lblTitle As MetroFramework.Controls.MetroLabel
End Class
