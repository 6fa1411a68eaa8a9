<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmProcesarAprobacion
    Inherits System.Windows.Forms.Form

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
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.lblMonto = New System.Windows.Forms.Label()
        Me.lblSolicitante = New System.Windows.Forms.Label()
        Me.lblNivel = New System.Windows.Forms.Label()
        Me.lblOC = New System.Windows.Forms.Label()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.pnlComentarios = New System.Windows.Forms.Panel()
        Me.txtComentarios = New System.Windows.Forms.TextBox()
        Me.lblComentarios = New System.Windows.Forms.Label()
        Me.pnlBotones = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnProcesar = New System.Windows.Forms.Button()
        Me.lblContador = New System.Windows.Forms.Label()
        Me.lblTipoCompra = New System.Windows.Forms.Label()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.pnlInfo.SuspendLayout()
        Me.pnlComentarios.SuspendLayout()
        Me.pnlBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlInfo
        '
        Me.pnlInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.pnlInfo.Padding = New System.Windows.Forms.Padding(12, 10, 12, 10)
        Me.pnlInfo.Controls.Add(Me.lblEstado)
        Me.pnlInfo.Controls.Add(Me.lblTipoCompra)
        Me.pnlInfo.Controls.Add(Me.lblMonto)
        Me.pnlInfo.Controls.Add(Me.lblSolicitante)
        Me.pnlInfo.Controls.Add(Me.lblNivel)
        Me.pnlInfo.Controls.Add(Me.lblOC)
        Me.pnlInfo.Controls.Add(Me.lblTitulo)
        Me.pnlInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlInfo.Location = New System.Drawing.Point(0, 0)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(600, 134)
        Me.pnlInfo.TabIndex = 0
        '
        'lblMonto
        '
        Me.lblMonto.AutoSize = True
        Me.lblMonto.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMonto.Location = New System.Drawing.Point(300, 75)
        Me.lblMonto.Name = "lblMonto"
        Me.lblMonto.Size = New System.Drawing.Size(54, 19)
        Me.lblMonto.TabIndex = 4
        Me.lblMonto.Text = "Monto:"
        '
        'lblSolicitante
        '
        Me.lblSolicitante.AutoSize = True
        Me.lblSolicitante.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSolicitante.Location = New System.Drawing.Point(300, 50)
        Me.lblSolicitante.Name = "lblSolicitante"
        Me.lblSolicitante.Size = New System.Drawing.Size(74, 19)
        Me.lblSolicitante.TabIndex = 3
        Me.lblSolicitante.Text = "Solicitante:"
        '
        'lblNivel
        '
        Me.lblNivel.AutoSize = True
        Me.lblNivel.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNivel.Location = New System.Drawing.Point(20, 75)
        Me.lblNivel.Name = "lblNivel"
        Me.lblNivel.Size = New System.Drawing.Size(133, 19)
        Me.lblNivel.TabIndex = 2
        Me.lblNivel.Text = "Nivel de aprobación:"
        '
        'lblOC
        '
        Me.lblOC.AutoSize = True
        Me.lblOC.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOC.Location = New System.Drawing.Point(20, 50)
        Me.lblOC.Name = "lblOC"
        Me.lblOC.Size = New System.Drawing.Size(32, 19)
        Me.lblOC.TabIndex = 1
        Me.lblOC.Text = "OC:"
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(152, Byte), Integer))
        Me.lblTitulo.Location = New System.Drawing.Point(20, 20)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(188, 20)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "PROCESAR APROBACIÓN"
        '
        'pnlComentarios
        '
        Me.pnlComentarios.Controls.Add(Me.lblContador)
        Me.pnlComentarios.Controls.Add(Me.txtComentarios)
        Me.pnlComentarios.Controls.Add(Me.lblComentarios)
        Me.pnlComentarios.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlComentarios.Location = New System.Drawing.Point(0, 134)
        Me.pnlComentarios.Name = "pnlComentarios"
        Me.pnlComentarios.Padding = New System.Windows.Forms.Padding(12, 8, 12, 8)
        Me.pnlComentarios.Size = New System.Drawing.Size(600, 180)
        Me.pnlComentarios.TabIndex = 1
        '
        'txtComentarios
        '
        Me.txtComentarios.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComentarios.Location = New System.Drawing.Point(20, 40)
        Me.txtComentarios.Multiline = True
        Me.txtComentarios.Name = "txtComentarios"
        Me.txtComentarios.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtComentarios.Size = New System.Drawing.Size(540, 120)
        Me.txtComentarios.TabIndex = 1
        '
        'lblComentarios
        '
        Me.lblComentarios.AutoSize = True
        Me.lblComentarios.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComentarios.Location = New System.Drawing.Point(17, 17)
        Me.lblComentarios.Name = "lblComentarios"
        Me.lblComentarios.Size = New System.Drawing.Size(211, 19)
        Me.lblComentarios.TabIndex = 0
        Me.lblComentarios.Text = "Comentarios / Observaciones:"
        '
        'pnlBotones
        '
        Me.pnlBotones.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones.Controls.Add(Me.btnCancelar)
        Me.pnlBotones.Controls.Add(Me.btnProcesar)
        Me.pnlBotones.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBotones.Location = New System.Drawing.Point(0, 330)
        Me.pnlBotones.Name = "pnlBotones"
        Me.pnlBotones.Size = New System.Drawing.Size(600, 70)
        Me.pnlBotones.TabIndex = 2
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Location = New System.Drawing.Point(330, 15)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(120, 40)
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnProcesar
        '
        Me.btnProcesar.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProcesar.Location = New System.Drawing.Point(200, 15)
        Me.btnProcesar.Name = "btnProcesar"
        Me.btnProcesar.Size = New System.Drawing.Size(120, 40)
        Me.btnProcesar.TabIndex = 0
        Me.btnProcesar.Text = "Procesar"
        Me.btnProcesar.UseVisualStyleBackColor = True
        '
        'lblContador
        '
        Me.lblContador.AutoSize = True
        Me.lblContador.Location = New System.Drawing.Point(234, 23)
        Me.lblContador.Name = "lblContador"
        Me.lblContador.Size = New System.Drawing.Size(36, 13)
        Me.lblContador.TabIndex = 2
        Me.lblContador.Text = "0/250"
        '
        'lblTipoCompra
        '
        Me.lblTipoCompra.AutoSize = True
        Me.lblTipoCompra.Location = New System.Drawing.Point(21, 103)
        Me.lblTipoCompra.Name = "lblTipoCompra"
        Me.lblTipoCompra.Size = New System.Drawing.Size(82, 13)
        Me.lblTipoCompra.TabIndex = 5
        Me.lblTipoCompra.Text = "Tipo de Compra"
        '
        'lblEstado
        '
        Me.lblEstado.AutoSize = True
        Me.lblEstado.Location = New System.Drawing.Point(304, 103)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(43, 13)
        Me.lblEstado.TabIndex = 6
        Me.lblEstado.Text = "Estado:"
        '
        'frmProcesarAprobacion
        '
        Me.AcceptButton = Me.btnProcesar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me.pnlBotones)
        Me.Controls.Add(Me.pnlComentarios)
        Me.Controls.Add(Me.pnlInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProcesarAprobacion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Procesar Aprobación"
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlInfo.PerformLayout()
        Me.pnlComentarios.ResumeLayout(False)
        Me.pnlComentarios.PerformLayout()
        Me.pnlBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlInfo As Panel
    Friend WithEvents lblTitulo As Label
    Friend WithEvents pnlComentarios As Panel
    Friend WithEvents txtComentarios As TextBox
    Friend WithEvents lblComentarios As Label
    Friend WithEvents pnlBotones As Panel
    Friend WithEvents btnCancelar As Button
    Friend WithEvents btnProcesar As Button
    Friend WithEvents lblMonto As Label
    Friend WithEvents lblSolicitante As Label
    Friend WithEvents lblNivel As Label
    Friend WithEvents lblOC As Label
    Friend WithEvents lblContador As Label
    Friend WithEvents lblTipoCompra As Label
    Friend WithEvents lblEstado As Label
End Class
