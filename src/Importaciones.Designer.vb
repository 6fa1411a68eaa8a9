<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Importaciones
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Importaciones))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CmdGuardar = New System.Windows.Forms.ToolStripButton()
        Me.CmdPrint = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.grdDetalle = New System.Windows.Forms.DataGridView()
        Me.Sec = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Codigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Cantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FOB_ME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TOT_ME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Factor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Reparto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Costo1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Costo2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TxtRef2 = New System.Windows.Forms.TextBox()
        Me.TxtRef1 = New System.Windows.Forms.TextBox()
        Me.TxtTc = New System.Windows.Forms.TextBox()
        Me.Txtbl = New System.Windows.Forms.TextBox()
        Me.DtPais = New System.Windows.Forms.ComboBox()
        Me.LblProvee = New System.Windows.Forms.Label()
        Me.LblNro = New System.Windows.Forms.Label()
        Me.LblSunat = New System.Windows.Forms.Label()
        Me.LblCosto = New System.Windows.Forms.Label()
        Me.LblGasmn = New System.Windows.Forms.Label()
        Me.LblGasme = New System.Windows.Forms.Label()
        Me.Lblfobme = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.grgrid = New System.Windows.Forms.DataGridView()
        Me.Id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Concepto = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Fecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Gasto = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Inc = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Moneda = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Documento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Referencia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.USD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Soles = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Comentarios = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStrip.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.grdDetalle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.grgrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdGuardar, Me.CmdPrint})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1222, 27)
        Me.ToolStrip.TabIndex = 31
        Me.ToolStrip.Text = "ToolStrip1"
        '
        'CmdGuardar
        '
        Me.CmdGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdGuardar.Name = "CmdGuardar"
        Me.CmdGuardar.Size = New System.Drawing.Size(24, 36)
        Me.CmdGuardar.Text = "💾 Guardar"
        '
        'CmdPrint
        '
        Me.CmdPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdPrint.Name = "CmdPrint"
        Me.CmdPrint.Size = New System.Drawing.Size(24, 36)
        Me.CmdPrint.Text = "🖨 Imprimir Documento"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 27)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1222, 710)
        Me.TabControl1.TabIndex = 32
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.Transparent
        Me.TabPage1.Controls.Add(Me.grdDetalle)
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1214, 681)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Importación"
        '
        'grdDetalle
        '
        Me.grdDetalle.ColumnHeadersHeight = 40
        Me.grdDetalle.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Sec, Me.Codigo, Me.Descripcion, Me.Cantidad, Me.FOB_ME, Me.TOT_ME, Me.Factor, Me.Reparto, Me.Costo1, Me.Costo2})
        Me.grdDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdDetalle.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.grdDetalle.Location = New System.Drawing.Point(3, 183)
        Me.grdDetalle.Name = "grdDetalle"
        Me.grdDetalle.RowTemplate.Height = 24
        Me.grdDetalle.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdDetalle.Size = New System.Drawing.Size(1208, 495)
        Me.grdDetalle.TabIndex = 1
        '
        'Sec
        '
        Me.Sec.FillWeight = 50.0!
        Me.Sec.HeaderText = "Sec"
        Me.Sec.Name = "Sec"
        Me.Sec.ReadOnly = True
        Me.Sec.Width = 50
        '
        'Codigo
        '
        Me.Codigo.HeaderText = "Codigo"
        Me.Codigo.Name = "Codigo"
        Me.Codigo.ReadOnly = True
        '
        'Descripcion
        '
        Me.Descripcion.FillWeight = 250.0!
        Me.Descripcion.HeaderText = "Descripcion"
        Me.Descripcion.Name = "Descripcion"
        Me.Descripcion.ReadOnly = True
        Me.Descripcion.Width = 250
        '
        'Cantidad
        '
        Me.Cantidad.HeaderText = "Cantidad"
        Me.Cantidad.Name = "Cantidad"
        Me.Cantidad.ReadOnly = True
        '
        'FOB_ME
        '
        Me.FOB_ME.HeaderText = "FOB_ME"
        Me.FOB_ME.Name = "FOB_ME"
        '
        'TOT_ME
        '
        Me.TOT_ME.HeaderText = "TOT_ME"
        Me.TOT_ME.Name = "TOT_ME"
        Me.TOT_ME.ReadOnly = True
        '
        'Factor
        '
        Me.Factor.HeaderText = "Factor"
        Me.Factor.Name = "Factor"
        Me.Factor.ReadOnly = True
        '
        'Reparto
        '
        Me.Reparto.HeaderText = "Reparto"
        Me.Reparto.Name = "Reparto"
        Me.Reparto.ReadOnly = True
        '
        'Costo1
        '
        Me.Costo1.HeaderText = "Costo1"
        Me.Costo1.Name = "Costo1"
        Me.Costo1.ReadOnly = True
        '
        'Costo2
        '
        Me.Costo2.HeaderText = "Costo2"
        Me.Costo2.Name = "Costo2"
        Me.Costo2.ReadOnly = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.TxtRef2)
        Me.Panel1.Controls.Add(Me.TxtRef1)
        Me.Panel1.Controls.Add(Me.TxtTc)
        Me.Panel1.Controls.Add(Me.Txtbl)
        Me.Panel1.Controls.Add(Me.DtPais)
        Me.Panel1.Controls.Add(Me.LblProvee)
        Me.Panel1.Controls.Add(Me.LblNro)
        Me.Panel1.Controls.Add(Me.LblSunat)
        Me.Panel1.Controls.Add(Me.LblCosto)
        Me.Panel1.Controls.Add(Me.LblGasmn)
        Me.Panel1.Controls.Add(Me.LblGasme)
        Me.Panel1.Controls.Add(Me.Lblfobme)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1208, 180)
        Me.Panel1.TabIndex = 0
        '
        'TxtRef2
        '
        Me.TxtRef2.Location = New System.Drawing.Point(122, 138)
        Me.TxtRef2.Name = "TxtRef2"
        Me.TxtRef2.Size = New System.Drawing.Size(319, 22)
        Me.TxtRef2.TabIndex = 3
        '
        'TxtRef1
        '
        Me.TxtRef1.Location = New System.Drawing.Point(122, 115)
        Me.TxtRef1.Name = "TxtRef1"
        Me.TxtRef1.Size = New System.Drawing.Size(319, 22)
        Me.TxtRef1.TabIndex = 2
        '
        'TxtTc
        '
        Me.TxtTc.Location = New System.Drawing.Point(851, 6)
        Me.TxtTc.Name = "TxtTc"
        Me.TxtTc.Size = New System.Drawing.Size(161, 22)
        Me.TxtTc.TabIndex = 4
        '
        'Txtbl
        '
        Me.Txtbl.Location = New System.Drawing.Point(122, 92)
        Me.Txtbl.Name = "Txtbl"
        Me.Txtbl.Size = New System.Drawing.Size(319, 22)
        Me.Txtbl.TabIndex = 1
        '
        'DtPais
        '
        Me.DtPais.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtPais.FormattingEnabled = True
        Me.DtPais.Location = New System.Drawing.Point(122, 66)
        Me.DtPais.Name = "DtPais"
        Me.DtPais.Size = New System.Drawing.Size(319, 24)
        Me.DtPais.TabIndex = 0
        '
        'LblProvee
        '
        Me.LblProvee.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblProvee.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblProvee.Location = New System.Drawing.Point(122, 40)
        Me.LblProvee.Name = "LblProvee"
        Me.LblProvee.Size = New System.Drawing.Size(614, 21)
        Me.LblProvee.TabIndex = 19
        Me.LblProvee.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblNro
        '
        Me.LblNro.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblNro.Location = New System.Drawing.Point(122, 13)
        Me.LblNro.Name = "LblNro"
        Me.LblNro.Size = New System.Drawing.Size(96, 23)
        Me.LblNro.TabIndex = 18
        Me.LblNro.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblSunat
        '
        Me.LblSunat.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSunat.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSunat.Location = New System.Drawing.Point(851, 137)
        Me.LblSunat.Name = "LblSunat"
        Me.LblSunat.Size = New System.Drawing.Size(161, 23)
        Me.LblSunat.TabIndex = 17
        Me.LblSunat.Text = "0.00"
        Me.LblSunat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblCosto
        '
        Me.LblCosto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblCosto.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCosto.Location = New System.Drawing.Point(851, 111)
        Me.LblCosto.Name = "LblCosto"
        Me.LblCosto.Size = New System.Drawing.Size(161, 23)
        Me.LblCosto.TabIndex = 16
        Me.LblCosto.Text = "0.00"
        Me.LblCosto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblGasmn
        '
        Me.LblGasmn.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblGasmn.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblGasmn.Location = New System.Drawing.Point(851, 85)
        Me.LblGasmn.Name = "LblGasmn"
        Me.LblGasmn.Size = New System.Drawing.Size(161, 23)
        Me.LblGasmn.TabIndex = 15
        Me.LblGasmn.Text = "0.00"
        Me.LblGasmn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblGasme
        '
        Me.LblGasme.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblGasme.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblGasme.Location = New System.Drawing.Point(851, 60)
        Me.LblGasme.Name = "LblGasme"
        Me.LblGasme.Size = New System.Drawing.Size(161, 23)
        Me.LblGasme.TabIndex = 14
        Me.LblGasme.Text = "0.00"
        Me.LblGasme.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Lblfobme
        '
        Me.Lblfobme.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lblfobme.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lblfobme.Location = New System.Drawing.Point(851, 31)
        Me.Lblfobme.Name = "Lblfobme"
        Me.Lblfobme.Size = New System.Drawing.Size(161, 23)
        Me.Lblfobme.TabIndex = 13
        Me.Lblfobme.Text = "0.00"
        Me.Lblfobme.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(760, 140)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(81, 17)
        Me.Label12.TabIndex = 11
        Me.Label12.Text = "Impuestos"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(760, 114)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(62, 17)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "COSTO"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(760, 88)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(68, 17)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "GAS MN"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(760, 60)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 17)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "GAS ME"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(760, 34)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(66, 17)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "FOB ME"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(760, 9)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 17)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Tipo de C."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(18, 140)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(89, 17)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Referencia 2"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 116)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(89, 17)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Referencia 1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 70)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(99, 17)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "País de origen"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Proveedor"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 94)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 17)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Nro. B/L"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Nro. Interno"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.grgrid)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1214, 681)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Gastos"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'grgrid
        '
        Me.grgrid.ColumnHeadersHeight = 40
        Me.grgrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Id, Me.Concepto, Me.Fecha, Me.Gasto, Me.Inc, Me.Moneda, Me.TC, Me.TD, Me.Documento, Me.Referencia, Me.USD, Me.Soles, Me.Comentarios})
        Me.grgrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grgrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.grgrid.Location = New System.Drawing.Point(3, 3)
        Me.grgrid.Name = "grgrid"
        Me.grgrid.RowTemplate.Height = 24
        Me.grgrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grgrid.Size = New System.Drawing.Size(1208, 675)
        Me.grgrid.TabIndex = 1
        '
        'Id
        '
        Me.Id.FillWeight = 30.0!
        Me.Id.HeaderText = "Id"
        Me.Id.Name = "Id"
        Me.Id.Width = 30
        '
        'Concepto
        '
        Me.Concepto.FillWeight = 150.0!
        Me.Concepto.HeaderText = "Concepto"
        Me.Concepto.Name = "Concepto"
        Me.Concepto.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Concepto.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.Concepto.Width = 150
        '
        'Fecha
        '
        Me.Fecha.HeaderText = "Fecha"
        Me.Fecha.Name = "Fecha"
        '
        'Gasto
        '
        Me.Gasto.FillWeight = 30.0!
        Me.Gasto.HeaderText = "G"
        Me.Gasto.Name = "Gasto"
        Me.Gasto.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Gasto.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.Gasto.Width = 30
        '
        'Inc
        '
        Me.Inc.FillWeight = 30.0!
        Me.Inc.HeaderText = "Inc"
        Me.Inc.Name = "Inc"
        Me.Inc.Width = 30
        '
        'Moneda
        '
        Me.Moneda.FillWeight = 150.0!
        Me.Moneda.HeaderText = "Moneda"
        Me.Moneda.Name = "Moneda"
        Me.Moneda.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Moneda.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.Moneda.Width = 150
        '
        'TC
        '
        Me.TC.FillWeight = 60.0!
        Me.TC.HeaderText = "TC"
        Me.TC.Name = "TC"
        Me.TC.Width = 60
        '
        'TD
        '
        Me.TD.FillWeight = 40.0!
        Me.TD.HeaderText = "TD"
        Me.TD.Name = "TD"
        Me.TD.Width = 40
        '
        'Documento
        '
        Me.Documento.HeaderText = "Documento"
        Me.Documento.Name = "Documento"
        '
        'Referencia
        '
        Me.Referencia.FillWeight = 150.0!
        Me.Referencia.HeaderText = "Referencia"
        Me.Referencia.Name = "Referencia"
        Me.Referencia.Width = 150
        '
        'USD
        '
        Me.USD.HeaderText = "USD"
        Me.USD.Name = "USD"
        '
        'Soles
        '
        Me.Soles.HeaderText = "Soles"
        Me.Soles.Name = "Soles"
        '
        'Comentarios
        '
        Me.Comentarios.FillWeight = 150.0!
        Me.Comentarios.HeaderText = "Comentarios"
        Me.Comentarios.Name = "Comentarios"
        Me.Comentarios.Width = 150
        '
        'Importaciones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1222, 737)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Importaciones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Valorización de importación"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.grdDetalle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.grgrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents CmdGuardar As ToolStripButton
    Friend WithEvents CmdPrint As ToolStripButton
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents Panel1 As Panel
    Friend WithEvents TxtRef2 As TextBox
    Friend WithEvents TxtRef1 As TextBox
    Friend WithEvents TxtTc As TextBox
    Friend WithEvents Txtbl As TextBox
    Friend WithEvents DtPais As ComboBox
    Friend WithEvents LblProvee As Label
    Friend WithEvents LblNro As Label
    Friend WithEvents LblSunat As Label
    Friend WithEvents LblCosto As Label
    Friend WithEvents LblGasmn As Label
    Friend WithEvents LblGasme As Label
    Friend WithEvents Lblfobme As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents grdDetalle As DataGridView
    Friend WithEvents Sec As DataGridViewTextBoxColumn
    Friend WithEvents Codigo As DataGridViewTextBoxColumn
    Friend WithEvents Descripcion As DataGridViewTextBoxColumn
    Friend WithEvents Cantidad As DataGridViewTextBoxColumn
    Friend WithEvents FOB_ME As DataGridViewTextBoxColumn
    Friend WithEvents TOT_ME As DataGridViewTextBoxColumn
    Friend WithEvents Factor As DataGridViewTextBoxColumn
    Friend WithEvents Reparto As DataGridViewTextBoxColumn
    Friend WithEvents Costo1 As DataGridViewTextBoxColumn
    Friend WithEvents Costo2 As DataGridViewTextBoxColumn
    Friend WithEvents grgrid As DataGridView
    Friend WithEvents Id As DataGridViewTextBoxColumn
    Friend WithEvents Concepto As DataGridViewComboBoxColumn
    Friend WithEvents Fecha As DataGridViewTextBoxColumn
    Friend WithEvents Gasto As DataGridViewCheckBoxColumn
    Friend WithEvents Inc As DataGridViewCheckBoxColumn
    Friend WithEvents Moneda As DataGridViewComboBoxColumn
    Friend WithEvents TC As DataGridViewTextBoxColumn
    Friend WithEvents TD As DataGridViewTextBoxColumn
    Friend WithEvents Documento As DataGridViewTextBoxColumn
    Friend WithEvents Referencia As DataGridViewTextBoxColumn
    Friend WithEvents USD As DataGridViewTextBoxColumn
    Friend WithEvents Soles As DataGridViewTextBoxColumn
    Friend WithEvents Comentarios As DataGridViewTextBoxColumn
End Class
