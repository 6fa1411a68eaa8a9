<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NotaCreditoParcial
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NotaCreditoParcial))
        Me.Lstorden = New MetroFramework.Controls.MetroGrid()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CboMotanula = New System.Windows.Forms.ComboBox()
        Me.LblDoc = New System.Windows.Forms.Label()
        Me.LblSerie = New System.Windows.Forms.Label()
        Me.LblTdoc = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.Item = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Codigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Cantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Devolver = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Saldo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Procesado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.Lstorden, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'Lstorden
        '
        Me.Lstorden.AllowUserToAddRows = False
        Me.Lstorden.AllowUserToDeleteRows = False
        Me.Lstorden.AllowUserToResizeColumns = False
        Me.Lstorden.AllowUserToResizeRows = False
        Me.Lstorden.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Lstorden.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Lstorden.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.Lstorden.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.Lstorden.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Lstorden.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Lstorden.ColumnHeadersHeight = 29
        Me.Lstorden.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Item, Me.Codigo, Me.Descripcion, Me.Cantidad, Me.Devolver, Me.Saldo, Me.Procesado})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(136, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(136, Byte), Integer))
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Lstorden.DefaultCellStyle = DataGridViewCellStyle2
        Me.Lstorden.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Lstorden.EnableHeadersVisualStyles = False
        Me.Lstorden.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Lstorden.GridColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Lstorden.Location = New System.Drawing.Point(0, 121)
        Me.Lstorden.Margin = New System.Windows.Forms.Padding(4)
        Me.Lstorden.MultiSelect = False
        Me.Lstorden.Name = "Lstorden"
        Me.Lstorden.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Lstorden.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Lstorden.RowHeadersVisible = False
        Me.Lstorden.RowHeadersWidth = 51
        Me.Lstorden.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.Black
        Me.Lstorden.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.Lstorden.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Lstorden.Size = New System.Drawing.Size(973, 479)
        Me.Lstorden.TabIndex = 234
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.CboMotanula)
        Me.Panel1.Controls.Add(Me.LblDoc)
        Me.Panel1.Controls.Add(Me.LblSerie)
        Me.Panel1.Controls.Add(Me.LblTdoc)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 39)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(973, 82)
        Me.Panel1.TabIndex = 233
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 46)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(283, 24)
        Me.Label4.TabIndex = 157
        Me.Label4.Text = "Motivo de la nota de crédito"
        '
        'CboMotanula
        '
        Me.CboMotanula.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboMotanula.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboMotanula.FormattingEnabled = True
        Me.CboMotanula.Location = New System.Drawing.Point(311, 40)
        Me.CboMotanula.Name = "CboMotanula"
        Me.CboMotanula.Size = New System.Drawing.Size(507, 28)
        Me.CboMotanula.TabIndex = 156
        '
        'LblDoc
        '
        Me.LblDoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDoc.Location = New System.Drawing.Point(681, 8)
        Me.LblDoc.Name = "LblDoc"
        Me.LblDoc.Size = New System.Drawing.Size(137, 22)
        Me.LblDoc.TabIndex = 155
        Me.LblDoc.Text = "28"
        Me.LblDoc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblSerie
        '
        Me.LblSerie.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSerie.Location = New System.Drawing.Point(416, 8)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(137, 22)
        Me.LblSerie.TabIndex = 154
        Me.LblSerie.Text = "2"
        Me.LblSerie.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblTdoc
        '
        Me.LblTdoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblTdoc.Location = New System.Drawing.Point(158, 8)
        Me.LblTdoc.Name = "LblTdoc"
        Me.LblTdoc.Size = New System.Drawing.Size(137, 22)
        Me.LblTdoc.TabIndex = 153
        Me.LblTdoc.Text = "03"
        Me.LblTdoc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(574, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 22)
        Me.Label3.TabIndex = 152
        Me.Label3.Text = "Número"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(308, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 22)
        Me.Label2.TabIndex = 151
        Me.Label2.Text = "Serie "
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(143, 22)
        Me.Label1.TabIndex = 150
        Me.Label1.Text = "Tipo de documento"
        '
        'toolbar
        '
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(973, 39)
        Me.toolbar.TabIndex = 232
        Me.toolbar.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'Item
        '
        Me.Item.DividerWidth = 1
        Me.Item.FillWeight = 50.0!
        Me.Item.HeaderText = "Item"
        Me.Item.MinimumWidth = 6
        Me.Item.Name = "Item"
        Me.Item.ReadOnly = True
        Me.Item.Width = 50
        '
        'Codigo
        '
        Me.Codigo.DividerWidth = 1
        Me.Codigo.HeaderText = "Código"
        Me.Codigo.MaxInputLength = 10
        Me.Codigo.MinimumWidth = 6
        Me.Codigo.Name = "Codigo"
        Me.Codigo.ReadOnly = True
        Me.Codigo.Width = 125
        '
        'Descripcion
        '
        Me.Descripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Descripcion.DataPropertyName = "Descripcion"
        Me.Descripcion.DividerWidth = 1
        Me.Descripcion.HeaderText = "Descripción"
        Me.Descripcion.MaxInputLength = 100
        Me.Descripcion.MinimumWidth = 6
        Me.Descripcion.Name = "Descripcion"
        Me.Descripcion.ReadOnly = True
        Me.Descripcion.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Descripcion.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Descripcion.Width = 400
        '
        'Cantidad
        '
        Me.Cantidad.DataPropertyName = "Qty"
        Me.Cantidad.DividerWidth = 1
        Me.Cantidad.HeaderText = "Cantidad"
        Me.Cantidad.MaxInputLength = 11
        Me.Cantidad.MinimumWidth = 10
        Me.Cantidad.Name = "Cantidad"
        Me.Cantidad.ReadOnly = True
        '
        'Devolver
        '
        Me.Devolver.DataPropertyName = "Devolver"
        Me.Devolver.DividerWidth = 1
        Me.Devolver.HeaderText = "Devolver"
        Me.Devolver.MaxInputLength = 10
        Me.Devolver.MinimumWidth = 10
        Me.Devolver.Name = "Devolver"
        '
        'Saldo
        '
        Me.Saldo.DividerWidth = 1
        Me.Saldo.HeaderText = "Saldo"
        Me.Saldo.MinimumWidth = 6
        Me.Saldo.Name = "Saldo"
        Me.Saldo.ReadOnly = True
        '
        'Procesado
        '
        Me.Procesado.HeaderText = "Procesado"
        Me.Procesado.MinimumWidth = 6
        Me.Procesado.Name = "Procesado"
        Me.Procesado.ReadOnly = True
        '
        'NotaCreditoParcial
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(973, 600)
        Me.Controls.Add(Me.Lstorden)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.toolbar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NotaCreditoParcial"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Emitir nota de credito por devolución de mercadería"
        CType(Me.Lstorden, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Lstorden As MetroFramework.Controls.MetroGrid
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents CboMotanula As ComboBox
    Friend WithEvents LblDoc As Label
    Friend WithEvents LblSerie As Label
    Friend WithEvents LblTdoc As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents Item As DataGridViewTextBoxColumn
    Friend WithEvents Codigo As DataGridViewTextBoxColumn
    Friend WithEvents Descripcion As DataGridViewTextBoxColumn
    Friend WithEvents Cantidad As DataGridViewTextBoxColumn
    Friend WithEvents Devolver As DataGridViewTextBoxColumn
    Friend WithEvents Saldo As DataGridViewTextBoxColumn
    Friend WithEvents Procesado As DataGridViewTextBoxColumn
End Class
