<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BonifEjegir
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BonifEjegir))
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.CmdAdd = New System.Windows.Forms.Button()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.QRibbonCaption1 = New Qios.DevSuite.Components.Ribbon.QRibbonCaption()
        CType(Me.QRibbonCaption1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Top
        Me.LstDetalle.Location = New System.Drawing.Point(0, 29)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(805, 209)
        Me.LstDetalle.TabIndex = 0
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'CmdAdd
        '
        Me.CmdAdd.Location = New System.Drawing.Point(461, 255)
        Me.CmdAdd.Name = "CmdAdd"
        Me.CmdAdd.Size = New System.Drawing.Size(158, 43)
        Me.CmdAdd.TabIndex = 1
        Me.CmdAdd.Text = "Agregar"
        Me.CmdAdd.UseVisualStyleBackColor = True
        '
        'CmdSalir
        '
        Me.CmdSalir.Location = New System.Drawing.Point(625, 255)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(168, 43)
        Me.CmdSalir.TabIndex = 2
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'QRibbonCaption1
        '
        Me.QRibbonCaption1.Location = New System.Drawing.Point(0, 0)
        Me.QRibbonCaption1.Name = "QRibbonCaption1"
        Me.QRibbonCaption1.Size = New System.Drawing.Size(805, 29)
        Me.QRibbonCaption1.TabIndex = 3
        Me.QRibbonCaption1.Text = "Elegir bonificación"
        '
        'BonifEjegir
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(805, 310)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.CmdAdd)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.QRibbonCaption1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BonifEjegir"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Elegir bonificación"
        CType(Me.QRibbonCaption1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LstDetalle As ListView
    Friend WithEvents CmdAdd As Button
    Friend WithEvents CmdSalir As Button
    Friend WithEvents QRibbonCaption1 As Qios.DevSuite.Components.Ribbon.QRibbonCaption
End Class
