<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PedidoItem
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form invalida a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PedidoItem))
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.CmdAceptar = New System.Windows.Forms.Button()
        Me.TxtCantidad = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblStock = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblUmed = New System.Windows.Forms.Label()
        Me.LblArt = New System.Windows.Forms.Label()
        Me.TxtCodigo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblPrecio = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LblUltpre = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GrpArticulo = New System.Windows.Forms.GroupBox()
        Me.GrpCantidadPrecio = New System.Windows.Forms.GroupBox()
        Me.GrpArticulo.SuspendLayout()
        Me.GrpCantidadPrecio.SuspendLayout()
        Me.SuspendLayout()

        ' ── Tipografía ───────────────────────────────────────────────────────────
        Dim fNormal As New System.Drawing.Font("Segoe UI", 9.0F)
        Dim fSmall As New System.Drawing.Font("Segoe UI", 8.5F)
        Dim fBold As New System.Drawing.Font("Segoe UI", 10.0F, System.Drawing.FontStyle.Bold)
        Dim fHint As New System.Drawing.Font("Segoe UI", 8.0F, System.Drawing.FontStyle.Italic)

        ' ── GroupBox Artículo ────────────────────────────────────────────────────
        Me.GrpArticulo.Text = "Artículo"
        Me.GrpArticulo.Font = fNormal
        Me.GrpArticulo.Location = New System.Drawing.Point(10, 8)
        Me.GrpArticulo.Size = New System.Drawing.Size(500, 120)
        Me.GrpArticulo.TabIndex = 200
        Me.GrpArticulo.BackColor = System.Drawing.Color.WhiteSmoke

        ' ── GroupBox Cantidad y Precio ───────────────────────────────────────────
        Me.GrpCantidadPrecio.Text = "Cantidad y precio"
        Me.GrpCantidadPrecio.Font = fNormal
        Me.GrpCantidadPrecio.Location = New System.Drawing.Point(10, 135)
        Me.GrpCantidadPrecio.Size = New System.Drawing.Size(500, 90)
        Me.GrpCantidadPrecio.TabIndex = 201
        Me.GrpCantidadPrecio.BackColor = System.Drawing.Color.WhiteSmoke

        ' ── Label1: Código ───────────────────────────────────────────────────────
        Me.Label1.AutoSize = True
        Me.Label1.Font = fSmall
        Me.Label1.Location = New System.Drawing.Point(8, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 85
        Me.Label1.Text = "Código"
        Me.GrpArticulo.Controls.Add(Me.Label1)

        ' ── TxtCodigo ────────────────────────────────────────────────────────────
        Me.TxtCodigo.Font = fNormal
        Me.TxtCodigo.Location = New System.Drawing.Point(80, 23)
        Me.TxtCodigo.Name = "TxtCodigo"
        Me.TxtCodigo.Size = New System.Drawing.Size(130, 23)
        Me.TxtCodigo.TabIndex = 0
        Me.GrpArticulo.Controls.Add(Me.TxtCodigo)

        ' ── Label4: Descripción ──────────────────────────────────────────────────
        Me.Label4.AutoSize = True
        Me.Label4.Font = fSmall
        Me.Label4.Location = New System.Drawing.Point(8, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 97
        Me.Label4.Text = "Descripción"
        Me.GrpArticulo.Controls.Add(Me.Label4)

        ' ── LblArt ───────────────────────────────────────────────────────────────
        Me.LblArt.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblArt.Font = fBold
        Me.LblArt.Location = New System.Drawing.Point(80, 51)
        Me.LblArt.Name = "LblArt"
        Me.LblArt.Size = New System.Drawing.Size(408, 26)
        Me.LblArt.TabIndex = 88
        Me.LblArt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.GrpArticulo.Controls.Add(Me.LblArt)

        ' ── Label6: U. Medida ────────────────────────────────────────────────────
        Me.Label6.AutoSize = True
        Me.Label6.Font = fSmall
        Me.Label6.Location = New System.Drawing.Point(8, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 98
        Me.Label6.Text = "U. Medida"
        Me.GrpArticulo.Controls.Add(Me.Label6)

        ' ── lblUmed ──────────────────────────────────────────────────────────────
        Me.lblUmed.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblUmed.Font = fNormal
        Me.lblUmed.Location = New System.Drawing.Point(80, 85)
        Me.lblUmed.Name = "lblUmed"
        Me.lblUmed.Size = New System.Drawing.Size(130, 24)
        Me.lblUmed.TabIndex = 89
        Me.lblUmed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.GrpArticulo.Controls.Add(Me.lblUmed)

        ' ── Label3: Cantidad ─────────────────────────────────────────────────────
        Me.Label3.AutoSize = True
        Me.Label3.Font = fSmall
        Me.Label3.Location = New System.Drawing.Point(8, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 92
        Me.Label3.Text = "Cantidad"
        Me.GrpCantidadPrecio.Controls.Add(Me.Label3)

        ' ── TxtCantidad ──────────────────────────────────────────────────────────
        Me.TxtCantidad.Font = fNormal
        Me.TxtCantidad.Location = New System.Drawing.Point(80, 27)
        Me.TxtCantidad.Name = "TxtCantidad"
        Me.TxtCantidad.Size = New System.Drawing.Size(130, 23)
        Me.TxtCantidad.TabIndex = 1
        Me.TxtCantidad.Text = "0.00"
        Me.TxtCantidad.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.GrpCantidadPrecio.Controls.Add(Me.TxtCantidad)

        ' ── Label5: Precio ───────────────────────────────────────────────────────
        Me.Label5.AutoSize = True
        Me.Label5.Font = fSmall
        Me.Label5.Location = New System.Drawing.Point(8, 60)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 96
        Me.Label5.Text = "Precio"
        Me.GrpCantidadPrecio.Controls.Add(Me.Label5)

        ' ── LblPrecio ───────────────────────────────────────────────────────────
        Me.LblPrecio.BackColor = System.Drawing.Color.LightYellow
        Me.LblPrecio.Font = fNormal
        Me.LblPrecio.Location = New System.Drawing.Point(80, 57)
        Me.LblPrecio.Name = "LblPrecio"
        Me.LblPrecio.Size = New System.Drawing.Size(130, 23)
        Me.LblPrecio.TabIndex = 2
        Me.LblPrecio.Text = "0.00"
        Me.LblPrecio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.GrpCantidadPrecio.Controls.Add(Me.LblPrecio)

        ' ── Label2: Stock disponible ─────────────────────────────────────────────
        Me.Label2.AutoSize = True
        Me.Label2.Font = fHint
        Me.Label2.ForeColor = System.Drawing.Color.Gray
        Me.Label2.Location = New System.Drawing.Point(235, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 90
        Me.Label2.Text = "Stock disponible"
        Me.GrpCantidadPrecio.Controls.Add(Me.Label2)

        ' ── LblStock ────────────────────────────────────────────────────────────
        Me.LblStock.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblStock.Font = New System.Drawing.Font("Segoe UI", 9.0F, System.Drawing.FontStyle.Bold)
        Me.LblStock.Location = New System.Drawing.Point(350, 27)
        Me.LblStock.Name = "LblStock"
        Me.LblStock.Size = New System.Drawing.Size(138, 24)
        Me.LblStock.TabIndex = 91
        Me.LblStock.Text = "0.00"
        Me.LblStock.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.GrpCantidadPrecio.Controls.Add(Me.LblStock)

        ' ── Label8: Último precio ────────────────────────────────────────────────
        Me.Label8.AutoSize = True
        Me.Label8.Font = fHint
        Me.Label8.ForeColor = System.Drawing.Color.Gray
        Me.Label8.Location = New System.Drawing.Point(235, 60)
        Me.Label8.Name = "Label8"
        Me.Label8.TabIndex = 99
        Me.Label8.Text = "Último precio"
        Me.GrpCantidadPrecio.Controls.Add(Me.Label8)

        ' ── LblUltpre ────────────────────────────────────────────────────────────
        Me.LblUltpre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblUltpre.Font = fHint
        Me.LblUltpre.ForeColor = System.Drawing.Color.DimGray
        Me.LblUltpre.Location = New System.Drawing.Point(350, 57)
        Me.LblUltpre.Name = "LblUltpre"
        Me.LblUltpre.Size = New System.Drawing.Size(138, 22)
        Me.LblUltpre.TabIndex = 100
        Me.LblUltpre.Text = "0.00"
        Me.LblUltpre.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.GrpCantidadPrecio.Controls.Add(Me.LblUltpre)

        ' ── CmdAceptar ────────────────────────────────────────────────────────────
        Me.CmdAceptar.BackColor = System.Drawing.Color.SteelBlue
        Me.CmdAceptar.Enabled = False
        Me.CmdAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdAceptar.Font = New System.Drawing.Font("Segoe UI", 9.0F, System.Drawing.FontStyle.Bold)
        Me.CmdAceptar.ForeColor = System.Drawing.Color.White
        Me.CmdAceptar.Image = CType(resources.GetObject("CmdAceptar.Image"), System.Drawing.Image)
        Me.CmdAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdAceptar.Location = New System.Drawing.Point(290, 238)
        Me.CmdAceptar.Name = "CmdAceptar"
        Me.CmdAceptar.Size = New System.Drawing.Size(105, 32)
        Me.CmdAceptar.TabIndex = 3
        Me.CmdAceptar.Text = "Guardar"
        Me.CmdAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CmdAceptar.UseVisualStyleBackColor = False

        ' ── CmdSalir ────────────────────────────────────────────────────────────
        Me.CmdSalir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdSalir.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.CmdSalir.Font = fNormal
        Me.CmdSalir.ForeColor = System.Drawing.Color.DimGray
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdSalir.Location = New System.Drawing.Point(407, 238)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(105, 32)
        Me.CmdSalir.TabIndex = 4
        Me.CmdSalir.Text = "Cancelar"
        Me.CmdSalir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CmdSalir.UseVisualStyleBackColor = True

        ' ── PedidoItem (Form) ────────────────────────────────────────────────────
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(522, 282)
        Me.Controls.Add(Me.GrpArticulo)
        Me.Controls.Add(Me.GrpCantidadPrecio)
        Me.Controls.Add(Me.CmdAceptar)
        Me.Controls.Add(Me.CmdSalir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PedidoItem"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Agregar ítem al pedido"
        Me.GrpArticulo.ResumeLayout(False)
        Me.GrpArticulo.PerformLayout()
        Me.GrpCantidadPrecio.ResumeLayout(False)
        Me.GrpCantidadPrecio.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CmdSalir As System.Windows.Forms.Button
    Friend WithEvents CmdAceptar As System.Windows.Forms.Button
    Friend WithEvents TxtCantidad As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LblStock As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblUmed As System.Windows.Forms.Label
    Friend WithEvents LblArt As System.Windows.Forms.Label
    Friend WithEvents TxtCodigo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LblPrecio As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LblUltpre As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GrpArticulo As System.Windows.Forms.GroupBox
    Friend WithEvents GrpCantidadPrecio As System.Windows.Forms.GroupBox
End Class
