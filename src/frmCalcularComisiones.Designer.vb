<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCalcularComisiones
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LblDesde = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.LblHasta = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.btnCalcular = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.LblResultado = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LblDesde
        '
        Me.LblDesde.AutoSize = True
        Me.LblDesde.Location = New System.Drawing.Point(16, 20)
        Me.LblDesde.Name = "LblDesde"
        Me.LblDesde.Text = "Desde"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.TxtDesde.Location = New System.Drawing.Point(70, 16)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(110, 20)
        '
        'LblHasta
        '
        Me.LblHasta.AutoSize = True
        Me.LblHasta.Location = New System.Drawing.Point(196, 20)
        Me.LblHasta.Name = "LblHasta"
        Me.LblHasta.Text = "Hasta"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.TxtHasta.Location = New System.Drawing.Point(244, 16)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(110, 20)
        '
        'btnCalcular
        '
        Me.btnCalcular.Location = New System.Drawing.Point(168, 84)
        Me.btnCalcular.Name = "btnCalcular"
        Me.btnCalcular.Size = New System.Drawing.Size(90, 28)
        Me.btnCalcular.Text = "Calcular"
        '
        'btnCerrar
        '
        Me.btnCerrar.Location = New System.Drawing.Point(264, 84)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(90, 28)
        Me.btnCerrar.Text = "Cerrar"
        '
        'LblResultado
        '
        Me.LblResultado.Location = New System.Drawing.Point(16, 52)
        Me.LblResultado.Name = "LblResultado"
        Me.LblResultado.Size = New System.Drawing.Size(338, 20)
        Me.LblResultado.Text = "Recalcula las comisiones de las ventas del rango."
        '
        'frmCalcularComisiones
        '
        Me.AcceptButton = Me.btnCalcular
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(372, 126)
        Me.Controls.Add(Me.LblDesde)
        Me.Controls.Add(Me.TxtDesde)
        Me.Controls.Add(Me.LblHasta)
        Me.Controls.Add(Me.TxtHasta)
        Me.Controls.Add(Me.LblResultado)
        Me.Controls.Add(Me.btnCalcular)
        Me.Controls.Add(Me.btnCerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCalcularComisiones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Calcular comisiones"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LblDesde As System.Windows.Forms.Label
    Friend WithEvents TxtDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents LblHasta As System.Windows.Forms.Label
    Friend WithEvents TxtHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnCalcular As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents LblResultado As System.Windows.Forms.Label
End Class
