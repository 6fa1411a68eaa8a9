<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPagarDocumento
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents lblFiltro As System.Windows.Forms.Label
    Friend WithEvents txtFiltro As System.Windows.Forms.TextBox
    Friend WithEvents LstDocumentos As System.Windows.Forms.ListView
    Friend WithEvents PnlBotones As System.Windows.Forms.Panel
    Friend WithEvents btnSeleccionar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.txtFiltro = New System.Windows.Forms.TextBox()
        Me.lblFiltro = New System.Windows.Forms.Label()
        Me.LstDocumentos = New System.Windows.Forms.ListView()
        Me.PnlBotones = New System.Windows.Forms.Panel()
        Me.btnSeleccionar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.PnlBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitulo
        '
        Me.lblTitulo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitulo.Text = "  Seleccione el documento a pagar:"
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 10!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.Height = 32
        Me.lblTitulo.BackColor = System.Drawing.Color.FromArgb(52, 73, 94)
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFiltro
        '
        Me.lblFiltro.AutoSize = True
        Me.lblFiltro.Location = New System.Drawing.Point(10, 42)
        Me.lblFiltro.Text = "Buscar proveedor / documento:"
        '
        'txtFiltro
        '
        Me.txtFiltro.Location = New System.Drawing.Point(210, 40)
        Me.txtFiltro.Name = "txtFiltro"
        Me.txtFiltro.Size = New System.Drawing.Size(260, 22)
        Me.txtFiltro.TabIndex = 0
        '
        'LstDocumentos
        '
        Me.LstDocumentos.FullRowSelect = True
        Me.LstDocumentos.GridLines = True
        Me.LstDocumentos.HideSelection = False
        Me.LstDocumentos.Location = New System.Drawing.Point(10, 72)
        Me.LstDocumentos.MultiSelect = False
        Me.LstDocumentos.Name = "LstDocumentos"
        Me.LstDocumentos.Size = New System.Drawing.Size(760, 340)
        Me.LstDocumentos.UseCompatibleStateImageBehavior = False
        Me.LstDocumentos.View = System.Windows.Forms.View.Details
        Me.LstDocumentos.TabIndex = 1
        '
        'PnlBotones
        '
        Me.PnlBotones.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnSeleccionar, Me.btnCancelar})
        Me.PnlBotones.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlBotones.Height = 44
        Me.PnlBotones.Name = "PnlBotones"
        '
        'btnSeleccionar
        '
        Me.btnSeleccionar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSeleccionar.Location = New System.Drawing.Point(590, 8)
        Me.btnSeleccionar.Name = "btnSeleccionar"
        Me.btnSeleccionar.Size = New System.Drawing.Size(90, 28)
        Me.btnSeleccionar.Text = "✔ Seleccionar"
        Me.btnSeleccionar.Enabled = False
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(690, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 28)
        Me.btnCancelar.Text = "✖ Cancelar"
        '
        'frmPagarDocumento
        '
        Me.AcceptButton = Me.btnSeleccionar
        Me.CancelButton = Me.btnCancelar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(782, 460)
        Me.Controls.Add(Me.LstDocumentos)
        Me.Controls.Add(Me.txtFiltro)
        Me.Controls.Add(Me.lblFiltro)
        Me.Controls.Add(Me.PnlBotones)
        Me.Controls.Add(Me.lblTitulo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPagarDocumento"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Pagar documento de compra"
        Me.PnlBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
