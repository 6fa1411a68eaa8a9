<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDescargaRVIE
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
        Me.tsBarra = New System.Windows.Forms.ToolStrip()
        Me.lblPeriodoCap = New System.Windows.Forms.ToolStripLabel()
        Me.txtPeriodo = New System.Windows.Forms.ToolStripTextBox()
        Me.btnDescargar = New System.Windows.Forms.ToolStripButton()
        Me.btnConciliar = New System.Windows.Forms.ToolStripButton()
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAbrirCarpeta = New System.Windows.Forms.ToolStripButton()
        Me.btnExportarExcel = New System.Windows.Forms.ToolStripButton()
        Me.splitPrincipal = New System.Windows.Forms.SplitContainer()
        Me.dgvConciliacion = New System.Windows.Forms.DataGridView()
        Me.pnlNota = New System.Windows.Forms.Panel()
        Me.lblMotivoSel = New System.Windows.Forms.Label()
        Me.cboEstadoNota = New System.Windows.Forms.ComboBox()
        Me.txtObservacion = New System.Windows.Forms.TextBox()
        Me.btnGuardarNota = New System.Windows.Forms.Button()
        Me.pnlResumen = New System.Windows.Forms.FlowLayoutPanel()
        Me.txtLog = New System.Windows.Forms.RichTextBox()
        Me.tsBarra.SuspendLayout()
        CType(Me.splitPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitPrincipal.Panel1.SuspendLayout()
        Me.splitPrincipal.Panel2.SuspendLayout()
        Me.splitPrincipal.SuspendLayout()
        CType(Me.dgvConciliacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tsBarra
        '
        Me.tsBarra.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblPeriodoCap, Me.txtPeriodo, Me.btnDescargar, Me.btnConciliar, Me.sep1, Me.btnAbrirCarpeta, Me.btnExportarExcel})
        Me.tsBarra.Location = New System.Drawing.Point(0, 0)
        Me.tsBarra.Name = "tsBarra"
        Me.tsBarra.Size = New System.Drawing.Size(900, 25)
        '
        'lblPeriodoCap
        '
        Me.lblPeriodoCap.Name = "lblPeriodoCap"
        Me.lblPeriodoCap.Text = "Período (YYYYMM):"
        '
        'txtPeriodo
        '
        Me.txtPeriodo.Name = "txtPeriodo"
        Me.txtPeriodo.Size = New System.Drawing.Size(80, 25)
        '
        'btnDescargar
        '
        Me.btnDescargar.Name = "btnDescargar"
        Me.btnDescargar.Text = "Descargar propuesta RVIE"
        '
        'btnConciliar
        '
        Me.btnConciliar.Name = "btnConciliar"
        Me.btnConciliar.Text = "Conciliar con registro de ventas"
        '
        'sep1
        '
        Me.sep1.Name = "sep1"
        '
        'btnAbrirCarpeta
        '
        Me.btnAbrirCarpeta.Name = "btnAbrirCarpeta"
        Me.btnAbrirCarpeta.Text = "Abrir carpeta"
        '
        'btnExportarExcel
        '
        Me.btnExportarExcel.Name = "btnExportarExcel"
        Me.btnExportarExcel.Text = "Exportar a Excel"
        Me.btnExportarExcel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(115, Byte), Integer), CType(CType(71, Byte), Integer))
        '
        'splitPrincipal
        '
        Me.splitPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitPrincipal.Location = New System.Drawing.Point(0, 25)
        Me.splitPrincipal.Name = "splitPrincipal"
        Me.splitPrincipal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitPrincipal.Panel1
        '
        Me.splitPrincipal.Panel1.Controls.Add(Me.dgvConciliacion)
        Me.splitPrincipal.Panel1.Controls.Add(Me.pnlNota)
        Me.splitPrincipal.Panel1.Controls.Add(Me.pnlResumen)
        '
        'splitPrincipal.Panel2
        '
        Me.splitPrincipal.Panel2.Controls.Add(Me.txtLog)
        Me.splitPrincipal.Size = New System.Drawing.Size(900, 575)
        Me.splitPrincipal.SplitterDistance = 430
        Me.splitPrincipal.TabIndex = 1
        '
        'dgvConciliacion
        '
        Me.dgvConciliacion.AllowUserToAddRows = False
        Me.dgvConciliacion.AllowUserToDeleteRows = False
        Me.dgvConciliacion.ReadOnly = True
        Me.dgvConciliacion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvConciliacion.Name = "dgvConciliacion"
        Me.dgvConciliacion.RowHeadersVisible = False
        Me.dgvConciliacion.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvConciliacion.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvConciliacion.Size = New System.Drawing.Size(900, 400)
        Me.dgvConciliacion.TabIndex = 1
        '
        'pnlResumen
        '
        Me.pnlResumen.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlResumen.Name = "pnlResumen"
        Me.pnlResumen.Size = New System.Drawing.Size(900, 30)
        Me.pnlResumen.WrapContents = False
        Me.pnlResumen.Padding = New System.Windows.Forms.Padding(4, 4, 4, 0)
        '
        'pnlNota
        '
        Me.pnlNota.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlNota.Name = "pnlNota"
        Me.pnlNota.Height = 62
        Me.pnlNota.Padding = New System.Windows.Forms.Padding(6)
        Me.pnlNota.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlNota.Controls.Add(Me.txtObservacion)
        Me.pnlNota.Controls.Add(Me.btnGuardarNota)
        Me.pnlNota.Controls.Add(Me.cboEstadoNota)
        Me.pnlNota.Controls.Add(Me.lblMotivoSel)
        '
        'lblMotivoSel
        '
        Me.lblMotivoSel.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMotivoSel.Name = "lblMotivoSel"
        Me.lblMotivoSel.AutoSize = False
        Me.lblMotivoSel.Height = 18
        Me.lblMotivoSel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.lblMotivoSel.Text = "Seleccione un comprobante para anotar su resolución."
        '
        'btnGuardarNota
        '
        Me.btnGuardarNota.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnGuardarNota.Name = "btnGuardarNota"
        Me.btnGuardarNota.Width = 110
        Me.btnGuardarNota.Text = "Guardar nota"
        Me.btnGuardarNota.UseVisualStyleBackColor = True
        '
        'cboEstadoNota
        '
        Me.cboEstadoNota.Dock = System.Windows.Forms.DockStyle.Left
        Me.cboEstadoNota.Name = "cboEstadoNota"
        Me.cboEstadoNota.Width = 130
        Me.cboEstadoNota.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'txtObservacion
        '
        Me.txtObservacion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtObservacion.Name = "txtObservacion"
        Me.txtObservacion.Multiline = True
        '
        'txtLog
        '
        Me.txtLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(30, Byte), Integer), CType(CType(30, Byte), Integer))
        Me.txtLog.ForeColor = System.Drawing.Color.Gainsboro
        Me.txtLog.Font = New System.Drawing.Font("Consolas", 8.5!)
        Me.txtLog.Size = New System.Drawing.Size(900, 141)
        Me.txtLog.TabIndex = 2
        '
        'frmDescargaRVIE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 600)
        Me.Controls.Add(Me.splitPrincipal)
        Me.Controls.Add(Me.tsBarra)
        Me.Name = "frmDescargaRVIE"
        Me.Text = "Propuesta RVIE y conciliación de ventas"
        Me.tsBarra.ResumeLayout(False)
        Me.tsBarra.PerformLayout()
        Me.splitPrincipal.Panel1.ResumeLayout(False)
        Me.splitPrincipal.Panel2.ResumeLayout(False)
        CType(Me.splitPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitPrincipal.ResumeLayout(False)
        CType(Me.dgvConciliacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tsBarra As ToolStrip
    Friend WithEvents lblPeriodoCap As ToolStripLabel
    Friend WithEvents txtPeriodo As ToolStripTextBox
    Friend WithEvents btnDescargar As ToolStripButton
    Friend WithEvents btnConciliar As ToolStripButton
    Friend WithEvents sep1 As ToolStripSeparator
    Friend WithEvents btnAbrirCarpeta As ToolStripButton
    Friend WithEvents btnExportarExcel As ToolStripButton
    Friend WithEvents splitPrincipal As SplitContainer
    Friend WithEvents dgvConciliacion As DataGridView
    Friend WithEvents pnlNota As Panel
    Friend WithEvents lblMotivoSel As Label
    Friend WithEvents cboEstadoNota As ComboBox
    Friend WithEvents txtObservacion As TextBox
    Friend WithEvents btnGuardarNota As Button
    Friend WithEvents pnlResumen As FlowLayoutPanel
    Friend WithEvents txtLog As RichTextBox
End Class
