<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PagosApp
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.OptEfectivo = New System.Windows.Forms.RadioButton()
        Me.optTodos = New System.Windows.Forms.RadioButton()
        Me.btnPDF = New System.Windows.Forms.Button()
        Me.btnExcel = New System.Windows.Forms.Button()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.TxtCaja = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.grdDetalle = New System.Windows.Forms.DataGridView()
        Me.TipDoc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Serie = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Documento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Sec = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Fecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Metodo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Saldo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Entregado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Cobrado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Vuelto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Referencia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Moneda = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.grdDetalle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.OptEfectivo)
        Me.Panel1.Controls.Add(Me.optTodos)
        Me.Panel1.Controls.Add(Me.btnPDF)
        Me.Panel1.Controls.Add(Me.btnExcel)
        Me.Panel1.Controls.Add(Me.btnBuscar)
        Me.Panel1.Controls.Add(Me.TxtCaja)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1175, 63)
        Me.Panel1.TabIndex = 0
        '
        'OptEfectivo
        '
        Me.OptEfectivo.AutoSize = True
        Me.OptEfectivo.Location = New System.Drawing.Point(250, 36)
        Me.OptEfectivo.Name = "OptEfectivo"
        Me.OptEfectivo.Size = New System.Drawing.Size(178, 21)
        Me.OptEfectivo.TabIndex = 9
        Me.OptEfectivo.Text = "Efectivo/Transferencias"
        Me.OptEfectivo.UseVisualStyleBackColor = True
        '
        'optTodos
        '
        Me.optTodos.AutoSize = True
        Me.optTodos.Checked = True
        Me.optTodos.Location = New System.Drawing.Point(250, 10)
        Me.optTodos.Name = "optTodos"
        Me.optTodos.Size = New System.Drawing.Size(140, 21)
        Me.optTodos.TabIndex = 8
        Me.optTodos.TabStop = True
        Me.optTodos.Text = "Todos los medios"
        Me.optTodos.UseVisualStyleBackColor = True
        '
        'btnPDF
        '
        Me.btnPDF.Enabled = False
        Me.btnPDF.Location = New System.Drawing.Point(757, 12)
        Me.btnPDF.Name = "btnPDF"
        Me.btnPDF.Size = New System.Drawing.Size(118, 39)
        Me.btnPDF.TabIndex = 6
        Me.btnPDF.Text = "Exportar PDF"
        Me.btnPDF.UseVisualStyleBackColor = True
        '
        'btnExcel
        '
        Me.btnExcel.Enabled = False
        Me.btnExcel.Location = New System.Drawing.Point(633, 12)
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(118, 39)
        Me.btnExcel.TabIndex = 5
        Me.btnExcel.Text = "📗 Excel"
        Me.btnExcel.UseVisualStyleBackColor = True
        '
        'btnBuscar
        '
        Me.btnBuscar.Location = New System.Drawing.Point(509, 12)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(118, 39)
        Me.btnBuscar.TabIndex = 4
        Me.btnBuscar.Text = "Buscar"
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'TxtCaja
        '
        Me.TxtCaja.Location = New System.Drawing.Point(86, 18)
        Me.TxtCaja.MaxLength = 4
        Me.TxtCaja.Name = "TxtCaja"
        Me.TxtCaja.Size = New System.Drawing.Size(123, 22)
        Me.TxtCaja.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(34, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Caja"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.grdDetalle)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 63)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1175, 564)
        Me.Panel2.TabIndex = 1
        '
        'grdDetalle
        '
        Me.grdDetalle.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdDetalle.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TipDoc, Me.Serie, Me.Documento, Me.Sec, Me.Fecha, Me.Metodo, Me.Saldo, Me.Entregado, Me.Cobrado, Me.Vuelto, Me.Referencia, Me.Moneda})
        Me.grdDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdDetalle.Location = New System.Drawing.Point(0, 0)
        Me.grdDetalle.Name = "grdDetalle"
        Me.grdDetalle.RowTemplate.Height = 24
        Me.grdDetalle.Size = New System.Drawing.Size(1175, 564)
        Me.grdDetalle.TabIndex = 1
        '
        'TipDoc
        '
        Me.TipDoc.FillWeight = 50.0!
        Me.TipDoc.HeaderText = "Tipo"
        Me.TipDoc.Name = "TipDoc"
        Me.TipDoc.ReadOnly = True
        Me.TipDoc.Width = 50
        '
        'Serie
        '
        Me.Serie.FillWeight = 50.0!
        Me.Serie.HeaderText = "Serie"
        Me.Serie.Name = "Serie"
        Me.Serie.ReadOnly = True
        Me.Serie.Width = 50
        '
        'Documento
        '
        Me.Documento.FillWeight = 80.0!
        Me.Documento.HeaderText = "Documento"
        Me.Documento.Name = "Documento"
        Me.Documento.ReadOnly = True
        Me.Documento.Width = 80
        '
        'Sec
        '
        Me.Sec.FillWeight = 40.0!
        Me.Sec.HeaderText = "Sec"
        Me.Sec.Name = "Sec"
        Me.Sec.ReadOnly = True
        Me.Sec.Width = 40
        '
        'Fecha
        '
        Me.Fecha.HeaderText = "Fecha"
        Me.Fecha.Name = "Fecha"
        '
        'Metodo
        '
        Me.Metodo.FillWeight = 150.0!
        Me.Metodo.HeaderText = "Metodo"
        Me.Metodo.Name = "Metodo"
        Me.Metodo.ReadOnly = True
        Me.Metodo.Width = 150
        '
        'Saldo
        '
        Me.Saldo.HeaderText = "Saldo"
        Me.Saldo.Name = "Saldo"
        Me.Saldo.ReadOnly = True
        '
        'Entregado
        '
        Me.Entregado.HeaderText = "Entregado"
        Me.Entregado.Name = "Entregado"
        Me.Entregado.ReadOnly = True
        '
        'Cobrado
        '
        Me.Cobrado.HeaderText = "Cobrado"
        Me.Cobrado.Name = "Cobrado"
        Me.Cobrado.ReadOnly = True
        '
        'Vuelto
        '
        Me.Vuelto.HeaderText = "Vuelto"
        Me.Vuelto.Name = "Vuelto"
        Me.Vuelto.ReadOnly = True
        '
        'Referencia
        '
        Me.Referencia.HeaderText = "Referencia"
        Me.Referencia.Name = "Referencia"
        '
        'Moneda
        '
        Me.Moneda.FillWeight = 40.0!
        Me.Moneda.HeaderText = "MN"
        Me.Moneda.Name = "Moneda"
        Me.Moneda.ReadOnly = True
        Me.Moneda.Width = 40
        '
        'PagosApp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1175, 627)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "PagosApp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PagosApp"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        CType(Me.grdDetalle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnPDF As Button
    Friend WithEvents btnExcel As Button
    Friend WithEvents btnBuscar As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents grdDetalle As DataGridView
    Friend WithEvents OptEfectivo As RadioButton
    Friend WithEvents optTodos As RadioButton
    Friend WithEvents TxtCaja As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TipDoc As DataGridViewTextBoxColumn
    Friend WithEvents Serie As DataGridViewTextBoxColumn
    Friend WithEvents Documento As DataGridViewTextBoxColumn
    Friend WithEvents Sec As DataGridViewTextBoxColumn
    Friend WithEvents Fecha As DataGridViewTextBoxColumn
    Friend WithEvents Metodo As DataGridViewTextBoxColumn
    Friend WithEvents Saldo As DataGridViewTextBoxColumn
    Friend WithEvents Entregado As DataGridViewTextBoxColumn
    Friend WithEvents Cobrado As DataGridViewTextBoxColumn
    Friend WithEvents Vuelto As DataGridViewTextBoxColumn
    Friend WithEvents Referencia As DataGridViewTextBoxColumn
    Friend WithEvents Moneda As DataGridViewTextBoxColumn
End Class
