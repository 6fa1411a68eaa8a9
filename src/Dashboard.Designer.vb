<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dashboard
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dashboard))
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.PanelHeader = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblInventarioDescripcion = New System.Windows.Forms.Label()
        Me.LblInventarioTitle = New System.Windows.Forms.Label()
        Me.LblInventarioMonto = New System.Windows.Forms.Label()
        Me.PictureInventario = New System.Windows.Forms.PictureBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.PanelCompras = New System.Windows.Forms.Panel()
        Me.LblComprasDescripcion = New System.Windows.Forms.Label()
        Me.LblComprasTitle = New System.Windows.Forms.Label()
        Me.LblComprasMonto = New System.Windows.Forms.Label()
        Me.PictureCompras = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PanelVentas = New System.Windows.Forms.Panel()
        Me.LblVentasDescripcion = New System.Windows.Forms.Label()
        Me.LblVentasTitle = New System.Windows.Forms.Label()
        Me.LblventasMonto = New System.Windows.Forms.Label()
        Me.PictureVentas = New System.Windows.Forms.PictureBox()
        Me.PanelVentasLateral = New System.Windows.Forms.Panel()
        Me.PanelVentaspormes = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Ch = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.PanelHeader.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureInventario, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCompras.SuspendLayout()
        CType(Me.PictureCompras, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelVentas.SuspendLayout()
        CType(Me.PictureVentas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelVentaspormes.SuspendLayout()
        CType(Me.Ch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelHeader
        '
        Me.PanelHeader.Controls.Add(Me.Panel1)
        Me.PanelHeader.Controls.Add(Me.PanelCompras)
        Me.PanelHeader.Controls.Add(Me.PanelVentas)
        Me.PanelHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHeader.Location = New System.Drawing.Point(0, 0)
        Me.PanelHeader.Name = "PanelHeader"
        Me.PanelHeader.Size = New System.Drawing.Size(1141, 115)
        Me.PanelHeader.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LblInventarioDescripcion)
        Me.Panel1.Controls.Add(Me.LblInventarioTitle)
        Me.Panel1.Controls.Add(Me.LblInventarioMonto)
        Me.Panel1.Controls.Add(Me.PictureInventario)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(640, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(320, 115)
        Me.Panel1.TabIndex = 11
        '
        'LblInventarioDescripcion
        '
        Me.LblInventarioDescripcion.AutoSize = True
        Me.LblInventarioDescripcion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblInventarioDescripcion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(104, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(56, Byte), Integer))
        Me.LblInventarioDescripcion.Location = New System.Drawing.Point(62, 24)
        Me.LblInventarioDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblInventarioDescripcion.Name = "LblInventarioDescripcion"
        Me.LblInventarioDescripcion.Size = New System.Drawing.Size(193, 17)
        Me.LblInventarioDescripcion.TabIndex = 17
        Me.LblInventarioDescripcion.Text = "Valor de inventario a la fecha"
        '
        'LblInventarioTitle
        '
        Me.LblInventarioTitle.AutoSize = True
        Me.LblInventarioTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblInventarioTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(104, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(56, Byte), Integer))
        Me.LblInventarioTitle.Location = New System.Drawing.Point(62, 5)
        Me.LblInventarioTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblInventarioTitle.Name = "LblInventarioTitle"
        Me.LblInventarioTitle.Size = New System.Drawing.Size(119, 20)
        Me.LblInventarioTitle.TabIndex = 16
        Me.LblInventarioTitle.Text = "INVENTARIO"
        '
        'LblInventarioMonto
        '
        Me.LblInventarioMonto.BackColor = System.Drawing.Color.Transparent
        Me.LblInventarioMonto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblInventarioMonto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer))
        Me.LblInventarioMonto.Location = New System.Drawing.Point(66, 39)
        Me.LblInventarioMonto.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblInventarioMonto.Name = "LblInventarioMonto"
        Me.LblInventarioMonto.Size = New System.Drawing.Size(249, 37)
        Me.LblInventarioMonto.TabIndex = 14
        Me.LblInventarioMonto.Text = "S/ 1,000,000.00"
        Me.LblInventarioMonto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureInventario
        '
        Me.PictureInventario.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureInventario.Image = CType(resources.GetObject("PictureInventario.Image"), System.Drawing.Image)
        Me.PictureInventario.Location = New System.Drawing.Point(9, 2)
        Me.PictureInventario.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureInventario.Name = "PictureInventario"
        Me.PictureInventario.Size = New System.Drawing.Size(49, 74)
        Me.PictureInventario.TabIndex = 15
        Me.PictureInventario.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(104, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(56, Byte), Integer))
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(7, 115)
        Me.Panel3.TabIndex = 5
        '
        'PanelCompras
        '
        Me.PanelCompras.Controls.Add(Me.LblComprasDescripcion)
        Me.PanelCompras.Controls.Add(Me.LblComprasTitle)
        Me.PanelCompras.Controls.Add(Me.LblComprasMonto)
        Me.PanelCompras.Controls.Add(Me.PictureCompras)
        Me.PanelCompras.Controls.Add(Me.Panel2)
        Me.PanelCompras.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelCompras.Location = New System.Drawing.Point(320, 0)
        Me.PanelCompras.Margin = New System.Windows.Forms.Padding(4)
        Me.PanelCompras.Name = "PanelCompras"
        Me.PanelCompras.Size = New System.Drawing.Size(320, 115)
        Me.PanelCompras.TabIndex = 10
        '
        'LblComprasDescripcion
        '
        Me.LblComprasDescripcion.AutoSize = True
        Me.LblComprasDescripcion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblComprasDescripcion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.LblComprasDescripcion.Location = New System.Drawing.Point(62, 24)
        Me.LblComprasDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblComprasDescripcion.Name = "LblComprasDescripcion"
        Me.LblComprasDescripcion.Size = New System.Drawing.Size(209, 17)
        Me.LblComprasDescripcion.TabIndex = 17
        Me.LblComprasDescripcion.Text = "Compras acumuladas en el mes"
        '
        'LblComprasTitle
        '
        Me.LblComprasTitle.AutoSize = True
        Me.LblComprasTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblComprasTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.LblComprasTitle.Location = New System.Drawing.Point(62, 5)
        Me.LblComprasTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblComprasTitle.Name = "LblComprasTitle"
        Me.LblComprasTitle.Size = New System.Drawing.Size(100, 20)
        Me.LblComprasTitle.TabIndex = 16
        Me.LblComprasTitle.Text = "COMPRAS"
        '
        'LblComprasMonto
        '
        Me.LblComprasMonto.BackColor = System.Drawing.Color.Transparent
        Me.LblComprasMonto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblComprasMonto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer))
        Me.LblComprasMonto.Location = New System.Drawing.Point(66, 39)
        Me.LblComprasMonto.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblComprasMonto.Name = "LblComprasMonto"
        Me.LblComprasMonto.Size = New System.Drawing.Size(249, 37)
        Me.LblComprasMonto.TabIndex = 14
        Me.LblComprasMonto.Text = "S/ 1,000,000.00"
        Me.LblComprasMonto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureCompras
        '
        Me.PictureCompras.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureCompras.Image = CType(resources.GetObject("PictureCompras.Image"), System.Drawing.Image)
        Me.PictureCompras.Location = New System.Drawing.Point(9, 2)
        Me.PictureCompras.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureCompras.Name = "PictureCompras"
        Me.PictureCompras.Size = New System.Drawing.Size(49, 74)
        Me.PictureCompras.TabIndex = 15
        Me.PictureCompras.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(7, 115)
        Me.Panel2.TabIndex = 5
        '
        'PanelVentas
        '
        Me.PanelVentas.Controls.Add(Me.LblVentasDescripcion)
        Me.PanelVentas.Controls.Add(Me.LblVentasTitle)
        Me.PanelVentas.Controls.Add(Me.LblventasMonto)
        Me.PanelVentas.Controls.Add(Me.PictureVentas)
        Me.PanelVentas.Controls.Add(Me.PanelVentasLateral)
        Me.PanelVentas.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelVentas.Location = New System.Drawing.Point(0, 0)
        Me.PanelVentas.Margin = New System.Windows.Forms.Padding(4)
        Me.PanelVentas.Name = "PanelVentas"
        Me.PanelVentas.Size = New System.Drawing.Size(320, 115)
        Me.PanelVentas.TabIndex = 9
        '
        'LblVentasDescripcion
        '
        Me.LblVentasDescripcion.AutoSize = True
        Me.LblVentasDescripcion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblVentasDescripcion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(209, Byte), Integer))
        Me.LblVentasDescripcion.Location = New System.Drawing.Point(62, 24)
        Me.LblVentasDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblVentasDescripcion.Name = "LblVentasDescripcion"
        Me.LblVentasDescripcion.Size = New System.Drawing.Size(197, 17)
        Me.LblVentasDescripcion.TabIndex = 17
        Me.LblVentasDescripcion.Text = "Ventas acumuladas en el mes"
        '
        'LblVentasTitle
        '
        Me.LblVentasTitle.AutoSize = True
        Me.LblVentasTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblVentasTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(209, Byte), Integer))
        Me.LblVentasTitle.Location = New System.Drawing.Point(62, 5)
        Me.LblVentasTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblVentasTitle.Name = "LblVentasTitle"
        Me.LblVentasTitle.Size = New System.Drawing.Size(81, 20)
        Me.LblVentasTitle.TabIndex = 16
        Me.LblVentasTitle.Text = "VENTAS"
        '
        'LblventasMonto
        '
        Me.LblventasMonto.BackColor = System.Drawing.Color.Transparent
        Me.LblventasMonto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblventasMonto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer))
        Me.LblventasMonto.Location = New System.Drawing.Point(66, 39)
        Me.LblventasMonto.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblventasMonto.Name = "LblventasMonto"
        Me.LblventasMonto.Size = New System.Drawing.Size(249, 37)
        Me.LblventasMonto.TabIndex = 14
        Me.LblventasMonto.Text = "S/ 1,000,000.00"
        Me.LblventasMonto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureVentas
        '
        Me.PictureVentas.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureVentas.Image = CType(resources.GetObject("PictureVentas.Image"), System.Drawing.Image)
        Me.PictureVentas.Location = New System.Drawing.Point(9, 2)
        Me.PictureVentas.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureVentas.Name = "PictureVentas"
        Me.PictureVentas.Size = New System.Drawing.Size(49, 74)
        Me.PictureVentas.TabIndex = 15
        Me.PictureVentas.TabStop = False
        '
        'PanelVentasLateral
        '
        Me.PanelVentasLateral.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(209, Byte), Integer))
        Me.PanelVentasLateral.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelVentasLateral.Location = New System.Drawing.Point(0, 0)
        Me.PanelVentasLateral.Margin = New System.Windows.Forms.Padding(4)
        Me.PanelVentasLateral.Name = "PanelVentasLateral"
        Me.PanelVentasLateral.Size = New System.Drawing.Size(7, 115)
        Me.PanelVentasLateral.TabIndex = 5
        '
        'PanelVentaspormes
        '
        Me.PanelVentaspormes.Controls.Add(Me.Panel4)
        Me.PanelVentaspormes.Controls.Add(Me.Ch)
        Me.PanelVentaspormes.Location = New System.Drawing.Point(0, 121)
        Me.PanelVentaspormes.Name = "PanelVentaspormes"
        Me.PanelVentaspormes.Size = New System.Drawing.Size(960, 491)
        Me.PanelVentaspormes.TabIndex = 1
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(209, Byte), Integer))
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(960, 44)
        Me.Panel4.TabIndex = 6
        '
        'Ch
        '
        ChartArea1.Name = "ChartArea1"
        Me.Ch.ChartAreas.Add(ChartArea1)
        Legend1.Name = "Legend1"
        Me.Ch.Legends.Add(Legend1)
        Me.Ch.Location = New System.Drawing.Point(7, 51)
        Me.Ch.Name = "Ch"
        Series1.ChartArea = "ChartArea1"
        Series1.Legend = "Legend1"
        Series1.Name = "Series1"
        Me.Ch.Series.Add(Series1)
        Me.Ch.Size = New System.Drawing.Size(933, 450)
        Me.Ch.TabIndex = 0
        Me.Ch.Text = "Chart1"
        '
        'Dashboard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1141, 736)
        Me.Controls.Add(Me.PanelVentaspormes)
        Me.Controls.Add(Me.PanelHeader)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Dashboard"
        Me.Text = "Dashboard"
        Me.PanelHeader.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureInventario, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCompras.ResumeLayout(False)
        Me.PanelCompras.PerformLayout()
        CType(Me.PictureCompras, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelVentas.ResumeLayout(False)
        Me.PanelVentas.PerformLayout()
        CType(Me.PictureVentas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelVentaspormes.ResumeLayout(False)
        CType(Me.Ch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelHeader As Panel
    Friend WithEvents PanelVentas As Panel
    Friend WithEvents LblventasMonto As Label
    Friend WithEvents PictureVentas As PictureBox
    Friend WithEvents PanelVentasLateral As Panel
    Friend WithEvents LblVentasDescripcion As Label
    Friend WithEvents LblVentasTitle As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LblInventarioDescripcion As Label
    Friend WithEvents LblInventarioTitle As Label
    Friend WithEvents LblInventarioMonto As Label
    Friend WithEvents PictureInventario As PictureBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents PanelCompras As Panel
    Friend WithEvents LblComprasDescripcion As Label
    Friend WithEvents LblComprasTitle As Label
    Friend WithEvents LblComprasMonto As Label
    Friend WithEvents PictureCompras As PictureBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents PanelVentaspormes As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Ch As System.Windows.Forms.DataVisualization.Charting.Chart
End Class
