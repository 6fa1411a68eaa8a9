<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Receta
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
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCerrar = New System.Windows.Forms.ToolStripButton()
        Me.PnlHeader = New System.Windows.Forms.Panel()
        Me.LblProducto = New System.Windows.Forms.Label()
        Me.TxtProductoBusq = New System.Windows.Forms.TextBox()
        Me.LblDescripcion = New System.Windows.Forms.Label()
        Me.TxtDescripcion = New System.Windows.Forms.TextBox()
        Me.LblRendimiento = New System.Windows.Forms.Label()
        Me.TxtRendimiento = New System.Windows.Forms.TextBox()
        Me.CmbUnidad = New System.Windows.Forms.ComboBox()
        Me.LblPorciones = New System.Windows.Forms.Label()
        Me.TxtPorciones = New System.Windows.Forms.TextBox()
        Me.TxtUnidadPorcion = New System.Windows.Forms.TextBox()
        Me.LblEstado = New System.Windows.Forms.Label()
        Me.CboEstado = New System.Windows.Forms.ComboBox()
        Me.MGrid = New System.Windows.Forms.DataGridView()
        Me.PnlFooter = New System.Windows.Forms.Panel()
        Me.LblTitCostoTotalReal = New System.Windows.Forms.Label()
        Me.LblCostoTotalReal = New System.Windows.Forms.Label()
        Me.LblTitCostoUnitReal = New System.Windows.Forms.Label()
        Me.LblCostoUnitReal = New System.Windows.Forms.Label()
        Me.LblTitCostoTotalStd = New System.Windows.Forms.Label()
        Me.LblCostoTotalStd = New System.Windows.Forms.Label()
        Me.LblTitCostoUnitStd = New System.Windows.Forms.Label()
        Me.LblCostoUnitStd = New System.Windows.Forms.Label()
        Me.LblTitCostoPorcion = New System.Windows.Forms.Label()
        Me.LblCostoPorcion = New System.Windows.Forms.Label()
        Me.LblTitVariacion = New System.Windows.Forms.Label()
        Me.LblVariacion = New System.Windows.Forms.Label()
        Me.ToolStrip.SuspendLayout()
        Me.PnlHeader.SuspendLayout()
        CType(Me.MGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar, Me.ToolStripSep1, Me.btnCerrar})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1000, 27)
        '
        'btnGuardar
        '
        Me.btnGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(85, 24)
        Me.btnGuardar.Text = "💾 Guardar"
        '
        'ToolStripSep1
        '
        Me.ToolStripSep1.Name = "ToolStripSep1"
        Me.ToolStripSep1.Size = New System.Drawing.Size(6, 27)
        '
        'btnCerrar
        '
        Me.btnCerrar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(60, 24)
        Me.btnCerrar.Text = "❌ Cerrar"
        '
        'PnlHeader
        '
        Me.PnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.PnlHeader.Controls.Add(Me.LblProducto)
        Me.PnlHeader.Controls.Add(Me.TxtProductoBusq)
        Me.PnlHeader.Controls.Add(Me.LblDescripcion)
        Me.PnlHeader.Controls.Add(Me.TxtDescripcion)
        Me.PnlHeader.Controls.Add(Me.LblRendimiento)
        Me.PnlHeader.Controls.Add(Me.TxtRendimiento)
        Me.PnlHeader.Controls.Add(Me.CmbUnidad)
        Me.PnlHeader.Controls.Add(Me.LblPorciones)
        Me.PnlHeader.Controls.Add(Me.TxtPorciones)
        Me.PnlHeader.Controls.Add(Me.TxtUnidadPorcion)
        Me.PnlHeader.Controls.Add(Me.LblEstado)
        Me.PnlHeader.Controls.Add(Me.CboEstado)
        Me.PnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlHeader.Location = New System.Drawing.Point(0, 27)
        Me.PnlHeader.Name = "PnlHeader"
        Me.PnlHeader.Padding = New System.Windows.Forms.Padding(14)
        Me.PnlHeader.Size = New System.Drawing.Size(1000, 140)
        '
        'LblProducto
        '
        Me.LblProducto.AutoSize = True
        Me.LblProducto.Location = New System.Drawing.Point(20, 18)
        Me.LblProducto.Text = "Producto terminado"
        Me.LblProducto.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'TxtProductoBusq
        '
        Me.TxtProductoBusq.Location = New System.Drawing.Point(160, 14)
        Me.TxtProductoBusq.Size = New System.Drawing.Size(460, 23)
        Me.TxtProductoBusq.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.TxtProductoBusq.TabIndex = 1
        '
        'LblDescripcion
        '
        Me.LblDescripcion.AutoSize = True
        Me.LblDescripcion.Location = New System.Drawing.Point(20, 52)
        Me.LblDescripcion.Text = "Descripción"
        Me.LblDescripcion.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'TxtDescripcion
        '
        Me.TxtDescripcion.Location = New System.Drawing.Point(160, 48)
        Me.TxtDescripcion.Size = New System.Drawing.Size(460, 23)
        Me.TxtDescripcion.TabIndex = 2
        '
        'LblRendimiento
        '
        Me.LblRendimiento.AutoSize = True
        Me.LblRendimiento.Location = New System.Drawing.Point(20, 86)
        Me.LblRendimiento.Text = "Rendimiento"
        Me.LblRendimiento.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'TxtRendimiento
        '
        Me.TxtRendimiento.Location = New System.Drawing.Point(160, 82)
        Me.TxtRendimiento.Size = New System.Drawing.Size(120, 23)
        Me.TxtRendimiento.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtRendimiento.TabIndex = 3
        '
        'CmbUnidad
        '
        Me.CmbUnidad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbUnidad.Items.AddRange(New Object() {"g", "kg", "ml", "L", "un"})
        Me.CmbUnidad.Location = New System.Drawing.Point(290, 82)
        Me.CmbUnidad.Size = New System.Drawing.Size(80, 23)
        Me.CmbUnidad.TabIndex = 4
        '
        'LblPorciones
        '
        Me.LblPorciones.AutoSize = True
        Me.LblPorciones.Location = New System.Drawing.Point(640, 86)
        Me.LblPorciones.Text = "Porciones / unidades"
        Me.LblPorciones.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'TxtPorciones
        '
        Me.TxtPorciones.Location = New System.Drawing.Point(780, 82)
        Me.TxtPorciones.Size = New System.Drawing.Size(70, 23)
        Me.TxtPorciones.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtPorciones.TabIndex = 5
        '
        'TxtUnidadPorcion
        '
        Me.TxtUnidadPorcion.Location = New System.Drawing.Point(860, 82)
        Me.TxtUnidadPorcion.Size = New System.Drawing.Size(120, 23)
        Me.TxtUnidadPorcion.TabIndex = 6
        '
        'LblEstado
        '
        Me.LblEstado.AutoSize = True
        Me.LblEstado.Location = New System.Drawing.Point(640, 18)
        Me.LblEstado.Text = "Estado"
        Me.LblEstado.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'CboEstado
        '
        Me.CboEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboEstado.Items.AddRange(New Object() {"Activa", "Inactiva"})
        Me.CboEstado.Location = New System.Drawing.Point(780, 14)
        Me.CboEstado.Size = New System.Drawing.Size(120, 23)
        Me.CboEstado.TabIndex = 7
        '
        'MGrid
        '
        Me.MGrid.AllowUserToAddRows = True
        Me.MGrid.AllowUserToDeleteRows = True
        Me.MGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.MGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MGrid.Location = New System.Drawing.Point(0, 167)
        Me.MGrid.Name = "MGrid"
        Me.MGrid.Size = New System.Drawing.Size(1000, 333)
        Me.MGrid.TabIndex = 8
        '
        'PnlFooter
        '
        Me.PnlFooter.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.PnlFooter.Controls.Add(Me.LblTitCostoTotalReal)
        Me.PnlFooter.Controls.Add(Me.LblCostoTotalReal)
        Me.PnlFooter.Controls.Add(Me.LblTitCostoUnitReal)
        Me.PnlFooter.Controls.Add(Me.LblCostoUnitReal)
        Me.PnlFooter.Controls.Add(Me.LblTitCostoTotalStd)
        Me.PnlFooter.Controls.Add(Me.LblCostoTotalStd)
        Me.PnlFooter.Controls.Add(Me.LblTitCostoUnitStd)
        Me.PnlFooter.Controls.Add(Me.LblCostoUnitStd)
        Me.PnlFooter.Controls.Add(Me.LblTitCostoPorcion)
        Me.PnlFooter.Controls.Add(Me.LblCostoPorcion)
        Me.PnlFooter.Controls.Add(Me.LblTitVariacion)
        Me.PnlFooter.Controls.Add(Me.LblVariacion)
        Me.PnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlFooter.Location = New System.Drawing.Point(0, 500)
        Me.PnlFooter.Name = "PnlFooter"
        Me.PnlFooter.Padding = New System.Windows.Forms.Padding(14, 8, 14, 8)
        Me.PnlFooter.Size = New System.Drawing.Size(1000, 70)
        '
        'LblTitCostoTotalReal
        '
        Me.LblTitCostoTotalReal.AutoSize = True
        Me.LblTitCostoTotalReal.Location = New System.Drawing.Point(20, 12)
        Me.LblTitCostoTotalReal.Text = "Total real"
        Me.LblTitCostoTotalReal.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.LblTitCostoTotalReal.ForeColor = System.Drawing.Color.DimGray
        '
        'LblCostoTotalReal
        '
        Me.LblCostoTotalReal.AutoSize = True
        Me.LblCostoTotalReal.Location = New System.Drawing.Point(20, 28)
        Me.LblCostoTotalReal.Text = "S/ 0.00"
        Me.LblCostoTotalReal.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblCostoTotalReal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        '
        'LblTitCostoUnitReal
        '
        Me.LblTitCostoUnitReal.AutoSize = True
        Me.LblTitCostoUnitReal.Location = New System.Drawing.Point(170, 12)
        Me.LblTitCostoUnitReal.Text = "Unitario real"
        Me.LblTitCostoUnitReal.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.LblTitCostoUnitReal.ForeColor = System.Drawing.Color.DimGray
        '
        'LblCostoUnitReal
        '
        Me.LblCostoUnitReal.AutoSize = True
        Me.LblCostoUnitReal.Location = New System.Drawing.Point(170, 28)
        Me.LblCostoUnitReal.Text = "S/ 0.00000"
        Me.LblCostoUnitReal.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblCostoUnitReal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        '
        'LblTitCostoTotalStd
        '
        Me.LblTitCostoTotalStd.AutoSize = True
        Me.LblTitCostoTotalStd.Location = New System.Drawing.Point(360, 12)
        Me.LblTitCostoTotalStd.Text = "Total estándar"
        Me.LblTitCostoTotalStd.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.LblTitCostoTotalStd.ForeColor = System.Drawing.Color.DimGray
        '
        'LblCostoTotalStd
        '
        Me.LblCostoTotalStd.AutoSize = True
        Me.LblCostoTotalStd.Location = New System.Drawing.Point(360, 28)
        Me.LblCostoTotalStd.Text = "S/ 0.00"
        Me.LblCostoTotalStd.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblCostoTotalStd.ForeColor = System.Drawing.Color.DarkSlateGray
        '
        'LblTitCostoUnitStd
        '
        Me.LblTitCostoUnitStd.AutoSize = True
        Me.LblTitCostoUnitStd.Location = New System.Drawing.Point(510, 12)
        Me.LblTitCostoUnitStd.Text = "Unitario estándar"
        Me.LblTitCostoUnitStd.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.LblTitCostoUnitStd.ForeColor = System.Drawing.Color.DimGray
        '
        'LblCostoUnitStd
        '
        Me.LblCostoUnitStd.AutoSize = True
        Me.LblCostoUnitStd.Location = New System.Drawing.Point(510, 28)
        Me.LblCostoUnitStd.Text = "S/ 0.00000"
        Me.LblCostoUnitStd.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblCostoUnitStd.ForeColor = System.Drawing.Color.DarkSlateGray
        '
        'LblTitCostoPorcion
        '
        Me.LblTitCostoPorcion.AutoSize = True
        Me.LblTitCostoPorcion.Location = New System.Drawing.Point(720, 12)
        Me.LblTitCostoPorcion.Text = "Costo por porción"
        Me.LblTitCostoPorcion.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.LblTitCostoPorcion.ForeColor = System.Drawing.Color.DimGray
        '
        'LblCostoPorcion
        '
        Me.LblCostoPorcion.AutoSize = True
        Me.LblCostoPorcion.Location = New System.Drawing.Point(720, 28)
        Me.LblCostoPorcion.Text = "—"
        Me.LblCostoPorcion.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblCostoPorcion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(17, Byte), Integer))
        '
        'LblTitVariacion
        '
        Me.LblTitVariacion.AutoSize = True
        Me.LblTitVariacion.Location = New System.Drawing.Point(890, 12)
        Me.LblTitVariacion.Text = "Variación real vs std"
        Me.LblTitVariacion.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.LblTitVariacion.ForeColor = System.Drawing.Color.DimGray
        '
        'LblVariacion
        '
        Me.LblVariacion.AutoSize = True
        Me.LblVariacion.Location = New System.Drawing.Point(890, 28)
        Me.LblVariacion.Text = "—"
        Me.LblVariacion.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblVariacion.ForeColor = System.Drawing.Color.DimGray
        '
        'Receta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 570)
        Me.Controls.Add(Me.MGrid)
        Me.Controls.Add(Me.PnlFooter)
        Me.Controls.Add(Me.PnlHeader)
        Me.Controls.Add(Me.ToolStrip)
        Me.Name = "Receta"
        Me.Text = "Receta"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolStrip.ResumeLayout(False)
        Me.PnlHeader.ResumeLayout(False)
        Me.PnlHeader.PerformLayout()
        CType(Me.MGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlFooter.ResumeLayout(False)
        Me.PnlFooter.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnGuardar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCerrar As System.Windows.Forms.ToolStripButton
    Friend WithEvents PnlHeader As System.Windows.Forms.Panel
    Friend WithEvents LblProducto As System.Windows.Forms.Label
    Friend WithEvents TxtProductoBusq As System.Windows.Forms.TextBox
    Friend WithEvents LblDescripcion As System.Windows.Forms.Label
    Friend WithEvents TxtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents LblRendimiento As System.Windows.Forms.Label
    Friend WithEvents TxtRendimiento As System.Windows.Forms.TextBox
    Friend WithEvents CmbUnidad As System.Windows.Forms.ComboBox
    Friend WithEvents LblPorciones As System.Windows.Forms.Label
    Friend WithEvents TxtPorciones As System.Windows.Forms.TextBox
    Friend WithEvents TxtUnidadPorcion As System.Windows.Forms.TextBox
    Friend WithEvents LblEstado As System.Windows.Forms.Label
    Friend WithEvents CboEstado As System.Windows.Forms.ComboBox
    Friend WithEvents MGrid As System.Windows.Forms.DataGridView
    Friend WithEvents PnlFooter As System.Windows.Forms.Panel
    Friend WithEvents LblTitCostoTotalReal As System.Windows.Forms.Label
    Friend WithEvents LblCostoTotalReal As System.Windows.Forms.Label
    Friend WithEvents LblTitCostoUnitReal As System.Windows.Forms.Label
    Friend WithEvents LblCostoUnitReal As System.Windows.Forms.Label
    Friend WithEvents LblTitCostoTotalStd As System.Windows.Forms.Label
    Friend WithEvents LblCostoTotalStd As System.Windows.Forms.Label
    Friend WithEvents LblTitCostoUnitStd As System.Windows.Forms.Label
    Friend WithEvents LblCostoUnitStd As System.Windows.Forms.Label
    Friend WithEvents LblTitCostoPorcion As System.Windows.Forms.Label
    Friend WithEvents LblCostoPorcion As System.Windows.Forms.Label
    Friend WithEvents LblTitVariacion As System.Windows.Forms.Label
    Friend WithEvents LblVariacion As System.Windows.Forms.Label
End Class
