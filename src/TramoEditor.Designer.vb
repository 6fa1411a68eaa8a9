<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TramoEditor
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
        Me.lblResp = New System.Windows.Forms.Label()
        Me.cboResponsable = New System.Windows.Forms.ComboBox()
        Me.lblModalidad = New System.Windows.Forms.Label()
        Me.lblVeh = New System.Windows.Forms.Label()
        Me.cboVehiculo = New System.Windows.Forms.ComboBox()
        Me.lblCho = New System.Windows.Forms.Label()
        Me.cboChofer = New System.Windows.Forms.ComboBox()
        Me.lblPar = New System.Windows.Forms.Label()
        Me.txtPartida = New System.Windows.Forms.TextBox()
        Me.lblLle = New System.Windows.Forms.Label()
        Me.txtLlegada = New System.Windows.Forms.TextBox()
        Me.lblFec = New System.Windows.Forms.Label()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.lblRecN = New System.Windows.Forms.Label()
        Me.txtRecogeNombre = New System.Windows.Forms.TextBox()
        Me.lblRecD = New System.Windows.Forms.Label()
        Me.txtRecogeDoc = New System.Windows.Forms.TextBox()
        Me.lblRecT = New System.Windows.Forms.Label()
        Me.txtRecogeTel = New System.Windows.Forms.TextBox()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblResp
        '
        Me.lblResp.AutoSize = True
        Me.lblResp.Location = New System.Drawing.Point(15, 23)
        Me.lblResp.Name = "lblResp"
        Me.lblResp.Text = "Responsable"
        '
        'cboResponsable
        '
        Me.cboResponsable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboResponsable.Location = New System.Drawing.Point(140, 19)
        Me.cboResponsable.Name = "cboResponsable"
        Me.cboResponsable.Size = New System.Drawing.Size(280, 21)
        Me.cboResponsable.TabIndex = 0
        '
        'lblModalidad
        '
        Me.lblModalidad.AutoSize = False
        Me.lblModalidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.lblModalidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lblModalidad.Font = New System.Drawing.Font("Segoe UI Semibold", 8.5!, System.Drawing.FontStyle.Bold)
        Me.lblModalidad.Location = New System.Drawing.Point(426, 19)
        Me.lblModalidad.Name = "lblModalidad"
        Me.lblModalidad.Size = New System.Drawing.Size(100, 22)
        Me.lblModalidad.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblModalidad.Text = "🏠 Privado (02)"
        '
        'lblVeh
        '
        Me.lblVeh.AutoSize = True
        Me.lblVeh.Location = New System.Drawing.Point(15, 55)
        Me.lblVeh.Name = "lblVeh"
        Me.lblVeh.Text = "Vehículo (placa)"
        '
        'cboVehiculo
        '
        Me.cboVehiculo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVehiculo.Location = New System.Drawing.Point(140, 51)
        Me.cboVehiculo.Name = "cboVehiculo"
        Me.cboVehiculo.Size = New System.Drawing.Size(280, 21)
        Me.cboVehiculo.TabIndex = 1
        '
        'lblCho
        '
        Me.lblCho.AutoSize = True
        Me.lblCho.Location = New System.Drawing.Point(15, 87)
        Me.lblCho.Name = "lblCho"
        Me.lblCho.Text = "Chofer"
        '
        'cboChofer
        '
        Me.cboChofer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChofer.Location = New System.Drawing.Point(140, 83)
        Me.cboChofer.Name = "cboChofer"
        Me.cboChofer.Size = New System.Drawing.Size(280, 21)
        Me.cboChofer.TabIndex = 2
        '
        'lblPar
        '
        Me.lblPar.AutoSize = True
        Me.lblPar.Location = New System.Drawing.Point(15, 119)
        Me.lblPar.Name = "lblPar"
        Me.lblPar.Text = "Partida (lugar)"
        '
        'txtPartida
        '
        Me.txtPartida.Location = New System.Drawing.Point(140, 116)
        Me.txtPartida.MaxLength = 250
        Me.txtPartida.Name = "txtPartida"
        Me.txtPartida.Size = New System.Drawing.Size(386, 20)
        Me.txtPartida.TabIndex = 3
        '
        'lblLle
        '
        Me.lblLle.AutoSize = True
        Me.lblLle.Location = New System.Drawing.Point(15, 147)
        Me.lblLle.Name = "lblLle"
        Me.lblLle.Text = "Llegada (lugar)"
        '
        'txtLlegada
        '
        Me.txtLlegada.Location = New System.Drawing.Point(140, 144)
        Me.txtLlegada.MaxLength = 250
        Me.txtLlegada.Name = "txtLlegada"
        Me.txtLlegada.Size = New System.Drawing.Size(386, 20)
        Me.txtLlegada.TabIndex = 4
        '
        'lblFec
        '
        Me.lblFec.AutoSize = True
        Me.lblFec.Location = New System.Drawing.Point(15, 178)
        Me.lblFec.Name = "lblFec"
        Me.lblFec.Text = "Fecha de traslado"
        '
        'dtpFecha
        '
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(140, 174)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(160, 20)
        Me.dtpFecha.TabIndex = 5
        '
        'lblRecN
        '
        Me.lblRecN.AutoSize = True
        Me.lblRecN.Location = New System.Drawing.Point(15, 210)
        Me.lblRecN.Name = "lblRecN"
        Me.lblRecN.Text = "Recibe (nombre)"
        '
        'txtRecogeNombre
        '
        Me.txtRecogeNombre.Location = New System.Drawing.Point(140, 207)
        Me.txtRecogeNombre.MaxLength = 150
        Me.txtRecogeNombre.Name = "txtRecogeNombre"
        Me.txtRecogeNombre.Size = New System.Drawing.Size(386, 20)
        Me.txtRecogeNombre.TabIndex = 6
        '
        'lblRecD
        '
        Me.lblRecD.AutoSize = True
        Me.lblRecD.Location = New System.Drawing.Point(15, 240)
        Me.lblRecD.Name = "lblRecD"
        Me.lblRecD.Text = "DNI"
        '
        'txtRecogeDoc
        '
        Me.txtRecogeDoc.Location = New System.Drawing.Point(140, 237)
        Me.txtRecogeDoc.MaxLength = 15
        Me.txtRecogeDoc.Name = "txtRecogeDoc"
        Me.txtRecogeDoc.Size = New System.Drawing.Size(110, 20)
        Me.txtRecogeDoc.TabIndex = 7
        '
        'lblRecT
        '
        Me.lblRecT.AutoSize = True
        Me.lblRecT.Location = New System.Drawing.Point(270, 240)
        Me.lblRecT.Name = "lblRecT"
        Me.lblRecT.Text = "Celular"
        '
        'txtRecogeTel
        '
        Me.txtRecogeTel.Location = New System.Drawing.Point(330, 237)
        Me.txtRecogeTel.MaxLength = 20
        Me.txtRecogeTel.Name = "txtRecogeTel"
        Me.txtRecogeTel.Size = New System.Drawing.Size(196, 20)
        Me.txtRecogeTel.TabIndex = 8
        '
        'btnAceptar
        '
        Me.btnAceptar.Location = New System.Drawing.Point(330, 280)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(90, 28)
        Me.btnAceptar.TabIndex = 9
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(436, 280)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(90, 28)
        Me.btnCancelar.TabIndex = 10
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'TramoEditor
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(541, 324)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.txtRecogeTel)
        Me.Controls.Add(Me.lblRecT)
        Me.Controls.Add(Me.txtRecogeDoc)
        Me.Controls.Add(Me.lblRecD)
        Me.Controls.Add(Me.txtRecogeNombre)
        Me.Controls.Add(Me.lblRecN)
        Me.Controls.Add(Me.dtpFecha)
        Me.Controls.Add(Me.lblFec)
        Me.Controls.Add(Me.txtLlegada)
        Me.Controls.Add(Me.lblLle)
        Me.Controls.Add(Me.txtPartida)
        Me.Controls.Add(Me.lblPar)
        Me.Controls.Add(Me.cboChofer)
        Me.Controls.Add(Me.lblCho)
        Me.Controls.Add(Me.cboVehiculo)
        Me.Controls.Add(Me.lblVeh)
        Me.Controls.Add(Me.lblModalidad)
        Me.Controls.Add(Me.cboResponsable)
        Me.Controls.Add(Me.lblResp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TramoEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tramo del traslado"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblResp As System.Windows.Forms.Label
    Friend WithEvents cboResponsable As System.Windows.Forms.ComboBox
    Friend WithEvents lblModalidad As System.Windows.Forms.Label
    Friend WithEvents lblVeh As System.Windows.Forms.Label
    Friend WithEvents cboVehiculo As System.Windows.Forms.ComboBox
    Friend WithEvents lblCho As System.Windows.Forms.Label
    Friend WithEvents cboChofer As System.Windows.Forms.ComboBox
    Friend WithEvents lblPar As System.Windows.Forms.Label
    Friend WithEvents txtPartida As System.Windows.Forms.TextBox
    Friend WithEvents lblLle As System.Windows.Forms.Label
    Friend WithEvents txtLlegada As System.Windows.Forms.TextBox
    Friend WithEvents lblFec As System.Windows.Forms.Label
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblRecN As System.Windows.Forms.Label
    Friend WithEvents txtRecogeNombre As System.Windows.Forms.TextBox
    Friend WithEvents lblRecD As System.Windows.Forms.Label
    Friend WithEvents txtRecogeDoc As System.Windows.Forms.TextBox
    Friend WithEvents lblRecT As System.Windows.Forms.Label
    Friend WithEvents txtRecogeTel As System.Windows.Forms.TextBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
End Class
