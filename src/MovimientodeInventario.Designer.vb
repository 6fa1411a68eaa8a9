<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MovimientodeInventario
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MovimientodeInventario))
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panTool = New System.Windows.Forms.Panel()
        Me.TxtVoucher = New System.Windows.Forms.TextBox()
        Me.TxtCom = New System.Windows.Forms.TextBox()
        Me.TxtCliente = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DtClase = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.DtAlm = New System.Windows.Forms.ComboBox()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnNuevo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.dtModo = New System.Windows.Forms.ToolStripComboBox()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.btnPdfExportar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnanular = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTrasac = New Qios.DevSuite.Components.QContextMenu(Me.components)
        Me.mnuVerPDF = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem1 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuAnular = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuValidarIngreso = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem2 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.panTool.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(42, 186)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(2)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(488, 158)
        Me.LstDetalle.TabIndex = 28
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'panTool
        '
        Me.panTool.Controls.Add(Me.TxtVoucher)
        Me.panTool.Controls.Add(Me.TxtCom)
        Me.panTool.Controls.Add(Me.TxtCliente)
        Me.panTool.Controls.Add(Me.Label7)
        Me.panTool.Controls.Add(Me.Label6)
        Me.panTool.Controls.Add(Me.Label5)
        Me.panTool.Controls.Add(Me.TxtDesde)
        Me.panTool.Controls.Add(Me.Label2)
        Me.panTool.Controls.Add(Me.TxtHasta)
        Me.panTool.Controls.Add(Me.Label1)
        Me.panTool.Controls.Add(Me.DtClase)
        Me.panTool.Controls.Add(Me.Label3)
        Me.panTool.Controls.Add(Me.Label10)
        Me.panTool.Controls.Add(Me.DtAlm)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 27)
        Me.panTool.Margin = New System.Windows.Forms.Padding(2)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(600, 109)
        Me.panTool.TabIndex = 27
        '
        'TxtVoucher
        '
        Me.TxtVoucher.Location = New System.Drawing.Point(153, 84)
        Me.TxtVoucher.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtVoucher.Name = "TxtVoucher"
        Me.TxtVoucher.Size = New System.Drawing.Size(318, 20)
        Me.TxtVoucher.TabIndex = 141
        '
        'TxtCom
        '
        Me.TxtCom.Location = New System.Drawing.Point(153, 65)
        Me.TxtCom.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCom.Name = "TxtCom"
        Me.TxtCom.Size = New System.Drawing.Size(318, 20)
        Me.TxtCom.TabIndex = 140
        '
        'TxtCliente
        '
        Me.TxtCliente.Location = New System.Drawing.Point(153, 46)
        Me.TxtCliente.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCliente.Name = "TxtCliente"
        Me.TxtCliente.Size = New System.Drawing.Size(318, 20)
        Me.TxtCliente.TabIndex = 138
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(4, 67)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(132, 13)
        Me.Label7.TabIndex = 137
        Me.Label7.Text = "Referencia del movimiento"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(4, 86)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(105, 13)
        Me.Label6.TabIndex = 136
        Me.Label6.Text = "Voucher de almacén"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 49)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 13)
        Me.Label5.TabIndex = 135
        Me.Label5.Text = "Nombre de cliente"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(52, 3)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(88, 20)
        Me.TxtDesde.TabIndex = 129
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 26)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 132
        Me.Label2.Text = "Hasta"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(52, 22)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(88, 20)
        Me.TxtHasta.TabIndex = 130
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 7)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 131
        Me.Label1.Text = "Desde"
        '
        'DtClase
        '
        Me.DtClase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtClase.FormattingEnabled = True
        Me.DtClase.Items.AddRange(New Object() {"Ingreso", "Salida"})
        Me.DtClase.Location = New System.Drawing.Point(217, 23)
        Me.DtClase.Name = "DtClase"
        Me.DtClase.Size = New System.Drawing.Size(254, 21)
        Me.DtClase.TabIndex = 124
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(150, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 128
        Me.Label3.Text = "Clase"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(150, 5)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 13)
        Me.Label10.TabIndex = 127
        Me.Label10.Text = "Almacén"
        '
        'DtAlm
        '
        Me.DtAlm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtAlm.FormattingEnabled = True
        Me.DtAlm.Location = New System.Drawing.Point(217, 2)
        Me.DtAlm.Name = "DtAlm"
        Me.DtAlm.Size = New System.Drawing.Size(254, 21)
        Me.DtAlm.TabIndex = 123
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.ToolStripSeparator1, Me.dtModo, Me.btnBuscar, Me.ToolStripSeparator2, Me.btnExcel, Me.btnPdfExportar, Me.ToolStripSeparator3, Me.btnanular, Me.ToolStripSeparator4})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(600, 27)
        Me.ToolStrip.TabIndex = 26
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnNuevo
        '
        Me.btnNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(24, 36)
        Me.btnNuevo.Text = "➕ Nuevo"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'dtModo
        '
        Me.dtModo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtModo.Items.AddRange(New Object() {"Resumen", "Detalle", "Detalle resumido"})
        Me.dtModo.Name = "dtModo"
        Me.dtModo.Size = New System.Drawing.Size(151, 27)
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(24, 36)
        Me.btnBuscar.Text = "🔍 Buscar"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Enabled = False
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(24, 36)
        Me.btnExcel.Text = "📗 Excel"
        '
        'btnPdfExportar
        '
        Me.btnPdfExportar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPdfExportar.Enabled = False
        Me.btnPdfExportar.Name = "btnPdfExportar"
        Me.btnPdfExportar.Size = New System.Drawing.Size(24, 36)
        Me.btnPdfExportar.Text = "📄 Exportar a PDF"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
        '
        'btnanular
        '
        Me.btnanular.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnanular.Enabled = False
        Me.btnanular.Name = "btnanular"
        Me.btnanular.Size = New System.Drawing.Size(24, 36)
        Me.btnanular.Text = "✖ Anular"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 27)
        '
        'mnuTrasac
        '
        Me.mnuTrasac.MenuItems.AddRange(New Qios.DevSuite.Components.QMenuItem() {Me.mnuVerPDF, Me.QMenuItem1, Me.mnuAnular, Me.QMenuItem2, Me.mnuValidarIngreso})
        Me.mnuTrasac.AddListener(Me.LstDetalle)
        '
        'mnuVerPDF
        '
        Me.mnuVerPDF.DisabledIcon = CType(resources.GetObject("mnuVerPDF.DisabledIcon"), System.Drawing.Icon)
        Me.mnuVerPDF.Icon = CType(resources.GetObject("mnuVerPDF.Icon"), System.Drawing.Icon)
        Me.mnuVerPDF.Title = "Imprimir en PDF"
        '
        'QMenuItem1
        '
        Me.QMenuItem1.IsSeparator = True
        '
        'mnuAnular
        '
        Me.mnuAnular.Icon = CType(resources.GetObject("mnuAnular.Icon"), System.Drawing.Icon)
        Me.mnuAnular.Title = "Eliminar voucher de movimiento de inventario"
        '
        'mnuValidarIngreso
        '
        Me.mnuValidarIngreso.Icon = CType(resources.GetObject("mnuValidarIngreso.Icon"), System.Drawing.Icon)
        Me.mnuValidarIngreso.Title = "Ingresar mercadería"
        '
        'QMenuItem2
        '
        Me.QMenuItem2.IsSeparator = True
        '
        'MovimientodeInventario
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 366)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "MovimientodeInventario"
        Me.Text = "Transacciones de almacén"
        Me.panTool.ResumeLayout(False)
        Me.panTool.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LstDetalle As System.Windows.Forms.ListView
    Friend WithEvents panTool As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNuevo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents dtModo As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnBuscar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPdfExportar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnanular As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuTrasac As Qios.DevSuite.Components.QContextMenu
    Friend WithEvents mnuVerPDF As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents DtClase As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents DtAlm As System.Windows.Forms.ComboBox
    Friend WithEvents TxtVoucher As System.Windows.Forms.TextBox
    Friend WithEvents TxtCom As System.Windows.Forms.TextBox
    Friend WithEvents TxtCliente As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents QMenuItem1 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuAnular As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuValidarIngreso As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem2 As Qios.DevSuite.Components.QMenuItem
End Class
