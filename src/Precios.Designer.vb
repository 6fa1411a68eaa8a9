<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Precios
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Precios))
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CmdSearch = New System.Windows.Forms.ToolStripButton()
        Me.Tab = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ChkEstado = New System.Windows.Forms.CheckBox()
        Me.ChkMaster = New System.Windows.Forms.CheckBox()
        Me.ChkCopy = New System.Windows.Forms.CheckBox()
        Me.cbolista = New System.Windows.Forms.ComboBox()
        Me.dtMoneda = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtDescr = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblId = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TxtSearch = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.toolbar.SuspendLayout()
        Me.Tab.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolbar
        '
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave, Me.ToolStripSeparator1, Me.CmdSearch})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(733, 39)
        Me.toolbar.TabIndex = 229
        Me.toolbar.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'CmdSearch
        '
        Me.CmdSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSearch.Enabled = False
        Me.CmdSearch.Name = "CmdSearch"
        Me.CmdSearch.Size = New System.Drawing.Size(36, 36)
        Me.CmdSearch.Text = "🔍 Buscar"
        '
        'Tab
        '
        Me.Tab.Controls.Add(Me.TabPage1)
        Me.Tab.Controls.Add(Me.TabPage2)
        Me.Tab.Dock = System.Windows.Forms.DockStyle.Top
        Me.Tab.Location = New System.Drawing.Point(0, 39)
        Me.Tab.Name = "Tab"
        Me.Tab.SelectedIndex = 0
        Me.Tab.Size = New System.Drawing.Size(733, 283)
        Me.Tab.TabIndex = 230
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ChkEstado)
        Me.TabPage1.Controls.Add(Me.ChkMaster)
        Me.TabPage1.Controls.Add(Me.ChkCopy)
        Me.TabPage1.Controls.Add(Me.cbolista)
        Me.TabPage1.Controls.Add(Me.dtMoneda)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.TxtHasta)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.TxtDesde)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.TxtDescr)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.LblId)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(725, 254)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Lista de precios"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ChkEstado
        '
        Me.ChkEstado.AutoSize = True
        Me.ChkEstado.Location = New System.Drawing.Point(492, 148)
        Me.ChkEstado.Name = "ChkEstado"
        Me.ChkEstado.Size = New System.Drawing.Size(76, 21)
        Me.ChkEstado.TabIndex = 76
        Me.ChkEstado.Text = "Activa?"
        Me.ChkEstado.UseVisualStyleBackColor = True
        '
        'ChkMaster
        '
        Me.ChkMaster.AutoSize = True
        Me.ChkMaster.Location = New System.Drawing.Point(125, 148)
        Me.ChkMaster.Name = "ChkMaster"
        Me.ChkMaster.Size = New System.Drawing.Size(160, 21)
        Me.ChkMaster.TabIndex = 75
        Me.ChkMaster.Text = "Es una lista principal"
        Me.ChkMaster.UseVisualStyleBackColor = True
        '
        'ChkCopy
        '
        Me.ChkCopy.AutoSize = True
        Me.ChkCopy.Location = New System.Drawing.Point(127, 184)
        Me.ChkCopy.Name = "ChkCopy"
        Me.ChkCopy.Size = New System.Drawing.Size(124, 21)
        Me.ChkCopy.TabIndex = 74
        Me.ChkCopy.Text = "Copiar lista de:"
        Me.ChkCopy.UseVisualStyleBackColor = True
        '
        'cbolista
        '
        Me.cbolista.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbolista.Enabled = False
        Me.cbolista.FormattingEnabled = True
        Me.cbolista.Items.AddRange(New Object() {"01-Regalo adicional", "02-Descuento en toda la tienda", "03-Descuento a un producto", "04-Achica el precio y agranda tu colchon", "05-Descuento sobre la venta", "06-Descuento por compra superior a"})
        Me.cbolista.Location = New System.Drawing.Point(257, 184)
        Me.cbolista.Name = "cbolista"
        Me.cbolista.Size = New System.Drawing.Size(376, 24)
        Me.cbolista.TabIndex = 73
        '
        'dtMoneda
        '
        Me.dtMoneda.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtMoneda.FormattingEnabled = True
        Me.dtMoneda.Items.AddRange(New Object() {"MELDAVEX CONCEPT", "MELDAVEX OUTLET", "CONTINENTAL OUTLET", "MELDAVEX WEB", "CORPORATIVA", "GENERICA"})
        Me.dtMoneda.Location = New System.Drawing.Point(127, 76)
        Me.dtMoneda.Name = "dtMoneda"
        Me.dtMoneda.Size = New System.Drawing.Size(506, 24)
        Me.dtMoneda.TabIndex = 64
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(21, 79)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(59, 17)
        Me.Label7.TabIndex = 71
        Me.Label7.Text = "Moneda"
        '
        'TxtHasta
        '
        Me.TxtHasta.Checked = False
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(492, 115)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(141, 22)
        Me.TxtHasta.TabIndex = 67
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(386, 118)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 17)
        Me.Label5.TabIndex = 69
        Me.Label5.Text = "Hasta"
        '
        'TxtDesde
        '
        Me.TxtDesde.Checked = False
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(125, 115)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(141, 22)
        Me.TxtDesde.TabIndex = 66
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(19, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 17)
        Me.Label4.TabIndex = 65
        Me.Label4.Text = "Desde"
        '
        'TxtDescr
        '
        Me.TxtDescr.Location = New System.Drawing.Point(125, 40)
        Me.TxtDescr.MaxLength = 100
        Me.TxtDescr.Name = "TxtDescr"
        Me.TxtDescr.Size = New System.Drawing.Size(508, 22)
        Me.TxtDescr.TabIndex = 63
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(19, 43)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 17)
        Me.Label3.TabIndex = 62
        Me.Label3.Text = "Descripción"
        '
        'LblId
        '
        Me.LblId.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblId.Location = New System.Drawing.Point(125, 10)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(141, 23)
        Me.LblId.TabIndex = 61
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(19, 17)
        Me.Label1.TabIndex = 60
        Me.Label1.Text = "Id"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.LstDetalle)
        Me.TabPage2.Controls.Add(Me.Panel1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(725, 254)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Buscar lista"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstDetalle.Location = New System.Drawing.Point(3, 49)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(719, 202)
        Me.LstDetalle.TabIndex = 1
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TxtSearch)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(719, 46)
        Me.Panel1.TabIndex = 0
        '
        'TxtSearch
        '
        Me.TxtSearch.Location = New System.Drawing.Point(119, 12)
        Me.TxtSearch.Name = "TxtSearch"
        Me.TxtSearch.Size = New System.Drawing.Size(579, 22)
        Me.TxtSearch.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(21, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Descripcion"
        '
        'Precios
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(733, 356)
        Me.Controls.Add(Me.Tab)
        Me.Controls.Add(Me.toolbar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Precios"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Precios"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.Tab.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents Tab As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents ChkCopy As CheckBox
    Friend WithEvents cbolista As ComboBox
    Friend WithEvents dtMoneda As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtDescr As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents LblId As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ChkMaster As CheckBox
    Friend WithEvents ChkEstado As CheckBox
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents CmdSearch As ToolStripButton
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents TxtSearch As TextBox
    Friend WithEvents Label2 As Label
End Class
