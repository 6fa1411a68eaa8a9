<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LoginsUser
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblEmpresaSeleccionada = New System.Windows.Forms.Label()
        Me.FLPUsers = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        '
        'lblEmpresaSeleccionada
        '
        Me.lblEmpresaSeleccionada.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblEmpresaSeleccionada.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblEmpresaSeleccionada.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblEmpresaSeleccionada.Location = New System.Drawing.Point(0, 0)
        Me.lblEmpresaSeleccionada.Name = "lblEmpresaSeleccionada"
        Me.lblEmpresaSeleccionada.Size = New System.Drawing.Size(800, 36)
        Me.lblEmpresaSeleccionada.TabIndex = 1
        Me.lblEmpresaSeleccionada.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FLPUsers
        '
        Me.FLPUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FLPUsers.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.FLPUsers.Location = New System.Drawing.Point(0, 36)
        Me.FLPUsers.Margin = New System.Windows.Forms.Padding(6)
        Me.FLPUsers.Name = "FLPUsers"
        Me.FLPUsers.Size = New System.Drawing.Size(800, 414)
        Me.FLPUsers.TabIndex = 9
        '
        'LoginsUser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.FLPUsers)
        Me.Controls.Add(Me.lblEmpresaSeleccionada)
        Me.Name = "LoginsUser"
        Me.Text = "Loginsuser"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FLPUsers As FlowLayoutPanel
    Friend WithEvents lblEmpresaSeleccionada As Label
End Class
