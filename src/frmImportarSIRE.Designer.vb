Partial Class frmImportarSIRE
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblPeriodo = New System.Windows.Forms.Label()
        Me.cboPeriodo = New System.Windows.Forms.ComboBox()
        Me.btnPrevisualizar = New System.Windows.Forms.Button()
        Me.lblConteo = New System.Windows.Forms.Label()
        Me.sgPreview = New SourceGrid.Grid()
        Me.btnImportar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.SuspendLayout()

        ' lblPeriodo
        Me.lblPeriodo.AutoSize = True
        Me.lblPeriodo.Location = New System.Drawing.Point(10, 14)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(52, 15)
        Me.lblPeriodo.Text = "Período:"

        ' cboPeriodo
        Me.cboPeriodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPeriodo.FormattingEnabled = True
        Me.cboPeriodo.Location = New System.Drawing.Point(70, 10)
        Me.cboPeriodo.Name = "cboPeriodo"
        Me.cboPeriodo.Size = New System.Drawing.Size(100, 23)
        Me.cboPeriodo.TabIndex = 0

        ' btnPrevisualizar
        Me.btnPrevisualizar.Location = New System.Drawing.Point(185, 8)
        Me.btnPrevisualizar.Name = "btnPrevisualizar"
        Me.btnPrevisualizar.Size = New System.Drawing.Size(140, 28)
        Me.btnPrevisualizar.TabIndex = 1
        Me.btnPrevisualizar.Text = "🔍 Previsualizar"
        Me.btnPrevisualizar.UseVisualStyleBackColor = True

        ' lblConteo
        Me.lblConteo.AutoSize = True
        Me.lblConteo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Italic)
        Me.lblConteo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(13, Byte), Integer), CType(CType(71, Byte), Integer), CType(CType(161, Byte), Integer))
        Me.lblConteo.Location = New System.Drawing.Point(10, 46)
        Me.lblConteo.Name = "lblConteo"
        Me.lblConteo.Size = New System.Drawing.Size(290, 15)
        Me.lblConteo.Text = "Seleccione un período y presione Previsualizar"

        ' sgPreview
        Me.sgPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.sgPreview.AutoStretchColumnsToFitWidth = True
        Me.sgPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.sgPreview.Location = New System.Drawing.Point(10, 68)
        Me.sgPreview.Name = "sgPreview"
        Me.sgPreview.SelectionMode = SourceGrid.GridSelectionMode.Row
        Me.sgPreview.Size = New System.Drawing.Size(836, 390)
        Me.sgPreview.TabIndex = 2
        Me.sgPreview.TabStop = True

        ' btnImportar
        Me.btnImportar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportar.Enabled = False
        Me.btnImportar.Location = New System.Drawing.Point(590, 468)
        Me.btnImportar.Name = "btnImportar"
        Me.btnImportar.Size = New System.Drawing.Size(170, 30)
        Me.btnImportar.TabIndex = 3
        Me.btnImportar.Text = "📥 Importar"
        Me.btnImportar.UseVisualStyleBackColor = True

        ' btnCerrar
        Me.btnCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCerrar.Location = New System.Drawing.Point(770, 468)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(90, 30)
        Me.btnCerrar.TabIndex = 4
        Me.btnCerrar.Text = "🚦 Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        Me.CancelButton = Me.btnCerrar

        ' frmImportarSIRE
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(860, 510)
        Me.Controls.Add(Me.lblPeriodo)
        Me.Controls.Add(Me.cboPeriodo)
        Me.Controls.Add(Me.btnPrevisualizar)
        Me.Controls.Add(Me.lblConteo)
        Me.Controls.Add(Me.sgPreview)
        Me.Controls.Add(Me.btnImportar)
        Me.Controls.Add(Me.btnCerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImportarSIRE"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Importar documentos desde SIRE"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents cboPeriodo As System.Windows.Forms.ComboBox
    Friend WithEvents btnPrevisualizar As System.Windows.Forms.Button
    Friend WithEvents lblConteo As System.Windows.Forms.Label
    Friend WithEvents sgPreview As SourceGrid.Grid
    Friend WithEvents btnImportar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button

End Class
