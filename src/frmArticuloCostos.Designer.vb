<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmArticuloCostos
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form reemplaza el método Dispose para limpiar la lista de componentes.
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
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnActualizarStd = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnRecalcular = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnEditarInsumo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCerrar = New System.Windows.Forms.ToolStripButton()
        Me.PnlHeader = New System.Windows.Forms.Panel()
        Me.LblId = New System.Windows.Forms.Label()
        Me.LblDescripcion = New System.Windows.Forms.Label()
        Me.LblUM = New System.Windows.Forms.Label()
        Me.PnlCostos = New System.Windows.Forms.Panel()
        Me.LblTitCostoStd = New System.Windows.Forms.Label()
        Me.TxtCostoStd = New System.Windows.Forms.TextBox()
        Me.LblTitCostoReal = New System.Windows.Forms.Label()
        Me.TxtCostoReal = New System.Windows.Forms.TextBox()
        Me.LblTitVariacion = New System.Windows.Forms.Label()
        Me.LblVariacion = New System.Windows.Forms.Label()
        Me.LblFechaAct = New System.Windows.Forms.Label()
        Me.LblTitMotivo = New System.Windows.Forms.Label()
        Me.TxtMotivo = New System.Windows.Forms.TextBox()
        Me.SplitMain = New System.Windows.Forms.SplitContainer()
        Me.LblTitRecetas = New System.Windows.Forms.Label()
        Me.LstRecetas = New System.Windows.Forms.ListView()
        Me.LblRecetasInfo = New System.Windows.Forms.Label()
        Me.TxtResumen = New System.Windows.Forms.TextBox()
        Me.LblTitHistorial = New System.Windows.Forms.Label()
        Me.LstHistorial = New System.Windows.Forms.ListView()
        Me.ToolStrip.SuspendLayout()
        Me.PnlHeader.SuspendLayout()
        Me.PnlCostos.SuspendLayout()
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitMain.Panel1.SuspendLayout()
        Me.SplitMain.Panel2.SuspendLayout()
        Me.SplitMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnActualizarStd, Me.ToolStripSep1, Me.btnRecalcular, Me.ToolStripSep2, Me.btnEditarInsumo, Me.ToolStripSep3, Me.btnCerrar})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(820, 27)
        '
        'btnActualizarStd
        '
        Me.btnActualizarStd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnActualizarStd.Name = "btnActualizarStd"
        Me.btnActualizarStd.Size = New System.Drawing.Size(140, 24)
        Me.btnActualizarStd.Text = "💾 Actualizar estándar"
        Me.btnActualizarStd.ToolTipText = "Guarda el costo estándar y propaga a recetas"
        '
        'ToolStripSep1
        '
        Me.ToolStripSep1.Name = "ToolStripSep1"
        Me.ToolStripSep1.Size = New System.Drawing.Size(6, 27)
        '
        'btnRecalcular
        '
        Me.btnRecalcular.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnRecalcular.Name = "btnRecalcular"
        Me.btnRecalcular.Size = New System.Drawing.Size(90, 24)
        Me.btnRecalcular.Text = "🔄 Recalcular"
        Me.btnRecalcular.ToolTipText = "Re-propaga el costo real vigente a recetas"
        '
        'ToolStripSep2
        '
        Me.ToolStripSep2.Name = "ToolStripSep2"
        Me.ToolStripSep2.Size = New System.Drawing.Size(6, 27)
        '
        'btnEditarInsumo
        '
        Me.btnEditarInsumo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnEditarInsumo.Name = "btnEditarInsumo"
        Me.btnEditarInsumo.Size = New System.Drawing.Size(170, 24)
        Me.btnEditarInsumo.Text = "💰 Editar costo del insumo"
        Me.btnEditarInsumo.ToolTipText = "Abre la ventana de costos para el insumo seleccionado en la lista"
        '
        'ToolStripSep3
        '
        Me.ToolStripSep3.Name = "ToolStripSep3"
        Me.ToolStripSep3.Size = New System.Drawing.Size(6, 27)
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
        Me.PnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.PnlHeader.Controls.Add(Me.LblId)
        Me.PnlHeader.Controls.Add(Me.LblDescripcion)
        Me.PnlHeader.Controls.Add(Me.LblUM)
        Me.PnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlHeader.Location = New System.Drawing.Point(0, 27)
        Me.PnlHeader.Name = "PnlHeader"
        Me.PnlHeader.Padding = New System.Windows.Forms.Padding(16, 10, 16, 10)
        Me.PnlHeader.Size = New System.Drawing.Size(820, 70)
        '
        'LblId
        '
        Me.LblId.AutoSize = True
        Me.LblId.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblId.ForeColor = System.Drawing.Color.LightSkyBlue
        Me.LblId.Location = New System.Drawing.Point(20, 12)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(20, 15)
        Me.LblId.Text = "ID"
        '
        'LblDescripcion
        '
        Me.LblDescripcion.AutoSize = True
        Me.LblDescripcion.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.LblDescripcion.ForeColor = System.Drawing.Color.White
        Me.LblDescripcion.Location = New System.Drawing.Point(20, 28)
        Me.LblDescripcion.Name = "LblDescripcion"
        Me.LblDescripcion.Size = New System.Drawing.Size(85, 25)
        Me.LblDescripcion.Text = "Producto"
        '
        'LblUM
        '
        Me.LblUM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblUM.AutoSize = True
        Me.LblUM.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblUM.ForeColor = System.Drawing.Color.LightSkyBlue
        Me.LblUM.Location = New System.Drawing.Point(640, 28)
        Me.LblUM.Name = "LblUM"
        Me.LblUM.Size = New System.Drawing.Size(80, 15)
        Me.LblUM.Text = "Unidad base"
        '
        'PnlCostos
        '
        Me.PnlCostos.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.PnlCostos.Controls.Add(Me.LblTitCostoStd)
        Me.PnlCostos.Controls.Add(Me.TxtCostoStd)
        Me.PnlCostos.Controls.Add(Me.LblTitCostoReal)
        Me.PnlCostos.Controls.Add(Me.TxtCostoReal)
        Me.PnlCostos.Controls.Add(Me.LblTitVariacion)
        Me.PnlCostos.Controls.Add(Me.LblVariacion)
        Me.PnlCostos.Controls.Add(Me.LblFechaAct)
        Me.PnlCostos.Controls.Add(Me.LblTitMotivo)
        Me.PnlCostos.Controls.Add(Me.TxtMotivo)
        Me.PnlCostos.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlCostos.Location = New System.Drawing.Point(0, 97)
        Me.PnlCostos.Name = "PnlCostos"
        Me.PnlCostos.Padding = New System.Windows.Forms.Padding(16)
        Me.PnlCostos.Size = New System.Drawing.Size(820, 160)
        '
        'LblTitCostoStd
        '
        Me.LblTitCostoStd.AutoSize = True
        Me.LblTitCostoStd.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitCostoStd.Location = New System.Drawing.Point(20, 16)
        Me.LblTitCostoStd.Name = "LblTitCostoStd"
        Me.LblTitCostoStd.Size = New System.Drawing.Size(95, 15)
        Me.LblTitCostoStd.Text = "Costo estándar"
        '
        'TxtCostoStd
        '
        Me.TxtCostoStd.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.TxtCostoStd.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.TxtCostoStd.Location = New System.Drawing.Point(20, 34)
        Me.TxtCostoStd.Name = "TxtCostoStd"
        Me.TxtCostoStd.Size = New System.Drawing.Size(150, 32)
        Me.TxtCostoStd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LblTitCostoReal
        '
        Me.LblTitCostoReal.AutoSize = True
        Me.LblTitCostoReal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitCostoReal.Location = New System.Drawing.Point(190, 16)
        Me.LblTitCostoReal.Name = "LblTitCostoReal"
        Me.LblTitCostoReal.Size = New System.Drawing.Size(95, 15)
        Me.LblTitCostoReal.Text = "Costo real (vigente)"
        '
        'TxtCostoReal
        '
        Me.TxtCostoReal.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.TxtCostoReal.Location = New System.Drawing.Point(190, 34)
        Me.TxtCostoReal.Name = "TxtCostoReal"
        Me.TxtCostoReal.ReadOnly = True
        Me.TxtCostoReal.Size = New System.Drawing.Size(150, 32)
        Me.TxtCostoReal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LblTitVariacion
        '
        Me.LblTitVariacion.AutoSize = True
        Me.LblTitVariacion.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitVariacion.Location = New System.Drawing.Point(360, 16)
        Me.LblTitVariacion.Name = "LblTitVariacion"
        Me.LblTitVariacion.Size = New System.Drawing.Size(95, 15)
        Me.LblTitVariacion.Text = "Variación %"
        '
        'LblVariacion
        '
        Me.LblVariacion.AutoSize = True
        Me.LblVariacion.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LblVariacion.Location = New System.Drawing.Point(360, 33)
        Me.LblVariacion.Name = "LblVariacion"
        Me.LblVariacion.Size = New System.Drawing.Size(35, 30)
        Me.LblVariacion.Text = "—"
        '
        'LblFechaAct
        '
        Me.LblFechaAct.AutoSize = True
        Me.LblFechaAct.ForeColor = System.Drawing.Color.DimGray
        Me.LblFechaAct.Location = New System.Drawing.Point(20, 72)
        Me.LblFechaAct.Name = "LblFechaAct"
        Me.LblFechaAct.Size = New System.Drawing.Size(160, 15)
        Me.LblFechaAct.Text = "Sin actualizaciones previas"
        '
        'LblTitMotivo
        '
        Me.LblTitMotivo.AutoSize = True
        Me.LblTitMotivo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblTitMotivo.Location = New System.Drawing.Point(20, 95)
        Me.LblTitMotivo.Name = "LblTitMotivo"
        Me.LblTitMotivo.Size = New System.Drawing.Size(140, 15)
        Me.LblTitMotivo.Text = "Motivo del cambio (opcional)"
        '
        'TxtMotivo
        '
        Me.TxtMotivo.Location = New System.Drawing.Point(20, 115)
        Me.TxtMotivo.Name = "TxtMotivo"
        Me.TxtMotivo.Size = New System.Drawing.Size(450, 23)
        '
        'SplitMain
        '
        Me.SplitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitMain.Location = New System.Drawing.Point(0, 217)
        Me.SplitMain.Name = "SplitMain"
        Me.SplitMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitMain.Panel1
        '
        Dim pnlRecetas As Panel = New Panel()
        pnlRecetas.Dock = DockStyle.Right
        pnlRecetas.Width = 290
        pnlRecetas.BackColor = Color.FromArgb(245, 247, 250)
        pnlRecetas.Padding = New Padding(14)
        Me.LblTitRecetas.Dock = DockStyle.Top
        Me.LblTitRecetas.Height = 50
        Me.LblTitRecetas.AutoSize = False
        Me.LblTitRecetas.TextAlign = ContentAlignment.MiddleLeft
        Me.TxtResumen.Dock = DockStyle.Fill
        Me.TxtResumen.Multiline = True
        Me.TxtResumen.ReadOnly = True
        Me.TxtResumen.BorderStyle = BorderStyle.None
        Me.TxtResumen.BackColor = Color.FromArgb(245, 247, 250)
        Me.TxtResumen.Font = New System.Drawing.Font("Consolas", 9.5!)
        Me.TxtResumen.ForeColor = Color.FromArgb(20, 30, 50)
        Me.TxtResumen.ScrollBars = ScrollBars.Vertical
        Me.TxtResumen.TabStop = False
        pnlRecetas.Controls.Add(Me.TxtResumen)
        pnlRecetas.Controls.Add(Me.LblTitRecetas)
        '
        'LstRecetas
        '
        Me.LstRecetas.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'SplitMain.Panel1
        '
        Me.SplitMain.Panel1.Controls.Add(Me.LstRecetas)
        Me.SplitMain.Panel1.Controls.Add(pnlRecetas)

        '
        'SplitMain.Panel2
        '
        Dim pnlHist As Panel = New Panel()
        pnlHist.Dock = DockStyle.Top
        pnlHist.Height = 28
        pnlHist.BackColor = Color.FromArgb(245, 247, 250)
        pnlHist.Padding = New Padding(16, 6, 16, 0)
        Me.LblTitHistorial.Dock = DockStyle.Fill
        Me.LblTitHistorial.AutoSize = False
        pnlHist.Controls.Add(Me.LblTitHistorial)
        Me.LstHistorial.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'SplitMain.Panel2
        '
        Me.SplitMain.Panel2.Controls.Add(Me.LstHistorial)
        Me.SplitMain.Panel2.Controls.Add(pnlHist)

        Me.SplitMain.Size = New System.Drawing.Size(820, 360)
        Me.SplitMain.SplitterDistance = 220
        '
        'LblTitRecetas
        '
        Me.LblTitRecetas.AutoSize = True
        Me.LblTitRecetas.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitRecetas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.LblTitRecetas.Location = New System.Drawing.Point(16, 8)
        Me.LblTitRecetas.Name = "LblTitRecetas"
        Me.LblTitRecetas.Size = New System.Drawing.Size(150, 19)
        Me.LblTitRecetas.Text = "Recetas que lo usan"
        '
        'LstRecetas
        '
        Me.LstRecetas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstRecetas.FullRowSelect = True
        Me.LstRecetas.GridLines = True
        Me.LstRecetas.HideSelection = False
        Me.LstRecetas.Location = New System.Drawing.Point(0, 50)
        Me.LstRecetas.Name = "LstRecetas"
        Me.LstRecetas.Size = New System.Drawing.Size(820, 170)
        Me.LstRecetas.UseCompatibleStateImageBehavior = False
        Me.LstRecetas.View = System.Windows.Forms.View.Details
        '
        'LblRecetasInfo
        '
        Me.LblRecetasInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblRecetasInfo.ForeColor = System.Drawing.Color.DimGray
        Me.LblRecetasInfo.Location = New System.Drawing.Point(0, 30)
        Me.LblRecetasInfo.Name = "LblRecetasInfo"
        Me.LblRecetasInfo.Padding = New System.Windows.Forms.Padding(16, 4, 16, 4)
        Me.LblRecetasInfo.Size = New System.Drawing.Size(820, 20)
        Me.LblRecetasInfo.Text = "—"
        '
        'LblTitHistorial
        '
        Me.LblTitHistorial.AutoSize = True
        Me.LblTitHistorial.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitHistorial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.LblTitHistorial.Location = New System.Drawing.Point(16, 8)
        Me.LblTitHistorial.Name = "LblTitHistorial"
        Me.LblTitHistorial.Size = New System.Drawing.Size(220, 19)
        Me.LblTitHistorial.Text = "Historial de cambios de costo estándar"
        '
        'LstHistorial
        '
        Me.LstHistorial.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstHistorial.FullRowSelect = True
        Me.LstHistorial.GridLines = True
        Me.LstHistorial.HideSelection = False
        Me.LstHistorial.Location = New System.Drawing.Point(0, 35)
        Me.LstHistorial.Name = "LstHistorial"
        Me.LstHistorial.Size = New System.Drawing.Size(820, 100)
        Me.LstHistorial.UseCompatibleStateImageBehavior = False
        Me.LstHistorial.View = System.Windows.Forms.View.Details
        '
        'frmArticuloCostos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(820, 600)
        Me.Controls.Add(Me.SplitMain)
        Me.Controls.Add(Me.PnlCostos)
        Me.Controls.Add(Me.PnlHeader)
        Me.Controls.Add(Me.ToolStrip)
        Me.Name = "frmArticuloCostos"
        Me.Text = "Gestión de costos del insumo"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.PnlHeader.ResumeLayout(False)
        Me.PnlHeader.PerformLayout()
        Me.PnlCostos.ResumeLayout(False)
        Me.PnlCostos.PerformLayout()
        Me.SplitMain.Panel1.ResumeLayout(False)
        Me.SplitMain.Panel2.ResumeLayout(False)
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PnlHeader As Panel
    Friend WithEvents LblId As Label
    Friend WithEvents LblDescripcion As Label
    Friend WithEvents LblUM As Label
    Friend WithEvents PnlCostos As Panel
    Friend WithEvents LblTitCostoStd As Label
    Friend WithEvents TxtCostoStd As TextBox
    Friend WithEvents LblTitCostoReal As Label
    Friend WithEvents TxtCostoReal As TextBox
    Friend WithEvents LblTitVariacion As Label
    Friend WithEvents LblVariacion As Label
    Friend WithEvents LblFechaAct As Label
    Friend WithEvents LblTitMotivo As Label
    Friend WithEvents TxtMotivo As TextBox
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnActualizarStd As ToolStripButton
    Friend WithEvents ToolStripSep1 As ToolStripSeparator
    Friend WithEvents btnRecalcular As ToolStripButton
    Friend WithEvents ToolStripSep2 As ToolStripSeparator
    Friend WithEvents btnEditarInsumo As ToolStripButton
    Friend WithEvents ToolStripSep3 As ToolStripSeparator
    Friend WithEvents btnCerrar As ToolStripButton
    Friend WithEvents SplitMain As SplitContainer
    Friend WithEvents LblTitRecetas As Label
    Friend WithEvents LstRecetas As ListView
    Friend WithEvents LblRecetasInfo As Label
    Friend WithEvents TxtResumen As TextBox
    Friend WithEvents LblTitHistorial As Label
    Friend WithEvents LstHistorial As ListView

End Class
