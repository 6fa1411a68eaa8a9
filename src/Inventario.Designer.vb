<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Inventario
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Inventario))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CmdNuevo = New System.Windows.Forms.ToolStripButton()
        Me.CmdEditar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.CmdGuardar = New System.Windows.Forms.ToolStripButton()
        Me.CmdPrint = New System.Windows.Forms.ToolStripButton()
        Me.btnImportacion = New System.Windows.Forms.ToolStripButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtRef3 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtRef2 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtRef1 = New System.Windows.Forms.TextBox()
        Me.DtClase = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.DtTipo = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.DtDest = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtDato2 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.DtAlm = New System.Windows.Forms.ComboBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TxtComent = New System.Windows.Forms.TextBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblSub = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.ToolStrip.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdNuevo, Me.CmdEditar, Me.ToolStripSeparator4, Me.CmdGuardar, Me.CmdPrint, Me.btnImportacion})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(978, 27)
        Me.ToolStrip.TabIndex = 30
        Me.ToolStrip.Text = "ToolStrip1"
        '
        'CmdNuevo
        '
        Me.CmdNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdNuevo.Enabled = False
        Me.CmdNuevo.Name = "CmdNuevo"
        Me.CmdNuevo.Size = New System.Drawing.Size(24, 36)
        Me.CmdNuevo.Text = "➕ Nuevo Item"
        '
        'CmdEditar
        '
        Me.CmdEditar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdEditar.Enabled = False
        Me.CmdEditar.Name = "CmdEditar"
        Me.CmdEditar.Size = New System.Drawing.Size(24, 36)
        Me.CmdEditar.Text = "✏ Editar Item"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 27)
        '
        'CmdGuardar
        '
        Me.CmdGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdGuardar.Enabled = False
        Me.CmdGuardar.Name = "CmdGuardar"
        Me.CmdGuardar.Size = New System.Drawing.Size(24, 36)
        Me.CmdGuardar.Text = "💾 Guardar"
        '
        'CmdPrint
        '
        Me.CmdPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdPrint.Enabled = False
        Me.CmdPrint.Name = "CmdPrint"
        Me.CmdPrint.Size = New System.Drawing.Size(24, 36)
        Me.CmdPrint.Text = "🖨 Imprimir Documento"
        '
        'btnImportacion
        '
        Me.btnImportacion.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnImportacion.Name = "btnImportacion"
        Me.btnImportacion.Size = New System.Drawing.Size(24, 36)
        Me.btnImportacion.Text = "💰 Valorizar importación"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(490, 84)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 13)
        Me.Label6.TabIndex = 112
        Me.Label6.Text = "Referencia 3"
        '
        'TxtRef3
        '
        Me.TxtRef3.Location = New System.Drawing.Point(626, 81)
        Me.TxtRef3.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtRef3.Name = "TxtRef3"
        Me.TxtRef3.Size = New System.Drawing.Size(335, 20)
        Me.TxtRef3.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(490, 61)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 13)
        Me.Label5.TabIndex = 110
        Me.Label5.Text = "Referencia 2"
        '
        'TxtRef2
        '
        Me.TxtRef2.Location = New System.Drawing.Point(626, 58)
        Me.TxtRef2.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtRef2.Name = "TxtRef2"
        Me.TxtRef2.Size = New System.Drawing.Size(335, 20)
        Me.TxtRef2.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(490, 38)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(68, 13)
        Me.Label4.TabIndex = 108
        Me.Label4.Text = "Referencia 1"
        '
        'TxtRef1
        '
        Me.TxtRef1.Location = New System.Drawing.Point(626, 35)
        Me.TxtRef1.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtRef1.Name = "TxtRef1"
        Me.TxtRef1.Size = New System.Drawing.Size(335, 20)
        Me.TxtRef1.TabIndex = 6
        '
        'DtClase
        '
        Me.DtClase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtClase.FormattingEnabled = True
        Me.DtClase.Items.AddRange(New Object() {"Ingreso", "Salida"})
        Me.DtClase.Location = New System.Drawing.Point(176, 32)
        Me.DtClase.Margin = New System.Windows.Forms.Padding(4)
        Me.DtClase.Name = "DtClase"
        Me.DtClase.Size = New System.Drawing.Size(284, 21)
        Me.DtClase.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 33)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 13)
        Me.Label2.TabIndex = 106
        Me.Label2.Text = "Clase de operación"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(18, 107)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(93, 13)
        Me.Label13.TabIndex = 40
        Me.Label13.Text = "Tipo de operación"
        '
        'DtTipo
        '
        Me.DtTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtTipo.FormattingEnabled = True
        Me.DtTipo.Location = New System.Drawing.Point(175, 104)
        Me.DtTipo.Margin = New System.Windows.Forms.Padding(4)
        Me.DtTipo.Name = "DtTipo"
        Me.DtTipo.Size = New System.Drawing.Size(284, 21)
        Me.DtTipo.TabIndex = 4
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(490, 12)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(85, 13)
        Me.Label12.TabIndex = 38
        Me.Label12.Text = "Almacén destino"
        '
        'DtDest
        '
        Me.DtDest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtDest.FormattingEnabled = True
        Me.DtDest.Location = New System.Drawing.Point(626, 8)
        Me.DtDest.Margin = New System.Windows.Forms.Padding(4)
        Me.DtDest.Name = "DtDest"
        Me.DtDest.Size = New System.Drawing.Size(335, 21)
        Me.DtDest.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 61)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Número de voucher"
        '
        'TxtDato2
        '
        Me.TxtDato2.Location = New System.Drawing.Point(176, 58)
        Me.TxtDato2.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato2.Name = "TxtDato2"
        Me.TxtDato2.Size = New System.Drawing.Size(204, 20)
        Me.TxtDato2.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 84)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Fecha"
        '
        'TxtDesde
        '
        Me.TxtDesde.Checked = False
        Me.TxtDesde.CustomFormat = "dd/MM/yyyy HH:mm:ss"
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.TxtDesde.Location = New System.Drawing.Point(175, 81)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(205, 20)
        Me.TxtDesde.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(18, 7)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(95, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Almacén de origen"
        '
        'DtAlm
        '
        Me.DtAlm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtAlm.FormattingEnabled = True
        Me.DtAlm.Location = New System.Drawing.Point(176, 7)
        Me.DtAlm.Margin = New System.Windows.Forms.Padding(4)
        Me.DtAlm.Name = "DtAlm"
        Me.DtAlm.Size = New System.Drawing.Size(284, 21)
        Me.DtAlm.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(0, 27)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(978, 165)
        Me.TabControl1.TabIndex = 32
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.Transparent
        Me.TabPage1.Controls.Add(Me.DtAlm)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.TxtRef3)
        Me.TabPage1.Controls.Add(Me.TxtDesde)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.TxtRef2)
        Me.TabPage1.Controls.Add(Me.TxtDato2)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.TxtRef1)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.DtTipo)
        Me.TabPage1.Controls.Add(Me.DtDest)
        Me.TabPage1.Controls.Add(Me.DtClase)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(970, 139)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Datos"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TxtComent)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(970, 139)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Comentarios"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TxtComent
        '
        Me.TxtComent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtComent.Location = New System.Drawing.Point(3, 3)
        Me.TxtComent.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtComent.Multiline = True
        Me.TxtComent.Name = "TxtComent"
        Me.TxtComent.Size = New System.Drawing.Size(964, 133)
        Me.TxtComent.TabIndex = 15
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.LblSub})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 493)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(978, 24)
        Me.StatusStrip1.TabIndex = 115
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(65, 19)
        Me.ToolStripStatusLabel1.Text = "Valor Venta"
        '
        'LblSub
        '
        Me.LblSub.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblSub.Name = "LblSub"
        Me.LblSub.Size = New System.Drawing.Size(37, 19)
        Me.LblSub.Text = "0.00"
        Me.LblSub.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 192)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(4)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(978, 301)
        Me.LstDetalle.TabIndex = 116
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'Inventario
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(978, 517)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ToolStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Inventario"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Voucher de inventario"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents CmdNuevo As ToolStripButton
    Friend WithEvents CmdEditar As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents CmdGuardar As ToolStripButton
    Friend WithEvents CmdPrint As ToolStripButton
    Friend WithEvents btnImportacion As ToolStripButton
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtRef3 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtRef2 As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtRef1 As TextBox
    Friend WithEvents DtClase As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents DtTipo As ComboBox
    Friend WithEvents Label12 As Label
    Friend WithEvents DtDest As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtDato2 As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label7 As Label
    Friend WithEvents DtAlm As ComboBox
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TxtComent As TextBox
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents LblSub As ToolStripStatusLabel
    Friend WithEvents LstDetalle As ListView
End Class
