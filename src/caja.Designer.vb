<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class caja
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(caja))
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblSerie = New System.Windows.Forms.Label()
        Me.Lblfecha = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblHora = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtMonto = New System.Windows.Forms.TextBox()
        Me.LblEstado = New System.Windows.Forms.Label()
        Me.Lblid = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.CmdAceptar = New System.Windows.Forms.Button()
        Me.LblResponsable = New System.Windows.Forms.Label()
        Me.cboResponsable = New System.Windows.Forms.ComboBox()
        Me.Ch = New System.Windows.Forms.DataVisualization.Charting.Chart()
        CType(Me.Ch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(38, 89)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Serie"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblSerie
        '
        Me.LblSerie.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSerie.Location = New System.Drawing.Point(129, 88)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(83, 31)
        Me.LblSerie.TabIndex = 1
        Me.LblSerie.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Lblfecha
        '
        Me.Lblfecha.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lblfecha.Location = New System.Drawing.Point(129, 132)
        Me.Lblfecha.Name = "Lblfecha"
        Me.Lblfecha.Size = New System.Drawing.Size(174, 31)
        Me.Lblfecha.TabIndex = 3
        Me.Lblfecha.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(38, 133)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 30)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Fecha"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHora
        '
        Me.lblHora.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHora.Location = New System.Drawing.Point(129, 173)
        Me.lblHora.Name = "lblHora"
        Me.lblHora.Size = New System.Drawing.Size(174, 31)
        Me.lblHora.TabIndex = 5
        Me.lblHora.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(38, 174)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 30)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Hora"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(38, 217)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(85, 30)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Monto"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtMonto
        '
        Me.TxtMonto.Enabled = False
        Me.TxtMonto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMonto.Location = New System.Drawing.Point(129, 217)
        Me.TxtMonto.Name = "TxtMonto"
        Me.TxtMonto.Size = New System.Drawing.Size(171, 30)
        Me.TxtMonto.TabIndex = 7
        Me.TxtMonto.Text = "0.00"
        Me.TxtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LblEstado
        '
        Me.LblEstado.AutoSize = True
        Me.LblEstado.Location = New System.Drawing.Point(129, 271)
        Me.LblEstado.Name = "LblEstado"
        Me.LblEstado.Size = New System.Drawing.Size(59, 17)
        Me.LblEstado.TabIndex = 10
        Me.LblEstado.Text = "Cerrado"
        '
        'Lblid
        '
        Me.Lblid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lblid.Location = New System.Drawing.Point(129, 44)
        Me.Lblid.Name = "Lblid"
        Me.Lblid.Size = New System.Drawing.Size(83, 31)
        Me.Lblid.TabIndex = 12
        Me.Lblid.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(38, 45)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 30)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "ID"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CmdSalir
        '
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdSalir.Location = New System.Drawing.Point(295, 345)
        Me.CmdSalir.Margin = New System.Windows.Forms.Padding(4)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(225, 64)
        Me.CmdSalir.TabIndex = 228
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'CmdAceptar
        '
        Me.CmdAceptar.Image = CType(resources.GetObject("CmdAceptar.Image"), System.Drawing.Image)
        Me.CmdAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdAceptar.Location = New System.Drawing.Point(41, 345)
        Me.CmdAceptar.Margin = New System.Windows.Forms.Padding(4)
        Me.CmdAceptar.Name = "CmdAceptar"
        Me.CmdAceptar.Size = New System.Drawing.Size(246, 64)
        Me.CmdAceptar.TabIndex = 227
        Me.CmdAceptar.Text = "    Guardar"
        Me.CmdAceptar.UseVisualStyleBackColor = True
        '
        'LblResponsable
        '
        Me.LblResponsable.Location = New System.Drawing.Point(38, 300)
        Me.LblResponsable.Name = "LblResponsable"
        Me.LblResponsable.Size = New System.Drawing.Size(85, 30)
        Me.LblResponsable.TabIndex = 13
        Me.LblResponsable.Text = "Responsable"
        Me.LblResponsable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboResponsable
        '
        Me.cboResponsable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboResponsable.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboResponsable.FormattingEnabled = True
        Me.cboResponsable.Location = New System.Drawing.Point(129, 300)
        Me.cboResponsable.Name = "cboResponsable"
        Me.cboResponsable.Size = New System.Drawing.Size(280, 28)
        Me.cboResponsable.TabIndex = 14
        '
        'Ch
        '
        ChartArea1.Name = "ChartArea1"
        Me.Ch.ChartAreas.Add(ChartArea1)
        Me.Ch.Location = New System.Drawing.Point(450, 12)
        Me.Ch.Name = "Ch"
        Me.Ch.Size = New System.Drawing.Size(723, 422)
        Me.Ch.TabIndex = 229
        Me.Ch.Text = "Chart1"
        Me.Ch.Visible = False
        '
        'caja
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(544, 446)
        Me.Controls.Add(Me.CmdSalir)
        Me.Controls.Add(Me.Ch)
        Me.Controls.Add(Me.cboResponsable)
        Me.Controls.Add(Me.LblResponsable)
        Me.Controls.Add(Me.CmdAceptar)
        Me.Controls.Add(Me.Lblid)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.LblEstado)
        Me.Controls.Add(Me.TxtMonto)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblHora)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Lblfecha)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LblSerie)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "caja"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Apertu y cierre diario de caja"
        CType(Me.Ch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents LblSerie As Label
    Friend WithEvents Lblfecha As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents lblHora As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtMonto As TextBox
    Friend WithEvents LblEstado As Label
    Friend WithEvents Lblid As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents CmdSalir As Button
    Friend WithEvents CmdAceptar As Button
    Friend WithEvents LblResponsable As Label
    Friend WithEvents cboResponsable As ComboBox
    Friend WithEvents Ch As System.Windows.Forms.DataVisualization.Charting.Chart
End Class
