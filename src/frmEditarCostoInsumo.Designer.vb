<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditarCostoInsumo
    Inherits System.Windows.Forms.Form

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
        Me.PnlTop = New System.Windows.Forms.Panel()
        Me.LblId = New System.Windows.Forms.Label()
        Me.LblDescripcion = New System.Windows.Forms.Label()
        Me.LblActual = New System.Windows.Forms.Label()
        Me.LblCostoReal = New System.Windows.Forms.Label()
        Me.LblTitNuevo = New System.Windows.Forms.Label()
        Me.TxtNuevoCosto = New System.Windows.Forms.TextBox()
        Me.LblUM = New System.Windows.Forms.Label()
        Me.LblTitMotivo = New System.Windows.Forms.Label()
        Me.TxtMotivo = New System.Windows.Forms.TextBox()
        Me.CboUnidadCompra = New System.Windows.Forms.ComboBox()
        Me.LblEquivalencia = New System.Windows.Forms.Label()
        Me.LblTitContenido = New System.Windows.Forms.Label()
        Me.TxtContenido = New System.Windows.Forms.TextBox()
        Me.LblPorEnvase = New System.Windows.Forms.Label()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.PnlTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlTop
        '
        Me.PnlTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.PnlTop.Controls.Add(Me.LblId)
        Me.PnlTop.Controls.Add(Me.LblDescripcion)
        Me.PnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlTop.Location = New System.Drawing.Point(0, 0)
        Me.PnlTop.Name = "PnlTop"
        Me.PnlTop.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.PnlTop.Size = New System.Drawing.Size(440, 56)
        '
        'LblId
        '
        Me.LblId.AutoSize = True
        Me.LblId.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.LblId.ForeColor = System.Drawing.Color.LightSkyBlue
        Me.LblId.Location = New System.Drawing.Point(18, 8)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(20, 15)
        Me.LblId.Text = "ID"
        '
        'LblDescripcion
        '
        Me.LblDescripcion.AutoSize = True
        Me.LblDescripcion.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblDescripcion.ForeColor = System.Drawing.Color.White
        Me.LblDescripcion.Location = New System.Drawing.Point(18, 24)
        Me.LblDescripcion.Name = "LblDescripcion"
        Me.LblDescripcion.Size = New System.Drawing.Size(85, 21)
        Me.LblDescripcion.Text = "Producto"
        '
        'LblActual
        '
        Me.LblActual.AutoSize = True
        Me.LblActual.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblActual.ForeColor = System.Drawing.Color.DimGray
        Me.LblActual.Location = New System.Drawing.Point(20, 72)
        Me.LblActual.Name = "LblActual"
        Me.LblActual.Size = New System.Drawing.Size(150, 15)
        Me.LblActual.Text = "Costo estándar actual:"
        '
        'LblCostoReal
        '
        Me.LblCostoReal.AutoSize = True
        Me.LblCostoReal.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblCostoReal.ForeColor = System.Drawing.Color.DimGray
        Me.LblCostoReal.Location = New System.Drawing.Point(20, 92)
        Me.LblCostoReal.Name = "LblCostoReal"
        Me.LblCostoReal.Size = New System.Drawing.Size(150, 15)
        Me.LblCostoReal.Text = "Costo real vigente:"
        '
        'LblTitNuevo
        '
        Me.LblTitNuevo.AutoSize = True
        Me.LblTitNuevo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitNuevo.Location = New System.Drawing.Point(20, 122)
        Me.LblTitNuevo.Name = "LblTitNuevo"
        Me.LblTitNuevo.Size = New System.Drawing.Size(200, 15)
        Me.LblTitNuevo.Text = "Precio total pagado por envase"
        '
        'TxtNuevoCosto
        '
        Me.TxtNuevoCosto.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.TxtNuevoCosto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.TxtNuevoCosto.Location = New System.Drawing.Point(20, 142)
        Me.TxtNuevoCosto.Name = "TxtNuevoCosto"
        Me.TxtNuevoCosto.Size = New System.Drawing.Size(180, 32)
        Me.TxtNuevoCosto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtNuevoCosto.TabIndex = 1
        '
        'LblUM
        '
        Me.LblUM.AutoSize = True
        Me.LblUM.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.LblUM.ForeColor = System.Drawing.Color.DimGray
        Me.LblUM.Location = New System.Drawing.Point(208, 147)
        Me.LblUM.Name = "LblUM"
        Me.LblUM.Size = New System.Drawing.Size(30, 25)
        Me.LblUM.Text = "S/"
        '
        'LblTitContenido
        '
        Me.LblTitContenido.AutoSize = True
        Me.LblTitContenido.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitContenido.Location = New System.Drawing.Point(20, 188)
        Me.LblTitContenido.Name = "LblTitContenido"
        Me.LblTitContenido.Size = New System.Drawing.Size(200, 15)
        Me.LblTitContenido.Text = "Contenido recibido por envase"
        '
        'TxtContenido
        '
        Me.TxtContenido.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.TxtContenido.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.TxtContenido.Location = New System.Drawing.Point(20, 208)
        Me.TxtContenido.Name = "TxtContenido"
        Me.TxtContenido.Size = New System.Drawing.Size(180, 32)
        Me.TxtContenido.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtContenido.Text = "1"
        Me.TxtContenido.TabIndex = 2
        '
        'CboUnidadCompra
        '
        Me.CboUnidadCompra.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboUnidadCompra.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!)
        Me.CboUnidadCompra.Location = New System.Drawing.Point(208, 213)
        Me.CboUnidadCompra.Name = "CboUnidadCompra"
        Me.CboUnidadCompra.Size = New System.Drawing.Size(90, 27)
        Me.CboUnidadCompra.TabIndex = 3
        '
        'LblPorEnvase
        '
        Me.LblPorEnvase.AutoSize = True
        Me.LblPorEnvase.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Italic)
        Me.LblPorEnvase.ForeColor = System.Drawing.Color.DimGray
        Me.LblPorEnvase.Location = New System.Drawing.Point(306, 218)
        Me.LblPorEnvase.Name = "LblPorEnvase"
        Me.LblPorEnvase.Size = New System.Drawing.Size(110, 15)
        Me.LblPorEnvase.Text = "por envase"
        '
        'LblEquivalencia
        '
        Me.LblEquivalencia.AutoSize = True
        Me.LblEquivalencia.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.LblEquivalencia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.LblEquivalencia.Location = New System.Drawing.Point(20, 248)
        Me.LblEquivalencia.Name = "LblEquivalencia"
        Me.LblEquivalencia.Size = New System.Drawing.Size(160, 15)
        Me.LblEquivalencia.Text = ""
        '
        'LblTitMotivo
        '
        Me.LblTitMotivo.AutoSize = True
        Me.LblTitMotivo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblTitMotivo.Location = New System.Drawing.Point(20, 282)
        Me.LblTitMotivo.Name = "LblTitMotivo"
        Me.LblTitMotivo.Size = New System.Drawing.Size(180, 15)
        Me.LblTitMotivo.Text = "Motivo del cambio (opcional)"
        '
        'TxtMotivo
        '
        Me.TxtMotivo.Location = New System.Drawing.Point(20, 302)
        Me.TxtMotivo.Name = "TxtMotivo"
        Me.TxtMotivo.Size = New System.Drawing.Size(400, 23)
        Me.TxtMotivo.TabIndex = 4
        '
        'btnGuardar
        '
        Me.btnGuardar.BackColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.btnGuardar.FlatAppearance.BorderSize = 0
        Me.btnGuardar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGuardar.Font = New System.Drawing.Font("Segoe UI Semibold", 9.5!)
        Me.btnGuardar.ForeColor = System.Drawing.Color.White
        Me.btnGuardar.Location = New System.Drawing.Point(220, 344)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(110, 34)
        Me.btnGuardar.Text = "💾 Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = False
        Me.btnGuardar.TabIndex = 5
        '
        'btnCancelar
        '
        Me.btnCancelar.BackColor = System.Drawing.Color.Transparent
        Me.btnCancelar.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.btnCancelar.FlatAppearance.BorderSize = 1
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelar.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.btnCancelar.Location = New System.Drawing.Point(336, 344)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(85, 34)
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.TabIndex = 6
        '
        'frmEditarCostoInsumo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(440, 395)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.TxtMotivo)
        Me.Controls.Add(Me.LblTitMotivo)
        Me.Controls.Add(Me.LblEquivalencia)
        Me.Controls.Add(Me.LblPorEnvase)
        Me.Controls.Add(Me.CboUnidadCompra)
        Me.Controls.Add(Me.TxtContenido)
        Me.Controls.Add(Me.LblTitContenido)
        Me.Controls.Add(Me.LblUM)
        Me.Controls.Add(Me.TxtNuevoCosto)
        Me.Controls.Add(Me.LblTitNuevo)
        Me.Controls.Add(Me.LblCostoReal)
        Me.Controls.Add(Me.LblActual)
        Me.Controls.Add(Me.PnlTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditarCostoInsumo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Editar costo estándar"
        Me.PnlTop.ResumeLayout(False)
        Me.PnlTop.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PnlTop As System.Windows.Forms.Panel
    Friend WithEvents LblId As System.Windows.Forms.Label
    Friend WithEvents LblDescripcion As System.Windows.Forms.Label
    Friend WithEvents LblActual As System.Windows.Forms.Label
    Friend WithEvents LblCostoReal As System.Windows.Forms.Label
    Friend WithEvents LblTitNuevo As System.Windows.Forms.Label
    Friend WithEvents TxtNuevoCosto As System.Windows.Forms.TextBox
    Friend WithEvents LblUM As System.Windows.Forms.Label
    Friend WithEvents CboUnidadCompra As System.Windows.Forms.ComboBox
    Friend WithEvents LblEquivalencia As System.Windows.Forms.Label
    Friend WithEvents LblTitContenido As System.Windows.Forms.Label
    Friend WithEvents TxtContenido As System.Windows.Forms.TextBox
    Friend WithEvents LblPorEnvase As System.Windows.Forms.Label
    Friend WithEvents LblTitMotivo As System.Windows.Forms.Label
    Friend WithEvents TxtMotivo As System.Windows.Forms.TextBox
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button

End Class
