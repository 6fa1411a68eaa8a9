<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PreciosLista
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PreciosLista))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnNuevo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.panSearch = New System.Windows.Forms.Panel()
        Me.TxtArticulo = New System.Windows.Forms.TextBox()
        Me.TxtId = New System.Windows.Forms.TextBox()
        Me.DtLp = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.DgList = New System.Windows.Forms.DataGridView()
        Me.Id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Id_articulo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Umedida = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Valv = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Igv = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Precio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Dscto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Valvd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PrecioD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.c_Promedio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Margen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStrip.SuspendLayout()
        Me.panSearch.SuspendLayout()
        CType(Me.DgList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.ToolStripSeparator3, Me.btnBuscar, Me.ToolStripSeparator2, Me.btnExcel})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1365, 27)
        Me.ToolStrip.TabIndex = 30
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnNuevo
        '
        Me.btnNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(24, 36)
        Me.btnNuevo.Text = "➕ New"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(24, 36)
        Me.btnBuscar.Text = "🔍 Open"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(24, 36)
        Me.btnExcel.Text = "📗 Excel"
        '
        'panSearch
        '
        Me.panSearch.Controls.Add(Me.TxtArticulo)
        Me.panSearch.Controls.Add(Me.TxtId)
        Me.panSearch.Controls.Add(Me.DtLp)
        Me.panSearch.Controls.Add(Me.Label1)
        Me.panSearch.Controls.Add(Me.Label6)
        Me.panSearch.Controls.Add(Me.Label4)
        Me.panSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSearch.Location = New System.Drawing.Point(0, 27)
        Me.panSearch.Name = "panSearch"
        Me.panSearch.Size = New System.Drawing.Size(1365, 87)
        Me.panSearch.TabIndex = 31
        '
        'TxtArticulo
        '
        Me.TxtArticulo.Location = New System.Drawing.Point(172, 59)
        Me.TxtArticulo.Name = "TxtArticulo"
        Me.TxtArticulo.Size = New System.Drawing.Size(412, 22)
        Me.TxtArticulo.TabIndex = 60
        '
        'TxtId
        '
        Me.TxtId.Location = New System.Drawing.Point(172, 36)
        Me.TxtId.Name = "TxtId"
        Me.TxtId.Size = New System.Drawing.Size(412, 22)
        Me.TxtId.TabIndex = 59
        '
        'DtLp
        '
        Me.DtLp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtLp.FormattingEnabled = True
        Me.DtLp.Location = New System.Drawing.Point(172, 10)
        Me.DtLp.Name = "DtLp"
        Me.DtLp.Size = New System.Drawing.Size(412, 24)
        Me.DtLp.TabIndex = 58
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 17)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Lista de precios"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 62)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(82, 17)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Descripción"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 37)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Id Artículo"
        '
        'DgList
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.InfoText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DgList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Id, Me.Id_articulo, Me.Descripcion, Me.Umedida, Me.Valv, Me.Igv, Me.Precio, Me.Dscto, Me.Valvd, Me.PrecioD, Me.c_Promedio, Me.Margen})
        Me.DgList.Location = New System.Drawing.Point(6, 169)
        Me.DgList.Name = "DgList"
        Me.DgList.RowTemplate.Height = 24
        Me.DgList.Size = New System.Drawing.Size(1353, 292)
        Me.DgList.TabIndex = 32
        '
        'Id
        '
        Me.Id.HeaderText = "Id"
        Me.Id.Name = "Id"
        Me.Id.ReadOnly = True
        Me.Id.Width = 50
        '
        'Id_articulo
        '
        Me.Id_articulo.HeaderText = "Id_Articulo"
        Me.Id_articulo.Name = "Id_articulo"
        '
        'Descripcion
        '
        Me.Descripcion.HeaderText = "Descripción"
        Me.Descripcion.Name = "Descripcion"
        Me.Descripcion.ReadOnly = True
        Me.Descripcion.Width = 400
        '
        'Umedida
        '
        Me.Umedida.HeaderText = "Unidad de Medida"
        Me.Umedida.Name = "Umedida"
        Me.Umedida.ReadOnly = True
        Me.Umedida.Width = 50
        '
        'Valv
        '
        Me.Valv.HeaderText = "Valor de Venta"
        Me.Valv.Name = "Valv"
        Me.Valv.ReadOnly = True
        '
        'Igv
        '
        Me.Igv.HeaderText = "Igv"
        Me.Igv.Name = "Igv"
        Me.Igv.ReadOnly = True
        '
        'Precio
        '
        Me.Precio.HeaderText = "Precio de venta"
        Me.Precio.Name = "Precio"
        '
        'Dscto
        '
        Me.Dscto.HeaderText = "Dscto"
        Me.Dscto.Name = "Dscto"
        '
        'Valvd
        '
        Me.Valvd.HeaderText = "ValvD"
        Me.Valvd.Name = "Valvd"
        Me.Valvd.ReadOnly = True
        '
        'PrecioD
        '
        Me.PrecioD.HeaderText = "PrecioD"
        Me.PrecioD.Name = "PrecioD"
        Me.PrecioD.ReadOnly = True
        '
        'c_Promedio
        '
        Me.c_Promedio.FillWeight = 70.0!
        Me.c_Promedio.HeaderText = "Costo"
        Me.c_Promedio.Name = "c_Promedio"
        Me.c_Promedio.ReadOnly = True
        Me.c_Promedio.Width = 70
        '
        'Margen
        '
        Me.Margen.FillWeight = 70.0!
        Me.Margen.HeaderText = "%(+/-)"
        Me.Margen.Name = "Margen"
        Me.Margen.ReadOnly = True
        Me.Margen.Width = 70
        '
        'PreciosLista
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1365, 556)
        Me.Controls.Add(Me.DgList)
        Me.Controls.Add(Me.panSearch)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PreciosLista"
        Me.Text = "Listas de precios"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.panSearch.ResumeLayout(False)
        Me.panSearch.PerformLayout()
        CType(Me.DgList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNuevo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnBuscar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents panSearch As System.Windows.Forms.Panel
    Friend WithEvents TxtArticulo As System.Windows.Forms.TextBox
    Friend WithEvents TxtId As System.Windows.Forms.TextBox
    Friend WithEvents DtLp As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DgList As System.Windows.Forms.DataGridView
    Friend WithEvents Id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Id_articulo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Descripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Umedida As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Valv As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Igv As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Precio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Dscto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Valvd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PrecioD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents c_Promedio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Margen As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
