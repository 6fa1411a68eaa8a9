<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomButton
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustomButton))
        Me.LblItem = New System.Windows.Forms.Label()
        Me.LblDesc = New System.Windows.Forms.Label()
        Me.LblPrice = New System.Windows.Forms.Label()
        Me.picImg = New System.Windows.Forms.PictureBox()
        CType(Me.picImg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblItem
        '
        Me.LblItem.BackColor = System.Drawing.Color.DarkOliveGreen
        Me.LblItem.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblItem.Location = New System.Drawing.Point(0, 0)
        Me.LblItem.Name = "LblItem"
        Me.LblItem.Size = New System.Drawing.Size(228, 27)
        Me.LblItem.TabIndex = 0
        '
        'LblDesc
        '
        Me.LblDesc.BackColor = System.Drawing.Color.Transparent
        Me.LblDesc.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LblDesc.Font = New System.Drawing.Font("Verdana", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDesc.Location = New System.Drawing.Point(0, 89)
        Me.LblDesc.Name = "LblDesc"
        Me.LblDesc.Size = New System.Drawing.Size(228, 33)
        Me.LblDesc.TabIndex = 1
        Me.LblDesc.Text = "PRUEBA DE DESCRIPCION"
        '
        'LblPrice
        '
        Me.LblPrice.Dock = System.Windows.Forms.DockStyle.Right
        Me.LblPrice.Font = New System.Drawing.Font("Nirmala UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPrice.Location = New System.Drawing.Point(95, 27)
        Me.LblPrice.Name = "LblPrice"
        Me.LblPrice.Size = New System.Drawing.Size(133, 62)
        Me.LblPrice.TabIndex = 2
        Me.LblPrice.Text = "0.00"
        Me.LblPrice.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'picImg
        '
        Me.picImg.BackgroundImage = CType(resources.GetObject("picImg.BackgroundImage"), System.Drawing.Image)
        Me.picImg.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.picImg.Dock = System.Windows.Forms.DockStyle.Left
        Me.picImg.Location = New System.Drawing.Point(0, 27)
        Me.picImg.Name = "picImg"
        Me.picImg.Size = New System.Drawing.Size(79, 62)
        Me.picImg.TabIndex = 3
        Me.picImg.TabStop = False
        '
        'CustomButton
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.GrayText
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.picImg)
        Me.Controls.Add(Me.LblPrice)
        Me.Controls.Add(Me.LblDesc)
        Me.Controls.Add(Me.LblItem)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Nirmala UI", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CustomButton"
        Me.Size = New System.Drawing.Size(228, 122)
        CType(Me.picImg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblItem As Label
    Friend WithEvents LblDesc As Label
    Friend WithEvents LblPrice As Label
    Friend WithEvents picImg As PictureBox
End Class
