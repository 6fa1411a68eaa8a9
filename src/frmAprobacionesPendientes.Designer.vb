<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmAprobacionesPendientes
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.tsAcciones = New System.Windows.Forms.ToolStrip()
        Me.tsbRefrescar = New System.Windows.Forms.ToolStripButton()
        Me.tsSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbAprobar = New System.Windows.Forms.ToolStripButton()
        Me.tsbRechazar = New System.Windows.Forms.ToolStripButton()
        Me.tsSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbVerDetalles = New System.Windows.Forms.ToolStripButton()
        Me.tsLblContador = New System.Windows.Forms.ToolStripLabel()
        Me.dgvAprobaciones = New SourceGrid.Grid()
        Me.chkAutoRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.pnlTop.SuspendLayout()
        Me.tsAcciones.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.lblTitulo)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Padding = New System.Windows.Forms.Padding(16, 10, 16, 8)
        Me.pnlTop.Size = New System.Drawing.Size(1200, 48)
        Me.pnlTop.TabIndex = 0
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblTitulo.Location = New System.Drawing.Point(16, 10)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(234, 21)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "APROBACIONES PENDIENTES"
        '
        'tsAcciones
        '
        Me.tsAcciones.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsAcciones.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsAcciones.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbRefrescar, Me.tsSep1, Me.tsbAprobar, Me.tsbRechazar, Me.tsSep2, Me.tsbVerDetalles, Me.tsLblContador})
        Me.tsAcciones.Location = New System.Drawing.Point(0, 48)
        Me.tsAcciones.Name = "tsAcciones"
        Me.tsAcciones.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.tsAcciones.Size = New System.Drawing.Size(1200, 31)
        Me.tsAcciones.TabIndex = 1
        '
        'tsbRefrescar
        '
        Me.tsbRefrescar.Name = "tsbRefrescar"
        Me.tsbRefrescar.Size = New System.Drawing.Size(63, 36)
        Me.tsbRefrescar.Text = "🔄 Actualizar"
        Me.tsbRefrescar.ToolTipText = "Actualizar lista (F5)"
        '
        'tsSep1
        '
        Me.tsSep1.Name = "tsSep1"
        Me.tsSep1.Size = New System.Drawing.Size(6, 23)
        '
        'tsbAprobar
        '
        Me.tsbAprobar.Name = "tsbAprobar"
        Me.tsbAprobar.Size = New System.Drawing.Size(54, 36)
        Me.tsbAprobar.Text = "✔ Aprobar"
        Me.tsbAprobar.ToolTipText = "Aprobar elemento seleccionado (Ctrl+A)"
        '
        'tsbRechazar
        '
        Me.tsbRechazar.Name = "tsbRechazar"
        Me.tsbRechazar.Size = New System.Drawing.Size(58, 36)
        Me.tsbRechazar.Text = "❌ Rechazar"
        Me.tsbRechazar.ToolTipText = "Rechazar elemento seleccionado (Ctrl+R)"
        '
        'tsSep2
        '
        Me.tsSep2.Name = "tsSep2"
        Me.tsSep2.Size = New System.Drawing.Size(6, 23)
        '
        'tsbVerDetalles
        '
        Me.tsbVerDetalles.Name = "tsbVerDetalles"
        Me.tsbVerDetalles.Size = New System.Drawing.Size(52, 36)
        Me.tsbVerDetalles.Text = "👁 Detalles"
        Me.tsbVerDetalles.ToolTipText = "Ver detalles completos (Ctrl+D)"
        '
        'tsLblContador
        '
        Me.tsLblContador.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsLblContador.Margin = New System.Windows.Forms.Padding(0, 1, 12, 2)
        Me.tsLblContador.Name = "tsLblContador"
        Me.tsLblContador.Size = New System.Drawing.Size(112, 20)
        Me.tsLblContador.Text = "Total pendientes: 0"
        '
        'dgvAprobaciones
        '
        Me.dgvAprobaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvAprobaciones.EnableSort = True
        Me.dgvAprobaciones.Location = New System.Drawing.Point(0, 79)
        Me.dgvAprobaciones.Name = "dgvAprobaciones"
        Me.dgvAprobaciones.OptimizeMode = SourceGrid.CellOptimizeMode.[ForColumns]
        Me.dgvAprobaciones.SelectionMode = SourceGrid.GridSelectionMode.Row
        Me.dgvAprobaciones.Size = New System.Drawing.Size(1200, 521)
        Me.dgvAprobaciones.TabIndex = 2
        Me.dgvAprobaciones.TabStop = True
        Me.dgvAprobaciones.ToolTipText = ""
        '
        'frmAprobacionesPendientes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1200, 600)
        Me.Controls.Add(Me.dgvAprobaciones)
        Me.Controls.Add(Me.tsAcciones)
        Me.Controls.Add(Me.pnlTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmAprobacionesPendientes"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Aprobaciones Pendientes"
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        Me.tsAcciones.ResumeLayout(False)
        Me.tsAcciones.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pnlTop As Panel
    Friend WithEvents lblTitulo As Label
    Friend WithEvents dgvAprobaciones As SourceGrid.Grid
    Friend WithEvents chkAutoRefresh As Timer
    Friend WithEvents tsAcciones As ToolStrip
    Friend WithEvents tsbRefrescar As ToolStripButton
    Friend WithEvents tsSep1 As ToolStripSeparator
    Friend WithEvents tsbAprobar As ToolStripButton
    Friend WithEvents tsbRechazar As ToolStripButton
    Friend WithEvents tsSep2 As ToolStripSeparator
    Friend WithEvents tsbVerDetalles As ToolStripButton
    Friend WithEvents tsLblContador As ToolStripLabel
End Class
