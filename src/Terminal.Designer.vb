<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Terminal
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Terminal))
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DtTipDoc = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtDato1 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DtLp = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtTelefono = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtDato0 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtDato3 = New System.Windows.Forms.TextBox()
        Me.DtAlmacen = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtDato2 = New System.Windows.Forms.TextBox()
        Me.TxtDato4 = New System.Windows.Forms.TextBox()
        Me.ChkEstado = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ducop = New System.Windows.Forms.DomainUpDown()
        Me.dutam = New System.Windows.Forms.DomainUpDown()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ChkOnly = New System.Windows.Forms.CheckBox()
        Me.lblModo = New System.Windows.Forms.Label()
        Me.DtModo = New System.Windows.Forms.ComboBox()
        Me.GrpDispositivo = New System.Windows.Forms.GroupBox()
        Me.GrpImpresion = New System.Windows.Forms.GroupBox()
        Me.GrpPrevia = New System.Windows.Forms.GroupBox()
        Me.DtPreview = New System.Windows.Forms.ComboBox()
        Me.LblPreview = New System.Windows.Forms.Label()
        Me.LblPistaPrevia = New System.Windows.Forms.Label()
        Me.LblResumenImp = New System.Windows.Forms.Label()
        Me.CmdProbarImp = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.DtTamPaper = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.DtTipoPrinter = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.DtPrinter = New System.Windows.Forms.ComboBox()
        Me.toolbar.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolbar
        '
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(755, 39)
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
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(0, 39)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(755, 392)
        Me.TabControl1.TabIndex = 230
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DtTipDoc)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.TxtDato1)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.DtLp)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.TxtTelefono)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.TxtDato0)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.TxtDato3)
        Me.TabPage1.Controls.Add(Me.DtAlmacen)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.TxtDato2)
        Me.TabPage1.Controls.Add(Me.TxtDato4)
        Me.TabPage1.Controls.Add(Me.ChkEstado)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(747, 363)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Serie"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DtTipDoc
        '
        Me.DtTipDoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtTipDoc.FormattingEnabled = True
        Me.DtTipDoc.Location = New System.Drawing.Point(159, 7)
        Me.DtTipDoc.Margin = New System.Windows.Forms.Padding(4)
        Me.DtTipDoc.Name = "DtTipDoc"
        Me.DtTipDoc.Size = New System.Drawing.Size(541, 24)
        Me.DtTipDoc.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 69)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 17)
        Me.Label1.TabIndex = 65
        Me.Label1.Text = "Correlativo"
        '
        'TxtDato1
        '
        Me.TxtDato1.Location = New System.Drawing.Point(159, 66)
        Me.TxtDato1.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato1.MaxLength = 100
        Me.TxtDato1.Name = "TxtDato1"
        Me.TxtDato1.Size = New System.Drawing.Size(133, 22)
        Me.TxtDato1.TabIndex = 2
        Me.TxtDato1.Text = "0"
        Me.TxtDato1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(24, 279)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(108, 17)
        Me.Label9.TabIndex = 81
        Me.Label9.Text = "Lista de precios"
        '
        'DtLp
        '
        Me.DtLp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtLp.FormattingEnabled = True
        Me.DtLp.Location = New System.Drawing.Point(159, 276)
        Me.DtLp.Margin = New System.Windows.Forms.Padding(4)
        Me.DtLp.Name = "DtLp"
        Me.DtLp.Size = New System.Drawing.Size(540, 24)
        Me.DtLp.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 40)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 17)
        Me.Label4.TabIndex = 68
        Me.Label4.Text = "Serie"
        '
        'TxtTelefono
        '
        Me.TxtTelefono.Location = New System.Drawing.Point(159, 184)
        Me.TxtTelefono.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtTelefono.MaxLength = 50
        Me.TxtTelefono.Name = "TxtTelefono"
        Me.TxtTelefono.Size = New System.Drawing.Size(541, 22)
        Me.TxtTelefono.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(24, 188)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(71, 17)
        Me.Label6.TabIndex = 79
        Me.Label6.Text = "Teléfonos"
        '
        'TxtDato0
        '
        Me.TxtDato0.Location = New System.Drawing.Point(159, 37)
        Me.TxtDato0.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato0.MaxLength = 20
        Me.TxtDato0.Name = "TxtDato0"
        Me.TxtDato0.Size = New System.Drawing.Size(133, 22)
        Me.TxtDato0.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(24, 132)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(62, 17)
        Me.Label7.TabIndex = 73
        Me.Label7.Text = "Almacén"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(24, 10)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(89, 17)
        Me.Label8.TabIndex = 77
        Me.Label8.Text = "Tipo de Doc."
        '
        'TxtDato3
        '
        Me.TxtDato3.Location = New System.Drawing.Point(159, 214)
        Me.TxtDato3.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato3.MaxLength = 0
        Me.TxtDato3.Name = "TxtDato3"
        Me.TxtDato3.Size = New System.Drawing.Size(541, 22)
        Me.TxtDato3.TabIndex = 6
        '
        'DtAlmacen
        '
        Me.DtAlmacen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtAlmacen.FormattingEnabled = True
        Me.DtAlmacen.Location = New System.Drawing.Point(159, 128)
        Me.DtAlmacen.Margin = New System.Windows.Forms.Padding(4)
        Me.DtAlmacen.Name = "DtAlmacen"
        Me.DtAlmacen.Size = New System.Drawing.Size(540, 24)
        Me.DtAlmacen.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(23, 218)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 17)
        Me.Label5.TabIndex = 72
        Me.Label5.Text = "Dirección"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 160)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 17)
        Me.Label2.TabIndex = 66
        Me.Label2.Text = "Descripción"
        '
        'TxtDato2
        '
        Me.TxtDato2.Location = New System.Drawing.Point(159, 156)
        Me.TxtDato2.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato2.MaxLength = 50
        Me.TxtDato2.Name = "TxtDato2"
        Me.TxtDato2.Size = New System.Drawing.Size(541, 22)
        Me.TxtDato2.TabIndex = 4
        '
        'TxtDato4
        '
        Me.TxtDato4.Location = New System.Drawing.Point(159, 244)
        Me.TxtDato4.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato4.MaxLength = 100
        Me.TxtDato4.Name = "TxtDato4"
        Me.TxtDato4.Size = New System.Drawing.Size(541, 22)
        Me.TxtDato4.TabIndex = 7
        '
        'ChkEstado
        '
        Me.ChkEstado.AutoSize = True
        Me.ChkEstado.Checked = True
        Me.ChkEstado.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkEstado.Location = New System.Drawing.Point(157, 309)
        Me.ChkEstado.Margin = New System.Windows.Forms.Padding(4)
        Me.ChkEstado.Name = "ChkEstado"
        Me.ChkEstado.Size = New System.Drawing.Size(74, 21)
        Me.ChkEstado.TabIndex = 9
        Me.ChkEstado.Text = "Estado"
        Me.ChkEstado.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(23, 250)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 17)
        Me.Label3.TabIndex = 70
        Me.Label3.Text = "Contacto"
        '
        'GrpDispositivo
        '
        Me.GrpDispositivo.Location = New System.Drawing.Point(12, 10)
        Me.GrpDispositivo.Name = "GrpDispositivo"
        Me.GrpDispositivo.Size = New System.Drawing.Size(716, 122)
        Me.GrpDispositivo.TabIndex = 90
        Me.GrpDispositivo.TabStop = False
        Me.GrpDispositivo.Text = "Dispositivo"
        Me.GrpDispositivo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'GrpImpresion
        '
        Me.GrpImpresion.Location = New System.Drawing.Point(12, 140)
        Me.GrpImpresion.Name = "GrpImpresion"
        Me.GrpImpresion.Size = New System.Drawing.Size(716, 90)
        Me.GrpImpresion.TabIndex = 91
        Me.GrpImpresion.TabStop = False
        Me.GrpImpresion.Text = "Impresión"
        Me.GrpImpresion.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'GrpPrevia
        '
        Me.GrpPrevia.Location = New System.Drawing.Point(12, 238)
        Me.GrpPrevia.Name = "GrpPrevia"
        Me.GrpPrevia.Size = New System.Drawing.Size(716, 78)
        Me.GrpPrevia.TabIndex = 92
        Me.GrpPrevia.TabStop = False
        Me.GrpPrevia.Text = "Vista previa en pantalla"
        Me.GrpPrevia.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'LblPreview
        '
        Me.LblPreview.AutoSize = True
        Me.LblPreview.Location = New System.Drawing.Point(14, 28)
        Me.LblPreview.Name = "LblPreview"
        Me.LblPreview.Size = New System.Drawing.Size(60, 17)
        Me.LblPreview.TabIndex = 93
        Me.LblPreview.Text = "Formato"
        Me.LblPreview.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        '
        'DtPreview
        '
        Me.DtPreview.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtPreview.FormattingEnabled = True
        Me.DtPreview.Location = New System.Drawing.Point(150, 24)
        Me.DtPreview.Name = "DtPreview"
        Me.DtPreview.Size = New System.Drawing.Size(300, 24)
        Me.DtPreview.TabIndex = 94
        Me.DtPreview.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        '
        'LblPistaPrevia
        '
        Me.LblPistaPrevia.AutoSize = True
        Me.LblPistaPrevia.ForeColor = System.Drawing.Color.FromArgb(110, 118, 129)
        Me.LblPistaPrevia.Location = New System.Drawing.Point(147, 52)
        Me.LblPistaPrevia.Name = "LblPistaPrevia"
        Me.LblPistaPrevia.Size = New System.Drawing.Size(400, 15)
        Me.LblPistaPrevia.TabIndex = 95
        Me.LblPistaPrevia.Text = "Solo cambia lo que se ve en pantalla; el papel sale igual."
        Me.LblPistaPrevia.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        '
        'LblResumenImp
        '
        Me.LblResumenImp.Location = New System.Drawing.Point(14, 324)
        Me.LblResumenImp.Name = "LblResumenImp"
        Me.LblResumenImp.Size = New System.Drawing.Size(560, 34)
        Me.LblResumenImp.TabIndex = 96
        Me.LblResumenImp.Text = ""
        Me.LblResumenImp.ForeColor = System.Drawing.Color.FromArgb(12, 68, 124)
        Me.LblResumenImp.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        '
        'CmdProbarImp
        '
        Me.CmdProbarImp.Location = New System.Drawing.Point(590, 324)
        Me.CmdProbarImp.Name = "CmdProbarImp"
        Me.CmdProbarImp.Size = New System.Drawing.Size(138, 30)
        Me.CmdProbarImp.TabIndex = 97
        Me.CmdProbarImp.Text = "Probar impresión"
        Me.CmdProbarImp.UseVisualStyleBackColor = True
        '
        'Contenido de los grupos
        '
        Me.GrpDispositivo.Controls.Add(Me.Label11)
        Me.GrpDispositivo.Controls.Add(Me.DtPrinter)
        Me.GrpDispositivo.Controls.Add(Me.Label12)
        Me.GrpDispositivo.Controls.Add(Me.DtTipoPrinter)
        Me.GrpDispositivo.Controls.Add(Me.Label13)
        Me.GrpDispositivo.Controls.Add(Me.DtTamPaper)
        Me.GrpImpresion.Controls.Add(Me.Label10)
        Me.GrpImpresion.Controls.Add(Me.dutam)
        Me.GrpImpresion.Controls.Add(Me.Label14)
        Me.GrpImpresion.Controls.Add(Me.ducop)
        Me.GrpImpresion.Controls.Add(Me.ChkOnly)
        Me.GrpImpresion.Controls.Add(Me.lblModo)
        Me.GrpImpresion.Controls.Add(Me.DtModo)
        Me.GrpPrevia.Controls.Add(Me.LblPreview)
        Me.GrpPrevia.Controls.Add(Me.DtPreview)
        Me.GrpPrevia.Controls.Add(Me.LblPistaPrevia)
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GrpDispositivo)
        Me.TabPage2.Controls.Add(Me.GrpImpresion)
        Me.TabPage2.Controls.Add(Me.GrpPrevia)
        Me.TabPage2.Controls.Add(Me.LblResumenImp)
        Me.TabPage2.Controls.Add(Me.CmdProbarImp)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(747, 363)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Impresora"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ducop
        '
        Me.ducop.Items.Add("1")
        Me.ducop.Items.Add("2")
        Me.ducop.Items.Add("3")
        Me.ducop.Items.Add("4")
        Me.ducop.Items.Add("5")
        Me.ducop.Items.Add("6")
        Me.ducop.Items.Add("7")
        Me.ducop.Items.Add("8")
        Me.ducop.Items.Add("9")
        Me.ducop.Items.Add("10")
        Me.ducop.Location = New System.Drawing.Point(420, 24)
        Me.ducop.Name = "ducop"
        Me.ducop.Size = New System.Drawing.Size(80, 22)
        Me.ducop.TabIndex = 93
        Me.ducop.Text = "1"
        '
        'dutam
        '
        Me.dutam.Items.Add("6")
        Me.dutam.Items.Add("7")
        Me.dutam.Items.Add("8")
        Me.dutam.Items.Add("9")
        Me.dutam.Items.Add("10")
        Me.dutam.Items.Add("11")
        Me.dutam.Items.Add("12")
        Me.dutam.Location = New System.Drawing.Point(150, 24)
        Me.dutam.Name = "dutam"
        Me.dutam.Size = New System.Drawing.Size(80, 22)
        Me.dutam.TabIndex = 92
        Me.dutam.Text = "1"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(300, 26)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(102, 17)
        Me.Label14.TabIndex = 91
        Me.Label14.Text = "Nro. de Copias"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(14, 26)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(112, 17)
        Me.Label10.TabIndex = 90
        Me.Label10.Text = "Tamaño de letra"
        '
        'ChkOnly
        '
        Me.ChkOnly.AutoSize = True
        Me.ChkOnly.Location = New System.Drawing.Point(14, 58)
        Me.ChkOnly.Name = "ChkOnly"
        Me.ChkOnly.Size = New System.Drawing.Size(260, 21)
        Me.ChkOnly.TabIndex = 89
        Me.ChkOnly.Text = "Solo texto (imprimir ESC/POS directo)"
        Me.ChkOnly.UseVisualStyleBackColor = True
        '
        'lblModo
        '
        Me.lblModo.AutoSize = True
        Me.lblModo.Location = New System.Drawing.Point(408, 60)
        Me.lblModo.Name = "lblModo"
        Me.lblModo.Size = New System.Drawing.Size(45, 17)
        Me.lblModo.Text = "Modo:"
        '
        'DtModo
        '
        Me.DtModo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtModo.FormattingEnabled = True
        Me.DtModo.Location = New System.Drawing.Point(455, 56)
        Me.DtModo.Name = "DtModo"
        Me.DtModo.Size = New System.Drawing.Size(235, 24)
        Me.DtModo.TabIndex = 92
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(14, 90)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(120, 17)
        Me.Label13.TabIndex = 88
        Me.Label13.Text = "Tamaño de Papel"
        '
        'DtTamPaper
        '
        Me.DtTamPaper.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtTamPaper.FormattingEnabled = True
        Me.DtTamPaper.Location = New System.Drawing.Point(150, 86)
        Me.DtTamPaper.Margin = New System.Windows.Forms.Padding(4)
        Me.DtTamPaper.Name = "DtTamPaper"
        Me.DtTamPaper.Size = New System.Drawing.Size(540, 24)
        Me.DtTamPaper.TabIndex = 87
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(14, 58)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(123, 17)
        Me.Label12.TabIndex = 86
        Me.Label12.Text = "Tipo de Impresora"
        '
        'DtTipoPrinter
        '
        Me.DtTipoPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtTipoPrinter.FormattingEnabled = True
        Me.DtTipoPrinter.Location = New System.Drawing.Point(150, 54)
        Me.DtTipoPrinter.Margin = New System.Windows.Forms.Padding(4)
        Me.DtTipoPrinter.Name = "DtTipoPrinter"
        Me.DtTipoPrinter.Size = New System.Drawing.Size(540, 24)
        Me.DtTipoPrinter.TabIndex = 85
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(14, 26)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(71, 17)
        Me.Label11.TabIndex = 84
        Me.Label11.Text = "Impresora"
        '
        'DtPrinter
        '
        Me.DtPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtPrinter.FormattingEnabled = True
        Me.DtPrinter.Location = New System.Drawing.Point(150, 22)
        Me.DtPrinter.Margin = New System.Windows.Forms.Padding(4)
        Me.DtPrinter.Name = "DtPrinter"
        Me.DtPrinter.Size = New System.Drawing.Size(540, 24)
        Me.DtPrinter.TabIndex = 81
        '
        'Terminal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(755, 458)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.toolbar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Terminal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Terminal"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents DtTipDoc As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtDato1 As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents DtLp As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtTelefono As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtDato0 As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents TxtDato3 As TextBox
    Friend WithEvents DtAlmacen As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtDato2 As TextBox
    Friend WithEvents TxtDato4 As TextBox
    Friend WithEvents ChkEstado As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents Label13 As Label
    Friend WithEvents DtTamPaper As ComboBox
    Friend WithEvents Label12 As Label
    Friend WithEvents DtTipoPrinter As ComboBox
    Friend WithEvents Label11 As Label
    Friend WithEvents DtPrinter As ComboBox
    Friend WithEvents ChkOnly As CheckBox
    Friend WithEvents lblModo As Label
    Friend WithEvents DtModo As ComboBox
    Friend WithEvents GrpDispositivo As GroupBox
    Friend WithEvents GrpImpresion As GroupBox
    Friend WithEvents GrpPrevia As GroupBox
    Friend WithEvents DtPreview As ComboBox
    Friend WithEvents LblPreview As Label
    Friend WithEvents LblPistaPrevia As Label
    Friend WithEvents LblResumenImp As Label
    Friend WithEvents CmdProbarImp As Button
    Friend WithEvents ducop As DomainUpDown
    Friend WithEvents dutam As DomainUpDown
    Friend WithEvents Label14 As Label
    Friend WithEvents Label10 As Label
End Class
