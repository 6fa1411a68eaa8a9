<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Guiadoc
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnAgregar = New System.Windows.Forms.ToolStripButton()
        Me.btnEliminar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.btnDespachar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCerrar = New System.Windows.Forms.ToolStripButton()
        Me.PnlEncabezado = New System.Windows.Forms.Panel()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.LblEstado = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblItems = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TxtSerie = New System.Windows.Forms.TextBox()
        Me.LblDescripcionSerie = New System.Windows.Forms.Label()
        Me.TxtGuia = New System.Windows.Forms.TextBox()
        Me.TxtFecha = New System.Windows.Forms.DateTimePicker()
        Me.DtAlm = New System.Windows.Forms.TextBox()
        Me.TxtRucCliente = New System.Windows.Forms.TextBox()
        Me.LblRs = New System.Windows.Forms.Label()
        Me.TxtDir = New System.Windows.Forms.TextBox()
        Me.TxtDestino = New System.Windows.Forms.TextBox()
        Me.TxtFechaPartida = New System.Windows.Forms.DateTimePicker()
        Me.TxtCamion = New System.Windows.Forms.TextBox()
        Me.TxtChofer = New System.Windows.Forms.TextBox()
        Me.TxtComent = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ToolStrip.SuspendLayout()
        Me.PnlEncabezado.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregar, Me.btnEliminar, Me.ToolStripSeparator1, Me.btnGuardar, Me.btnDespachar, Me.ToolStripSeparator2, Me.btnCerrar})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1000, 25)
        Me.ToolStrip.TabIndex = 0
        '
        'btnAgregar
        '
        Me.btnAgregar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Text = "➕ Agregar ítem"
        '
        'btnEliminar
        '
        Me.btnEliminar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Text = "🗑 Eliminar ítem"
        '
        'btnGuardar
        '
        Me.btnGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Text = "💾 Guardar"
        '
        'btnDespachar
        '
        Me.btnDespachar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDespachar.Name = "btnDespachar"
        Me.btnDespachar.Text = "🚚 Despachar"
        '
        'btnCerrar
        '
        Me.btnCerrar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Text = "✖ Cerrar"
        '
        'PnlEncabezado
        '
        Me.PnlEncabezado.Controls.Add(Me.TxtSerie)
        Me.PnlEncabezado.Controls.Add(Me.LblDescripcionSerie)
        Me.PnlEncabezado.Controls.Add(Me.TxtGuia)
        Me.PnlEncabezado.Controls.Add(Me.TxtFecha)
        Me.PnlEncabezado.Controls.Add(Me.DtAlm)
        Me.PnlEncabezado.Controls.Add(Me.TxtRucCliente)
        Me.PnlEncabezado.Controls.Add(Me.LblRs)
        Me.PnlEncabezado.Controls.Add(Me.TxtDir)
        Me.PnlEncabezado.Controls.Add(Me.TxtDestino)
        Me.PnlEncabezado.Controls.Add(Me.TxtFechaPartida)
        Me.PnlEncabezado.Controls.Add(Me.TxtCamion)
        Me.PnlEncabezado.Controls.Add(Me.TxtChofer)
        Me.PnlEncabezado.Controls.Add(Me.TxtComent)
        Me.PnlEncabezado.Controls.Add(Me.Label1)
        Me.PnlEncabezado.Controls.Add(Me.Label2)
        Me.PnlEncabezado.Controls.Add(Me.Label3)
        Me.PnlEncabezado.Controls.Add(Me.Label4)
        Me.PnlEncabezado.Controls.Add(Me.Label5)
        Me.PnlEncabezado.Controls.Add(Me.Label6)
        Me.PnlEncabezado.Controls.Add(Me.Label7)
        Me.PnlEncabezado.Controls.Add(Me.Label8)
        Me.PnlEncabezado.Controls.Add(Me.Label9)
        Me.PnlEncabezado.Controls.Add(Me.Label10)
        Me.PnlEncabezado.Controls.Add(Me.Label11)
        Me.PnlEncabezado.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlEncabezado.Location = New System.Drawing.Point(0, 25)
        Me.PnlEncabezado.Name = "PnlEncabezado"
        Me.PnlEncabezado.Size = New System.Drawing.Size(1000, 165)
        Me.PnlEncabezado.TabIndex = 1
        '
        'TxtSerie
        '
        Me.TxtSerie.Location = New System.Drawing.Point(95, 10)
        Me.TxtSerie.Name = "TxtSerie"
        Me.TxtSerie.Size = New System.Drawing.Size(70, 22)
        Me.TxtSerie.TabIndex = 1
        '
        'LblDescripcionSerie
        '
        Me.LblDescripcionSerie.Location = New System.Drawing.Point(165, 10)
        Me.LblDescripcionSerie.Name = "LblDescripcionSerie"
        Me.LblDescripcionSerie.Size = New System.Drawing.Size(200, 22)
        Me.LblDescripcionSerie.TabIndex = 2
        Me.LblDescripcionSerie.BackColor = System.Drawing.Color.LightGray
        Me.LblDescripcionSerie.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtGuia
        '
        Me.TxtGuia.Location = New System.Drawing.Point(480, 10)
        Me.TxtGuia.Name = "TxtGuia"
        Me.TxtGuia.Size = New System.Drawing.Size(90, 22)
        Me.TxtGuia.TabIndex = 3
        Me.TxtGuia.ReadOnly = True
        '
        'TxtFecha
        '
        Me.TxtFecha.Location = New System.Drawing.Point(685, 10)
        Me.TxtFecha.Name = "TxtFecha"
        Me.TxtFecha.Size = New System.Drawing.Size(110, 22)
        Me.TxtFecha.TabIndex = 4
        Me.TxtFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        '
        'DtAlm
        '
        Me.DtAlm.Location = New System.Drawing.Point(95, 40)
        Me.DtAlm.Name = "DtAlm"
        Me.DtAlm.Size = New System.Drawing.Size(280, 22)
        Me.DtAlm.TabIndex = 5
        '
        'TxtRucCliente
        '
        Me.TxtRucCliente.Location = New System.Drawing.Point(95, 70)
        Me.TxtRucCliente.Name = "TxtRucCliente"
        Me.TxtRucCliente.Size = New System.Drawing.Size(120, 22)
        Me.TxtRucCliente.TabIndex = 6
        '
        'LblRs
        '
        Me.LblRs.Location = New System.Drawing.Point(215, 70)
        Me.LblRs.Name = "LblRs"
        Me.LblRs.Size = New System.Drawing.Size(380, 22)
        Me.LblRs.TabIndex = 7
        Me.LblRs.BackColor = System.Drawing.Color.LightGray
        Me.LblRs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtDir
        '
        Me.TxtDir.Location = New System.Drawing.Point(95, 100)
        Me.TxtDir.Name = "TxtDir"
        Me.TxtDir.Size = New System.Drawing.Size(500, 22)
        Me.TxtDir.TabIndex = 8
        '
        'TxtDestino
        '
        Me.TxtDestino.Location = New System.Drawing.Point(95, 130)
        Me.TxtDestino.Name = "TxtDestino"
        Me.TxtDestino.Size = New System.Drawing.Size(500, 22)
        Me.TxtDestino.TabIndex = 9
        '
        'TxtFechaPartida
        '
        Me.TxtFechaPartida.Location = New System.Drawing.Point(685, 40)
        Me.TxtFechaPartida.Name = "TxtFechaPartida"
        Me.TxtFechaPartida.Size = New System.Drawing.Size(110, 22)
        Me.TxtFechaPartida.TabIndex = 10
        Me.TxtFechaPartida.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        '
        'TxtCamion
        '
        Me.TxtCamion.Location = New System.Drawing.Point(685, 70)
        Me.TxtCamion.Name = "TxtCamion"
        Me.TxtCamion.Size = New System.Drawing.Size(150, 22)
        Me.TxtCamion.TabIndex = 11
        '
        'TxtChofer
        '
        Me.TxtChofer.Location = New System.Drawing.Point(685, 100)
        Me.TxtChofer.Name = "TxtChofer"
        Me.TxtChofer.Size = New System.Drawing.Size(250, 22)
        Me.TxtChofer.TabIndex = 12
        '
        'TxtComent
        '
        Me.TxtComent.Location = New System.Drawing.Point(685, 130)
        Me.TxtComent.Name = "TxtComent"
        Me.TxtComent.Size = New System.Drawing.Size(250, 22)
        Me.TxtComent.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Serie"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(395, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Número"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(600, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Fecha"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Almacén"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 73)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Destinatario"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 103)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Dir. entrega"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 133)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Destino"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(600, 43)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Inicio traslado"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(600, 73)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Vehículo"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(600, 103)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Chofer"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(600, 133)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "Comentarios"
        '
        'LstDetalle
        '
        Me.LstDetalle.FullRowSelect = True
        Me.LstDetalle.GridLines = True
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 190)
        Me.LstDetalle.MultiSelect = False
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(1000, 288)
        Me.LstDetalle.TabIndex = 20
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        Me.LstDetalle.View = System.Windows.Forms.View.Details
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LblEstado, Me.LblItems})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 478)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1000, 22)
        '
        'LblEstado
        '
        Me.LblEstado.Name = "LblEstado"
        Me.LblEstado.Text = "Nueva"
        '
        'LblItems
        '
        Me.LblItems.Name = "LblItems"
        Me.LblItems.Text = ""
        '
        'Guiadoc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 500)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.PnlEncabezado)
        Me.Controls.Add(Me.ToolStrip)
        Me.Name = "Guiadoc"
        Me.Text = "Guía de remisión"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.PnlEncabezado.ResumeLayout(False)
        Me.PnlEncabezado.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnAgregar As ToolStripButton
    Friend WithEvents btnEliminar As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btnGuardar As ToolStripButton
    Friend WithEvents btnDespachar As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnCerrar As ToolStripButton
    Friend WithEvents PnlEncabezado As Panel
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents LblEstado As ToolStripStatusLabel
    Friend WithEvents LblItems As ToolStripStatusLabel
    Friend WithEvents TxtSerie As TextBox
    Friend WithEvents LblDescripcionSerie As Label
    Friend WithEvents TxtGuia As TextBox
    Friend WithEvents TxtFecha As DateTimePicker
    Friend WithEvents DtAlm As TextBox
    Friend WithEvents TxtRucCliente As TextBox
    Friend WithEvents LblRs As Label
    Friend WithEvents TxtDir As TextBox
    Friend WithEvents TxtDestino As TextBox
    Friend WithEvents TxtFechaPartida As DateTimePicker
    Friend WithEvents TxtCamion As TextBox
    Friend WithEvents TxtChofer As TextBox
    Friend WithEvents TxtComent As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
End Class
