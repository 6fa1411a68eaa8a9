Partial Class frmSalidasValorizadas
    Inherits System.Windows.Forms.Form

    Private lblTitulo As Label
    Private cboPeriodo As ComboBox
    Private cboClase As ComboBox
    Private btnBuscar As Button
    Private btnExcel As Button
    Private btnCerrar As Button
    Private gridResumen As DataGridView
    Private gridDetalle As DataGridView
    Private lblTotal As Label
    Private lblDetalle As Label

    Private Sub InitializeComponent()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.cboPeriodo = New System.Windows.Forms.ComboBox()
        Me.cboClase = New System.Windows.Forms.ComboBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.btnExcel = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.gridResumen = New System.Windows.Forms.DataGridView()
        Me.gridDetalle = New System.Windows.Forms.DataGridView()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.lblDetalle = New System.Windows.Forms.Label()
        Me.SuspendLayout()

        Me.Text = "Salidas valorizadas por responsable"
        Me.ClientSize = New System.Drawing.Size(920, 640)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent

        Me.lblTitulo.BackColor = System.Drawing.Color.FromArgb(12, 68, 124)
        Me.lblTitulo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitulo.Height = 38
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        Me.lblTitulo.Padding = New System.Windows.Forms.Padding(15, 9, 0, 0)
        Me.lblTitulo.Text = "Salidas valorizadas — imputación por responsable"

        Me.Controls.Add(NuevoLbl("Período:", 15, 54))
        Me.cboPeriodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPeriodo.Location = New System.Drawing.Point(75, 50) : Me.cboPeriodo.Size = New System.Drawing.Size(110, 24)

        Me.Controls.Add(NuevoLbl("Mostrar:", 200, 54))
        Me.cboClase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboClase.Location = New System.Drawing.Point(260, 50) : Me.cboClase.Size = New System.Drawing.Size(110, 24)

        Me.btnBuscar.Text = "🔎 Buscar"
        Me.btnBuscar.Location = New System.Drawing.Point(385, 49) : Me.btnBuscar.Size = New System.Drawing.Size(90, 26)
        Me.btnExcel.Text = "Excel"
        Me.btnExcel.Location = New System.Drawing.Point(482, 49) : Me.btnExcel.Size = New System.Drawing.Size(75, 26)

        ConfigResumen()
        Me.gridResumen.Location = New System.Drawing.Point(15, 84) : Me.gridResumen.Size = New System.Drawing.Size(890, 250)

        Me.lblTotal.Location = New System.Drawing.Point(15, 340) : Me.lblTotal.AutoSize = True
        Me.lblTotal.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTotal.ForeColor = System.Drawing.Color.FromArgb(163, 45, 45)
        Me.lblTotal.Text = "Total: —"

        Me.lblDetalle.Location = New System.Drawing.Point(15, 368) : Me.lblDetalle.AutoSize = True
        Me.lblDetalle.Font = New System.Drawing.Font("Segoe UI Semibold", 9.5!, System.Drawing.FontStyle.Bold)
        Me.lblDetalle.ForeColor = System.Drawing.Color.FromArgb(12, 68, 124)
        Me.lblDetalle.Text = "Detalle — (seleccione un responsable)"

        ConfigDetalle()
        Me.gridDetalle.Location = New System.Drawing.Point(15, 390) : Me.gridDetalle.Size = New System.Drawing.Size(890, 200)

        Me.btnCerrar.Text = "Cerrar" : Me.btnCerrar.Location = New System.Drawing.Point(810, 600) : Me.btnCerrar.Size = New System.Drawing.Size(95, 30)

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblTitulo, cboPeriodo, cboClase, btnBuscar, btnExcel, gridResumen, lblTotal, lblDetalle, gridDetalle, btnCerrar})
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
