<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DetalleMonitorSunat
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
        TabDetalle = New TabControl()
        TabDocumento = New TabPage()
        TxtDocumento = New RichTextBox()
        TabCliente = New TabPage()
        TxtCliente = New RichTextBox()
        TabEstado = New TabPage()
        TxtEstado = New RichTextBox()
        TabNotificaciones = New TabPage()
        TxtNotificaciones = New RichTextBox()
        TabBaja = New TabPage()
        TxtBaja = New RichTextBox()
        TabTiempos = New TabPage()
        TxtTiempos = New RichTextBox()
        TabDetalle.SuspendLayout()
        TabDocumento.SuspendLayout()
        TabCliente.SuspendLayout()
        TabEstado.SuspendLayout()
        TabNotificaciones.SuspendLayout()
        TabBaja.SuspendLayout()
        TabTiempos.SuspendLayout()
        SuspendLayout()
        ' 
        ' TabDetalle
        ' 
        TabDetalle.Controls.Add(TabDocumento)
        TabDetalle.Controls.Add(TabCliente)
        TabDetalle.Controls.Add(TabEstado)
        TabDetalle.Controls.Add(TabNotificaciones)
        TabDetalle.Controls.Add(TabBaja)
        TabDetalle.Controls.Add(TabTiempos)
        TabDetalle.Dock = DockStyle.Fill
        TabDetalle.Location = New Point(0, 0)
        TabDetalle.Name = "TabDetalle"
        TabDetalle.SelectedIndex = 0
        TabDetalle.Size = New Size(640, 420)
        TabDetalle.TabIndex = 0
        ' 
        ' TabDocumento
        ' 
        TabDocumento.Controls.Add(TxtDocumento)
        TabDocumento.Location = New Point(4, 22)
        TabDocumento.Name = "TabDocumento"
        TabDocumento.Padding = New Padding(8)
        TabDocumento.Size = New Size(632, 394)
        TabDocumento.TabIndex = 0
        TabDocumento.Text = "Documento"
        TabDocumento.UseVisualStyleBackColor = True
        ' 
        ' TxtDocumento
        ' 
        TxtDocumento.BackColor = Color.White
        TxtDocumento.BorderStyle = BorderStyle.None
        TxtDocumento.Dock = DockStyle.Fill
        TxtDocumento.Font = New Font("Segoe UI", 9F)
        TxtDocumento.Location = New Point(8, 8)
        TxtDocumento.Name = "TxtDocumento"
        TxtDocumento.ReadOnly = True
        TxtDocumento.ScrollBars = RichTextBoxScrollBars.Vertical
        TxtDocumento.Size = New Size(616, 378)
        TxtDocumento.TabIndex = 0
        ' 
        ' TabCliente
        ' 
        TabCliente.Controls.Add(TxtCliente)
        TabCliente.Location = New Point(4, 22)
        TabCliente.Name = "TabCliente"
        TabCliente.Padding = New Padding(8)
        TabCliente.Size = New Size(632, 394)
        TabCliente.TabIndex = 1
        TabCliente.Text = "Cliente"
        TabCliente.UseVisualStyleBackColor = True
        ' 
        ' TxtCliente
        ' 
        TxtCliente.BackColor = Color.White
        TxtCliente.BorderStyle = BorderStyle.None
        TxtCliente.Dock = DockStyle.Fill
        TxtCliente.Font = New Font("Segoe UI", 9F)
        TxtCliente.Location = New Point(8, 8)
        TxtCliente.Name = "TxtCliente"
        TxtCliente.ReadOnly = True
        TxtCliente.ScrollBars = RichTextBoxScrollBars.Vertical
        TxtCliente.Size = New Size(616, 378)
        TxtCliente.TabIndex = 0
        ' 
        ' TabEstado
        ' 
        TabEstado.Controls.Add(TxtEstado)
        TabEstado.Location = New Point(4, 22)
        TabEstado.Name = "TabEstado"
        TabEstado.Padding = New Padding(8)
        TabEstado.Size = New Size(632, 394)
        TabEstado.TabIndex = 2
        TabEstado.Text = "Estado SUNAT"
        TabEstado.UseVisualStyleBackColor = True
        ' 
        ' TxtEstado
        ' 
        TxtEstado.BackColor = Color.White
        TxtEstado.BorderStyle = BorderStyle.None
        TxtEstado.Dock = DockStyle.Fill
        TxtEstado.Font = New Font("Segoe UI", 9F)
        TxtEstado.Location = New Point(8, 8)
        TxtEstado.Name = "TxtEstado"
        TxtEstado.ReadOnly = True
        TxtEstado.ScrollBars = RichTextBoxScrollBars.Vertical
        TxtEstado.Size = New Size(616, 378)
        TxtEstado.TabIndex = 0
        ' 
        ' TabNotificaciones
        ' 
        TabNotificaciones.Controls.Add(TxtNotificaciones)
        TabNotificaciones.Location = New Point(4, 22)
        TabNotificaciones.Name = "TabNotificaciones"
        TabNotificaciones.Padding = New Padding(8)
        TabNotificaciones.Size = New Size(632, 394)
        TabNotificaciones.TabIndex = 3
        TabNotificaciones.Text = "Notificaciones"
        TabNotificaciones.UseVisualStyleBackColor = True
        ' 
        ' TxtNotificaciones
        ' 
        TxtNotificaciones.BackColor = Color.White
        TxtNotificaciones.BorderStyle = BorderStyle.None
        TxtNotificaciones.Dock = DockStyle.Fill
        TxtNotificaciones.Font = New Font("Segoe UI", 9F)
        TxtNotificaciones.Location = New Point(8, 8)
        TxtNotificaciones.Name = "TxtNotificaciones"
        TxtNotificaciones.ReadOnly = True
        TxtNotificaciones.ScrollBars = RichTextBoxScrollBars.Vertical
        TxtNotificaciones.Size = New Size(616, 378)
        TxtNotificaciones.TabIndex = 0
        ' 
        ' TabBaja
        ' 
        TabBaja.Controls.Add(TxtBaja)
        TabBaja.Location = New Point(4, 22)
        TabBaja.Name = "TabBaja"
        TabBaja.Padding = New Padding(8)
        TabBaja.Size = New Size(632, 394)
        TabBaja.TabIndex = 4
        TabBaja.Text = "Baja"
        TabBaja.UseVisualStyleBackColor = True
        ' 
        ' TxtBaja
        ' 
        TxtBaja.BackColor = Color.White
        TxtBaja.BorderStyle = BorderStyle.None
        TxtBaja.Dock = DockStyle.Fill
        TxtBaja.Font = New Font("Segoe UI", 9F)
        TxtBaja.Location = New Point(8, 8)
        TxtBaja.Name = "TxtBaja"
        TxtBaja.ReadOnly = True
        TxtBaja.ScrollBars = RichTextBoxScrollBars.Vertical
        TxtBaja.Size = New Size(616, 378)
        TxtBaja.TabIndex = 0
        ' 
        ' TabTiempos
        ' 
        TabTiempos.Controls.Add(TxtTiempos)
        TabTiempos.Location = New Point(4, 22)
        TabTiempos.Name = "TabTiempos"
        TabTiempos.Padding = New Padding(8)
        TabTiempos.Size = New Size(632, 394)
        TabTiempos.TabIndex = 5
        TabTiempos.Text = "Tiempos"
        TabTiempos.UseVisualStyleBackColor = True
        ' 
        ' TxtTiempos
        ' 
        TxtTiempos.BackColor = Color.White
        TxtTiempos.BorderStyle = BorderStyle.None
        TxtTiempos.Dock = DockStyle.Fill
        TxtTiempos.Font = New Font("Segoe UI", 9F)
        TxtTiempos.Location = New Point(8, 8)
        TxtTiempos.Name = "TxtTiempos"
        TxtTiempos.ReadOnly = True
        TxtTiempos.ScrollBars = RichTextBoxScrollBars.Vertical
        TxtTiempos.Size = New Size(616, 378)
        TxtTiempos.TabIndex = 0
        ' 
        ' DetalleMonitorSunat
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(640, 420)
        Controls.Add(TabDetalle)
        MinimumSize = New Size(640, 420)
        Name = "DetalleMonitorSunat"
        StartPosition = FormStartPosition.CenterParent
        Text = "Detalle del Documento"
        TabDetalle.ResumeLayout(False)
        TabDocumento.ResumeLayout(False)
        TabDocumento.PerformLayout()
        TabCliente.ResumeLayout(False)
        TabCliente.PerformLayout()
        TabEstado.ResumeLayout(False)
        TabEstado.PerformLayout()
        TabNotificaciones.ResumeLayout(False)
        TabNotificaciones.PerformLayout()
        TabBaja.ResumeLayout(False)
        TabBaja.PerformLayout()
        TabTiempos.ResumeLayout(False)
        TabTiempos.PerformLayout()
        ResumeLayout(False)
    End Sub

    Friend WithEvents TabDetalle As TabControl
    Friend WithEvents TabDocumento As TabPage
    Friend WithEvents TxtDocumento As RichTextBox
    Friend WithEvents TabCliente As TabPage
    Friend WithEvents TxtCliente As RichTextBox
    Friend WithEvents TabEstado As TabPage
    Friend WithEvents TxtEstado As RichTextBox
    Friend WithEvents TabNotificaciones As TabPage
    Friend WithEvents TxtNotificaciones As RichTextBox
    Friend WithEvents TabBaja As TabPage
    Friend WithEvents TxtBaja As RichTextBox
    Friend WithEvents TabTiempos As TabPage
    Friend WithEvents TxtTiempos As RichTextBox
End Class
