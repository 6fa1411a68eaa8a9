<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Gastos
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Gastos))
        Me.Lblid = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtMonto = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Lblfecha = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DtMetodo = New MetroFramework.Controls.MetroComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.DtTipo = New MetroFramework.Controls.MetroComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtSerie = New System.Windows.Forms.TextBox()
        Me.TxtCorre = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Txtref = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.LblSec = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.OptSalida = New System.Windows.Forms.RadioButton()
        Me.OptIngreso = New System.Windows.Forms.RadioButton()
        Me.LstDeta = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblTotal = New System.Windows.Forms.Label()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LblEfectivo = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.LblDigital = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.LblGastos = New System.Windows.Forms.Label()
        Me.ToolStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Lblid
        '
        Me.Lblid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lblid.Location = New System.Drawing.Point(347, 4)
        Me.Lblid.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lblid.Name = "Lblid"
        Me.Lblid.Size = New System.Drawing.Size(209, 25)
        Me.Lblid.TabIndex = 0
        Me.Lblid.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(227, 6)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(109, 20)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "ID Caja"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtMonto
        '
        Me.TxtMonto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMonto.Location = New System.Drawing.Point(126, 210)
        Me.TxtMonto.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtMonto.Name = "TxtMonto"
        Me.TxtMonto.Size = New System.Drawing.Size(210, 26)
        Me.TxtMonto.TabIndex = 6
        Me.TxtMonto.Text = "0.00"
        Me.TxtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(13, 212)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 24)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "Monto"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Lblfecha
        '
        Me.Lblfecha.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lblfecha.Location = New System.Drawing.Point(347, 66)
        Me.Lblfecha.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Lblfecha.Name = "Lblfecha"
        Me.Lblfecha.Size = New System.Drawing.Size(209, 25)
        Me.Lblfecha.TabIndex = 2
        Me.Lblfecha.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(227, 65)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 24)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Fecha"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DtMetodo
        '
        Me.DtMetodo.FontSize = MetroFramework.MetroComboBoxSize.Small
        Me.DtMetodo.FontWeight = MetroFramework.MetroComboBoxWeight.Light
        Me.DtMetodo.FormattingEnabled = True
        Me.DtMetodo.ItemHeight = 19
        Me.DtMetodo.Location = New System.Drawing.Point(126, 94)
        Me.DtMetodo.Name = "DtMetodo"
        Me.DtMetodo.Size = New System.Drawing.Size(210, 25)
        Me.DtMetodo.TabIndex = 2
        Me.DtMetodo.UseSelectable = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(1, 94)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 24)
        Me.Label2.TabIndex = 55
        Me.Label2.Text = "Clase movimiento"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(2, 125)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 24)
        Me.Label4.TabIndex = 57
        Me.Label4.Text = "Tipo de comprobante"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DtTipo
        '
        Me.DtTipo.FontSize = MetroFramework.MetroComboBoxSize.Small
        Me.DtTipo.FontWeight = MetroFramework.MetroComboBoxWeight.Light
        Me.DtTipo.FormattingEnabled = True
        Me.DtTipo.ItemHeight = 19
        Me.DtTipo.Location = New System.Drawing.Point(126, 125)
        Me.DtTipo.Name = "DtTipo"
        Me.DtTipo.Size = New System.Drawing.Size(210, 25)
        Me.DtTipo.TabIndex = 3
        Me.DtTipo.UseSelectable = True
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(13, 155)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(52, 24)
        Me.Label7.TabIndex = 58
        Me.Label7.Text = "Serie"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtSerie
        '
        Me.TxtSerie.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSerie.Location = New System.Drawing.Point(126, 156)
        Me.TxtSerie.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtSerie.MaxLength = 4
        Me.TxtSerie.Name = "TxtSerie"
        Me.TxtSerie.Size = New System.Drawing.Size(210, 23)
        Me.TxtSerie.TabIndex = 4
        Me.TxtSerie.Text = "1"
        '
        'TxtCorre
        '
        Me.TxtCorre.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCorre.Location = New System.Drawing.Point(126, 183)
        Me.TxtCorre.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCorre.MaxLength = 10
        Me.TxtCorre.Name = "TxtCorre"
        Me.TxtCorre.Size = New System.Drawing.Size(210, 23)
        Me.TxtCorre.TabIndex = 5
        Me.TxtCorre.Text = "1"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(13, 183)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(63, 24)
        Me.Label8.TabIndex = 60
        Me.Label8.Text = "Correlativo"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Txtref
        '
        Me.Txtref.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txtref.Location = New System.Drawing.Point(126, 240)
        Me.Txtref.Margin = New System.Windows.Forms.Padding(2)
        Me.Txtref.MaxLength = 50
        Me.Txtref.Multiline = True
        Me.Txtref.Name = "Txtref"
        Me.Txtref.Size = New System.Drawing.Size(430, 60)
        Me.Txtref.TabIndex = 7
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(13, 254)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 24)
        Me.Label9.TabIndex = 62
        Me.Label9.Text = "Referencia"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblSec
        '
        Me.LblSec.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSec.Location = New System.Drawing.Point(347, 34)
        Me.LblSec.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblSec.Name = "LblSec"
        Me.LblSec.Size = New System.Drawing.Size(209, 25)
        Me.LblSec.TabIndex = 63
        Me.LblSec.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(227, 39)
        Me.Label10.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(109, 16)
        Me.Label10.TabIndex = 64
        Me.Label10.Text = "Secuencia"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar, Me.ToolStripSeparator1, Me.btnExcel})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(571, 27)
        Me.ToolStrip.TabIndex = 67
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnGuardar
        '
        Me.btnGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(24, 36)
        Me.btnGuardar.Text = "➕ New"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.LblGastos)
        Me.Panel1.Controls.Add(Me.Label13)
        Me.Panel1.Controls.Add(Me.LblDigital)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.LblEfectivo)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LblTotal)
        Me.Panel1.Controls.Add(Me.OptSalida)
        Me.Panel1.Controls.Add(Me.OptIngreso)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Lblfecha)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.TxtMonto)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Lblid)
        Me.Panel1.Controls.Add(Me.LblSec)
        Me.Panel1.Controls.Add(Me.DtMetodo)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Txtref)
        Me.Panel1.Controls.Add(Me.DtTipo)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.TxtCorre)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.TxtSerie)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 27)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(571, 304)
        Me.Panel1.TabIndex = 68
        '
        'OptSalida
        '
        Me.OptSalida.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptSalida.FlatAppearance.BorderSize = 0
        Me.OptSalida.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OptSalida.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.OptSalida.Location = New System.Drawing.Point(4, 51)
        Me.OptSalida.Margin = New System.Windows.Forms.Padding(4)
        Me.OptSalida.Name = "OptSalida"
        Me.OptSalida.Size = New System.Drawing.Size(217, 40)
        Me.OptSalida.TabIndex = 66
        Me.OptSalida.Text = "Salida de dinero de caja"
        Me.OptSalida.UseVisualStyleBackColor = True
        '
        'OptIngreso
        '
        Me.OptIngreso.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptIngreso.Checked = True
        Me.OptIngreso.FlatAppearance.BorderSize = 0
        Me.OptIngreso.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OptIngreso.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.OptIngreso.Location = New System.Drawing.Point(4, 4)
        Me.OptIngreso.Margin = New System.Windows.Forms.Padding(4)
        Me.OptIngreso.Name = "OptIngreso"
        Me.OptIngreso.Size = New System.Drawing.Size(217, 40)
        Me.OptIngreso.TabIndex = 65
        Me.OptIngreso.TabStop = True
        Me.OptIngreso.Text = "Ingreso de dinero a caja"
        Me.OptIngreso.UseVisualStyleBackColor = True
        '
        'LstDeta
        '
        Me.LstDeta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstDeta.HideSelection = False
        Me.LstDeta.Location = New System.Drawing.Point(0, 331)
        Me.LstDeta.Margin = New System.Windows.Forms.Padding(2)
        Me.LstDeta.Name = "LstDeta"
        Me.LstDeta.Size = New System.Drawing.Size(571, 278)
        Me.LstDeta.TabIndex = 69
        Me.LstDeta.UseCompatibleStateImageBehavior = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(340, 187)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 24)
        Me.Label1.TabIndex = 68
        Me.Label1.Text = "Total"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblTotal
        '
        Me.LblTotal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTotal.Location = New System.Drawing.Point(418, 187)
        Me.LblTotal.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Size = New System.Drawing.Size(138, 25)
        Me.LblTotal.TabIndex = 67
        Me.LblTotal.Text = "0.00"
        Me.LblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(340, 154)
        Me.Label13.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(74, 24)
        Me.Label13.TabIndex = 72
        Me.Label13.Text = "Gastos"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblGastos
        '
        Me.LblGastos.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblGastos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblGastos.ForeColor = System.Drawing.Color.Firebrick
        Me.LblGastos.Location = New System.Drawing.Point(418, 154)
        Me.LblGastos.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblGastos.Name = "LblGastos"
        Me.LblGastos.Size = New System.Drawing.Size(138, 25)
        Me.LblGastos.TabIndex = 73
        Me.LblGastos.Text = "0.00"
        Me.LblGastos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(24, 36)
        Me.btnExcel.Text = "📗 Excel"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(340, 94)
        Me.Label11.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(74, 24)
        Me.Label11.TabIndex = 70
        Me.Label11.Text = "Efectivo"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblEfectivo
        '
        Me.LblEfectivo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblEfectivo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblEfectivo.Location = New System.Drawing.Point(418, 94)
        Me.LblEfectivo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblEfectivo.Name = "LblEfectivo"
        Me.LblEfectivo.Size = New System.Drawing.Size(138, 25)
        Me.LblEfectivo.TabIndex = 69
        Me.LblEfectivo.Text = "0.00"
        Me.LblEfectivo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(340, 124)
        Me.Label12.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(74, 24)
        Me.Label12.TabIndex = 72
        Me.Label12.Text = "Digital"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblDigital
        '
        Me.LblDigital.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDigital.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDigital.Location = New System.Drawing.Point(418, 124)
        Me.LblDigital.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblDigital.Name = "LblDigital"
        Me.LblDigital.Size = New System.Drawing.Size(138, 25)
        Me.LblDigital.TabIndex = 71
        Me.LblDigital.Text = "0.00"
        Me.LblDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Gastos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(571, 609)
        Me.Controls.Add(Me.LstDeta)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Gastos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Movimientos de caja"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Lblid As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtMonto As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Lblfecha As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents DtMetodo As MetroFramework.Controls.MetroComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents DtTipo As MetroFramework.Controls.MetroComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TxtSerie As TextBox
    Friend WithEvents TxtCorre As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Txtref As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents LblSec As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LstDeta As ListView
    Friend WithEvents btnGuardar As ToolStripButton
    Friend WithEvents OptIngreso As RadioButton
    Friend WithEvents OptSalida As RadioButton
    Friend WithEvents Label1 As Label
    Friend WithEvents LblTotal As Label
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents Label12 As Label
    Friend WithEvents LblDigital As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents LblEfectivo As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents LblGastos As Label
End Class
