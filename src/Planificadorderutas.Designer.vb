<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Planificadorderutas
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Planificadorderutas))
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panTool = New System.Windows.Forms.Panel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtChofer = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtIdDocumento = New System.Windows.Forms.TextBox()
        Me.TxtIdSerie = New System.Windows.Forms.TextBox()
        Me.TxtCliente = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnGenerarLista = New System.Windows.Forms.ToolStripButton()
        Me.BtnremoverdeLista = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAsignar = New System.Windows.Forms.ToolStripButton()
        Me.btnCamionManual = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnReservar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnImprimir = New System.Windows.Forms.ToolStripButton()
        Me.panTool.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(10, 142)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(528, 262)
        Me.LstDetalle.TabIndex = 31
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'panTool
        '
        Me.panTool.Controls.Add(Me.TextBox1)
        Me.panTool.Controls.Add(Me.Label4)
        Me.panTool.Controls.Add(Me.TxtChofer)
        Me.panTool.Controls.Add(Me.Label3)
        Me.panTool.Controls.Add(Me.TxtIdDocumento)
        Me.panTool.Controls.Add(Me.TxtIdSerie)
        Me.panTool.Controls.Add(Me.TxtCliente)
        Me.panTool.Controls.Add(Me.Label6)
        Me.panTool.Controls.Add(Me.Label5)
        Me.panTool.Controls.Add(Me.Label8)
        Me.panTool.Controls.Add(Me.TxtDesde)
        Me.panTool.Controls.Add(Me.Label2)
        Me.panTool.Controls.Add(Me.TxtHasta)
        Me.panTool.Controls.Add(Me.Label1)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 27)
        Me.panTool.Margin = New System.Windows.Forms.Padding(2)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(800, 96)
        Me.panTool.TabIndex = 30
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(215, 50)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(176, 20)
        Me.TextBox1.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(146, 53)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 13)
        Me.Label4.TabIndex = 53
        Me.Label4.Text = "Placa"
        '
        'TxtChofer
        '
        Me.TxtChofer.Location = New System.Drawing.Point(215, 26)
        Me.TxtChofer.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtChofer.Name = "TxtChofer"
        Me.TxtChofer.Size = New System.Drawing.Size(330, 20)
        Me.TxtChofer.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(145, 28)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 51
        Me.Label3.Text = "Chofer"
        '
        'TxtIdDocumento
        '
        Me.TxtIdDocumento.Location = New System.Drawing.Point(53, 71)
        Me.TxtIdDocumento.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdDocumento.Name = "TxtIdDocumento"
        Me.TxtIdDocumento.Size = New System.Drawing.Size(89, 20)
        Me.TxtIdDocumento.TabIndex = 3
        '
        'TxtIdSerie
        '
        Me.TxtIdSerie.Location = New System.Drawing.Point(53, 48)
        Me.TxtIdSerie.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdSerie.Name = "TxtIdSerie"
        Me.TxtIdSerie.Size = New System.Drawing.Size(89, 20)
        Me.TxtIdSerie.TabIndex = 2
        '
        'TxtCliente
        '
        Me.TxtCliente.Location = New System.Drawing.Point(215, 4)
        Me.TxtCliente.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCliente.Name = "TxtCliente"
        Me.TxtCliente.Size = New System.Drawing.Size(330, 20)
        Me.TxtCliente.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 73)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Pedido"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(145, 6)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Nom. Cliente"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 49)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Serie"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(53, 2)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(88, 20)
        Me.TxtDesde.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 27)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Hasta"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(53, 23)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(88, 20)
        Me.TxtHasta.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 6)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Desde"
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBuscar, Me.btnExcel, Me.ToolStripSeparator2, Me.btnGenerarLista, Me.BtnremoverdeLista, Me.ToolStripSeparator1, Me.btnAsignar, Me.btnCamionManual, Me.ToolStripSeparator3, Me.btnReservar, Me.ToolStripSeparator4, Me.btnImprimir})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(800, 27)
        Me.ToolStrip.TabIndex = 29
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(24, 36)
        Me.btnBuscar.Text = "🔍 Buscar"
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Enabled = False
        Me.btnExcel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(24, 36)
        Me.btnExcel.Text = "📗 Excel"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'btnGenerarLista
        '
        Me.btnGenerarLista.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnGenerarLista.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnGenerarLista.Name = "btnGenerarLista"
        Me.btnGenerarLista.Size = New System.Drawing.Size(24, 36)
        Me.btnGenerarLista.Text = "⚙️ Generar lista"
        '
        'BtnremoverdeLista
        '
        Me.BtnremoverdeLista.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnremoverdeLista.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.BtnremoverdeLista.Name = "BtnremoverdeLista"
        Me.BtnremoverdeLista.Size = New System.Drawing.Size(24, 36)
        Me.BtnremoverdeLista.Text = "➖ Quitar de la lista"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'btnAsignar
        '
        Me.btnAsignar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAsignar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnAsignar.Name = "btnAsignar"
        Me.btnAsignar.Size = New System.Drawing.Size(24, 36)
        Me.btnAsignar.Text = "🚛 Asig. Masivo"
        '
        'btnCamionManual
        '
        Me.btnCamionManual.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCamionManual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(166, Byte), Integer))
        Me.btnCamionManual.Name = "btnCamionManual"
        Me.btnCamionManual.Size = New System.Drawing.Size(24, 36)
        Me.btnCamionManual.Text = "🚛 Asig. Manual"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
        '
        'btnReservar
        '
        Me.btnReservar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnReservar.Name = "btnReservar"
        Me.btnReservar.Size = New System.Drawing.Size(24, 36)
        Me.btnReservar.Text = "📌 Reservar"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 27)
        '
        'btnImprimir
        '
        Me.btnImprimir.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(24, 36)
        Me.btnImprimir.Text = "🖨 Imprimir"
        Me.btnImprimir.Visible = False
        '
        'Planificadorderutas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Planificadorderutas"
        Me.Text = "Planificador de rutas"
        Me.panTool.ResumeLayout(False)
        Me.panTool.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents panTool As Panel
    Friend WithEvents TxtIdDocumento As TextBox
    Friend WithEvents TxtIdSerie As TextBox
    Friend WithEvents TxtCliente As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnGenerarLista As ToolStripButton
    Friend WithEvents btnAsignar As ToolStripButton
    Friend WithEvents btnCamionManual As ToolStripButton
    Friend WithEvents TxtChofer As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents btnReservar As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents btnImprimir As ToolStripButton
    Friend WithEvents BtnremoverdeLista As ToolStripButton
End Class
