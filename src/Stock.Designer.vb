<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Stock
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Stock))
        Me.Dtalmacen = New Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem()
        Me.mnuinventa = New Qios.DevSuite.Components.QContextMenu(Me.components)
        Me.mnuEliminarVale = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem1 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuValorizarInventario = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.mnuKardexInventario = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnkardex = New System.Windows.Forms.ToolStripButton()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtDesc = New Qios.DevSuite.Components.QTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtId = New Qios.DevSuite.Components.QTextBox()
        Me.panSearch = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.DtAlm = New System.Windows.Forms.ComboBox()
        Me.ToolStrip.SuspendLayout()
        Me.panSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'Dtalmacen
        '
        CType(Me.Dtalmacen, Qios.DevSuite.Components.QCompositeMenuItem).ControlSize = New System.Drawing.Size(242, 26)
        Me.Dtalmacen.InputBox.Configuration.InputStyle = Qios.DevSuite.Components.QInputBoxStyle.DropDownList
        Me.Dtalmacen.InputBox.CueText = "Tipo de documento"
        Me.Dtalmacen.InputBox.Items.AddRange(New Object() {"", "Ingreso", "Salida"})
        Me.Dtalmacen.InputBox.Location = New System.Drawing.Point(10, 35)
        Me.Dtalmacen.InputBox.MaxLength = 50
        Me.Dtalmacen.InputBox.Name = ""
        Me.Dtalmacen.InputBox.Size = New System.Drawing.Size(242, 19)
        Me.Dtalmacen.InputBox.TabIndex = 0
        Me.Dtalmacen.InputBox.ToolTipText = ""
        '
        'mnuinventa
        '
        Me.mnuinventa.MenuItems.AddRange(New Qios.DevSuite.Components.QMenuItem() {Me.mnuEliminarVale, Me.QMenuItem1, Me.mnuValorizarInventario, Me.mnuKardexInventario})
        '
        'mnuEliminarVale
        '
        Me.mnuEliminarVale.Icon = CType(resources.GetObject("mnuEliminarVale.Icon"), System.Drawing.Icon)
        Me.mnuEliminarVale.Title = "Eliminar movimiento de inventario"
        '
        'QMenuItem1
        '
        Me.QMenuItem1.IsSeparator = True
        '
        'mnuValorizarInventario
        '
        Me.mnuValorizarInventario.Title = "Valorizar inventario"
        '
        'mnuKardexInventario
        '
        Me.mnuKardexInventario.Title = "Ver el kardex de este Artículo"
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBuscar, Me.ToolStripSeparator2, Me.btnExcel, Me.ToolStripSeparator1, Me.ToolStripButton1, Me.ToolStripSeparator3, Me.btnkardex})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1148, 27)
        Me.ToolStrip.TabIndex = 27
        Me.ToolStrip.Text = "ToolStrip"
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
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(24, 36)
        Me.btnExcel.Text = "📗 Excel"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(24, 36)
        Me.ToolStripButton1.Text = "💰 Valorización de inventario"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
        '
        'btnkardex
        '
        Me.btnkardex.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnkardex.Name = "btnkardex"
        Me.btnkardex.Size = New System.Drawing.Size(24, 36)
        Me.btnkardex.Text = "📋 Kardex de árticulo"
        '
        'LstDetalle
        '
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(53, 184)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(920, 345)
        Me.LstDetalle.TabIndex = 29
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 55)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(63, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Descripción"
        '
        'TxtDesc
        '
        Me.TxtDesc.Location = New System.Drawing.Point(97, 52)
        Me.TxtDesc.Name = "TxtDesc"
        Me.TxtDesc.Size = New System.Drawing.Size(337, 19)
        Me.TxtDesc.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 31)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Id de artículo"
        '
        'TxtId
        '
        Me.TxtId.Location = New System.Drawing.Point(97, 28)
        Me.TxtId.Name = "TxtId"
        Me.TxtId.Size = New System.Drawing.Size(337, 19)
        Me.TxtId.TabIndex = 1
        '
        'panSearch
        '
        Me.panSearch.Controls.Add(Me.Label10)
        Me.panSearch.Controls.Add(Me.DtAlm)
        Me.panSearch.Controls.Add(Me.TxtId)
        Me.panSearch.Controls.Add(Me.Label4)
        Me.panSearch.Controls.Add(Me.TxtDesc)
        Me.panSearch.Controls.Add(Me.Label6)
        Me.panSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSearch.Location = New System.Drawing.Point(0, 27)
        Me.panSearch.Name = "panSearch"
        Me.panSearch.Size = New System.Drawing.Size(1148, 77)
        Me.panSearch.TabIndex = 28
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 5)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 13)
        Me.Label10.TabIndex = 129
        Me.Label10.Text = "Almacén"
        '
        'DtAlm
        '
        Me.DtAlm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtAlm.FormattingEnabled = True
        Me.DtAlm.Location = New System.Drawing.Point(97, 2)
        Me.DtAlm.Margin = New System.Windows.Forms.Padding(4)
        Me.DtAlm.Name = "DtAlm"
        Me.DtAlm.Size = New System.Drawing.Size(337, 21)
        Me.DtAlm.TabIndex = 0
        '
        'Stock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1148, 660)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panSearch)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Stock"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Saldos de almacén"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.panSearch.ResumeLayout(False)
        Me.panSearch.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Dtalmacen As Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem
    Friend WithEvents mnuinventa As Qios.DevSuite.Components.QContextMenu
    Friend WithEvents mnuEliminarVale As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem1 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuValorizarInventario As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents mnuKardexInventario As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtDesc As Qios.DevSuite.Components.QTextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtId As Qios.DevSuite.Components.QTextBox
    Friend WithEvents panSearch As Panel
    Friend WithEvents Label10 As Label
    Friend WithEvents DtAlm As ComboBox
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents btnkardex As ToolStripButton
End Class
