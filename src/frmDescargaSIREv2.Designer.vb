<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDescargaSIREv2
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ilIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnDescargar = New System.Windows.Forms.ToolStripButton()
        Me.btnVerGrilla = New System.Windows.Forms.ToolStripButton()
        Me.btnDescargarXmlCdr = New System.Windows.Forms.ToolStripButton()
        Me.btnExportarExcel = New System.Windows.Forms.ToolStripButton()
        Me.btnAbrirCarpeta = New System.Windows.Forms.ToolStripButton()
        Me.panTool = New System.Windows.Forms.Panel()
        Me.progressBar = New System.Windows.Forms.ProgressBar()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.cmbPeriodo = New System.Windows.Forms.ComboBox()
        Me.lblTipos = New System.Windows.Forms.Label()
        Me.txtTiposPermitidos = New System.Windows.Forms.TextBox()
        Me.lblPeriodo = New System.Windows.Forms.Label()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabLog = New System.Windows.Forms.TabPage()
        Me.txtLog = New System.Windows.Forms.RichTextBox()
        Me.tabGrilla = New System.Windows.Forms.TabPage()
        Me.sgPropuesta = New SourceGrid.Grid()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.lblResultado = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.panTool.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabLog.SuspendLayout()
        Me.tabGrilla.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'ilIconos
        '
        Me.ilIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnDescargar, Me.btnVerGrilla, Me.btnDescargarXmlCdr, Me.btnExportarExcel, Me.btnAbrirCarpeta})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(984, 25)
        Me.ToolStrip1.TabIndex = 0
        '
        'btnDescargar
        '
        Me.btnDescargar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDescargar.Name = "btnDescargar"
        Me.btnDescargar.Size = New System.Drawing.Size(73, 22)
        Me.btnDescargar.Text = "⬇️ Descargar"
        '
        'btnVerGrilla
        '
        Me.btnVerGrilla.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnVerGrilla.Name = "btnVerGrilla"
        Me.btnVerGrilla.Size = New System.Drawing.Size(97, 22)
        Me.btnVerGrilla.Text = "👁️ Ver Resultado"
        '
        'btnDescargarXmlCdr
        '
        Me.btnDescargarXmlCdr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDescargarXmlCdr.Name = "btnDescargarXmlCdr"
        Me.btnDescargarXmlCdr.Size = New System.Drawing.Size(133, 22)
        Me.btnDescargarXmlCdr.Text = "📥 Descargar XML/CDR"
        Me.btnDescargarXmlCdr.ToolTipText = "Descarga y procesa el XML y CDR de los documentos seleccionados"
        '
        'btnExportarExcel
        '
        Me.btnExportarExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExportarExcel.Name = "btnExportarExcel"
        Me.btnExportarExcel.Size = New System.Drawing.Size(52, 22)
        Me.btnExportarExcel.Text = "📗 Excel"
        '
        'btnAbrirCarpeta
        '
        Me.btnAbrirCarpeta.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAbrirCarpeta.Name = "btnAbrirCarpeta"
        Me.btnAbrirCarpeta.Size = New System.Drawing.Size(96, 22)
        Me.btnAbrirCarpeta.Text = "📁 Abrir Carpeta"
        '
        'panTool
        '
        Me.panTool.Controls.Add(Me.progressBar)
        Me.panTool.Controls.Add(Me.lblEstado)
        Me.panTool.Controls.Add(Me.cmbPeriodo)
        Me.panTool.Controls.Add(Me.lblPeriodo)
        Me.panTool.Controls.Add(Me.lblTipos)
        Me.panTool.Controls.Add(Me.txtTiposPermitidos)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 25)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(984, 36)
        Me.panTool.TabIndex = 1
        '
        'progressBar
        '
        Me.progressBar.Location = New System.Drawing.Point(215, 7)
        Me.progressBar.Name = "progressBar"
        Me.progressBar.Size = New System.Drawing.Size(200, 20)
        Me.progressBar.TabIndex = 1
        Me.progressBar.Visible = False
        '
        'lblEstado
        '
        Me.lblEstado.AutoSize = True
        Me.lblEstado.Location = New System.Drawing.Point(165, 10)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(43, 13)
        Me.lblEstado.TabIndex = 2
        Me.lblEstado.Text = "Estado:"
        '
        'cmbPeriodo
        '
        Me.cmbPeriodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodo.Location = New System.Drawing.Point(55, 7)
        Me.cmbPeriodo.Name = "cmbPeriodo"
        Me.cmbPeriodo.Size = New System.Drawing.Size(100, 21)
        Me.cmbPeriodo.TabIndex = 0
        '
        'lblPeriodo
        '
        Me.lblPeriodo.AutoSize = True
        Me.lblPeriodo.Location = New System.Drawing.Point(6, 10)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(48, 13)
        Me.lblPeriodo.TabIndex = 3
        Me.lblPeriodo.Text = "Período:"
        '
        'lblTipos
        '
        Me.lblTipos.AutoSize = True
        Me.lblTipos.Location = New System.Drawing.Point(430, 10)
        Me.lblTipos.Name = "lblTipos"
        Me.lblTipos.Size = New System.Drawing.Size(70, 13)
        Me.lblTipos.Text = "Tipos XML/CDR:"
        Me.lblTipos.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold)
        '
        'txtTiposPermitidos
        '
        Me.txtTiposPermitidos.Location = New System.Drawing.Point(525, 7)
        Me.txtTiposPermitidos.Name = "txtTiposPermitidos"
        Me.txtTiposPermitidos.Size = New System.Drawing.Size(150, 21)
        Me.txtTiposPermitidos.Text = "01,03,07,08"
        Me.txtTiposPermitidos.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabLog)
        Me.tabMain.Controls.Add(Me.tabGrilla)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Location = New System.Drawing.Point(0, 61)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(984, 490)
        Me.tabMain.TabIndex = 2
        '
        'tabLog
        '
        Me.tabLog.Controls.Add(Me.txtLog)
        Me.tabLog.Location = New System.Drawing.Point(4, 22)
        Me.tabLog.Name = "tabLog"
        Me.tabLog.Size = New System.Drawing.Size(976, 464)
        Me.tabLog.TabIndex = 0
        Me.tabLog.Text = "Log"
        '
        'txtLog
        '
        Me.txtLog.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLog.Font = New System.Drawing.Font("Consolas", 8.25!)
        Me.txtLog.ForeColor = System.Drawing.Color.FromArgb(30, 30, 30)
        Me.txtLog.Location = New System.Drawing.Point(0, 0)
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.Size = New System.Drawing.Size(976, 464)
        Me.txtLog.TabIndex = 0
        Me.txtLog.Text = ""
        '
        'tabGrilla
        '
        Me.tabGrilla.Controls.Add(Me.sgPropuesta)
        Me.tabGrilla.Location = New System.Drawing.Point(4, 22)
        Me.tabGrilla.Name = "tabGrilla"
        Me.tabGrilla.Size = New System.Drawing.Size(976, 464)
        Me.tabGrilla.TabIndex = 1
        Me.tabGrilla.Text = "Propuesta"
        '
        'sgPropuesta
        '
        Me.sgPropuesta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sgPropuesta.EnableSort = True
        Me.sgPropuesta.Location = New System.Drawing.Point(0, 0)
        Me.sgPropuesta.Name = "sgPropuesta"
        Me.sgPropuesta.OptimizeMode = SourceGrid.CellOptimizeMode.ForColumns
        Me.sgPropuesta.SelectionMode = SourceGrid.GridSelectionMode.Row
        Me.sgPropuesta.Size = New System.Drawing.Size(976, 464)
        Me.sgPropuesta.TabIndex = 0
        Me.sgPropuesta.TabStop = True
        Me.sgPropuesta.ToolTipText = ""
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.lblResultado)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 551)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(984, 22)
        Me.pnlBottom.TabIndex = 3
        '
        'lblResultado
        '
        Me.lblResultado.AutoSize = True
        Me.lblResultado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblResultado.Location = New System.Drawing.Point(0, 0)
        Me.lblResultado.Name = "lblResultado"
        Me.lblResultado.Size = New System.Drawing.Size(0, 13)
        Me.lblResultado.TabIndex = 0
        '
        'frmDescargaSIREv2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 573)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmDescargaSIREv2"
        Me.Text = "Descarga SIRE - Propuesta de Compras"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.panTool.ResumeLayout(False)
        Me.panTool.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.tabLog.ResumeLayout(False)
        Me.tabGrilla.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlBottom.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ilIconos As System.Windows.Forms.ImageList
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnDescargar As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnVerGrilla As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDescargarXmlCdr As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExportarExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAbrirCarpeta As System.Windows.Forms.ToolStripButton
    Friend WithEvents panTool As System.Windows.Forms.Panel
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents cmbPeriodo As System.Windows.Forms.ComboBox
    Friend WithEvents lblTipos As System.Windows.Forms.Label
    Friend WithEvents txtTiposPermitidos As System.Windows.Forms.TextBox
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents progressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabLog As System.Windows.Forms.TabPage
    Friend WithEvents txtLog As System.Windows.Forms.RichTextBox
    Friend WithEvents tabGrilla As System.Windows.Forms.TabPage
    Friend WithEvents sgPropuesta As SourceGrid.Grid
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents lblResultado As System.Windows.Forms.Label
End Class
