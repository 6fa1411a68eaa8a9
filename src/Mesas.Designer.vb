<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Mesas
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Mesas))
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.panSearch = New System.Windows.Forms.Panel()
        Me.CmdNuevo = New System.Windows.Forms.Button()
        Me.CmdBuscar = New System.Windows.Forms.Button()
        Me.CmdExportar = New System.Windows.Forms.Button()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtNom = New Qios.DevSuite.Components.QTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtId = New Qios.DevSuite.Components.QTextBox()
        Me.panSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstDetalle.Location = New System.Drawing.Point(0, 77)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(800, 373)
        Me.LstDetalle.TabIndex = 29
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'panSearch
        '
        Me.panSearch.Controls.Add(Me.CmdNuevo)
        Me.panSearch.Controls.Add(Me.CmdBuscar)
        Me.panSearch.Controls.Add(Me.CmdExportar)
        Me.panSearch.Controls.Add(Me.CmdSalir)
        Me.panSearch.Controls.Add(Me.Label6)
        Me.panSearch.Controls.Add(Me.TxtNom)
        Me.panSearch.Controls.Add(Me.Label4)
        Me.panSearch.Controls.Add(Me.TxtId)
        Me.panSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSearch.Location = New System.Drawing.Point(0, 0)
        Me.panSearch.Name = "panSearch"
        Me.panSearch.Size = New System.Drawing.Size(800, 77)
        Me.panSearch.TabIndex = 28
        '
        'CmdNuevo
        '
        Me.CmdNuevo.Dock = System.Windows.Forms.DockStyle.Right
        Me.CmdNuevo.FlatAppearance.BorderSize = 0
        Me.CmdNuevo.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.CmdNuevo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CmdNuevo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdNuevo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdNuevo.ForeColor = System.Drawing.Color.Black
        Me.CmdNuevo.Image = CType(resources.GetObject("CmdNuevo.Image"), System.Drawing.Image)
        Me.CmdNuevo.Location = New System.Drawing.Point(500, 0)
        Me.CmdNuevo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CmdNuevo.Name = "CmdNuevo"
        Me.CmdNuevo.Size = New System.Drawing.Size(75, 77)
        Me.CmdNuevo.TabIndex = 53
        Me.CmdNuevo.Text = "Nuevo"
        Me.CmdNuevo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CmdNuevo.UseVisualStyleBackColor = True
        '
        'CmdBuscar
        '
        Me.CmdBuscar.Dock = System.Windows.Forms.DockStyle.Right
        Me.CmdBuscar.FlatAppearance.BorderSize = 0
        Me.CmdBuscar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.CmdBuscar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CmdBuscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdBuscar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBuscar.ForeColor = System.Drawing.Color.Black
        Me.CmdBuscar.Image = CType(resources.GetObject("CmdBuscar.Image"), System.Drawing.Image)
        Me.CmdBuscar.Location = New System.Drawing.Point(575, 0)
        Me.CmdBuscar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CmdBuscar.Name = "CmdBuscar"
        Me.CmdBuscar.Size = New System.Drawing.Size(75, 77)
        Me.CmdBuscar.TabIndex = 52
        Me.CmdBuscar.Text = "Buscar"
        Me.CmdBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CmdBuscar.UseVisualStyleBackColor = True
        '
        'CmdExportar
        '
        Me.CmdExportar.Dock = System.Windows.Forms.DockStyle.Right
        Me.CmdExportar.Enabled = False
        Me.CmdExportar.FlatAppearance.BorderSize = 0
        Me.CmdExportar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.CmdExportar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CmdExportar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdExportar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdExportar.ForeColor = System.Drawing.Color.Black
        Me.CmdExportar.Image = CType(resources.GetObject("CmdExportar.Image"), System.Drawing.Image)
        Me.CmdExportar.Location = New System.Drawing.Point(650, 0)
        Me.CmdExportar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CmdExportar.Name = "CmdExportar"
        Me.CmdExportar.Size = New System.Drawing.Size(75, 77)
        Me.CmdExportar.TabIndex = 51
        Me.CmdExportar.Text = "Exportar"
        Me.CmdExportar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CmdExportar.UseVisualStyleBackColor = True
        '
        'CmdSalir
        '
        Me.CmdSalir.Dock = System.Windows.Forms.DockStyle.Right
        Me.CmdSalir.FlatAppearance.BorderSize = 0
        Me.CmdSalir.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.CmdSalir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CmdSalir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSalir.ForeColor = System.Drawing.Color.Black
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.Location = New System.Drawing.Point(725, 0)
        Me.CmdSalir.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(75, 77)
        Me.CmdSalir.TabIndex = 47
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CmdSalir.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 44)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(58, 17)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Nombre"
        '
        'TxtNom
        '
        Me.TxtNom.Location = New System.Drawing.Point(180, 41)
        Me.TxtNom.Name = "TxtNom"
        Me.TxtNom.Size = New System.Drawing.Size(449, 22)
        Me.TxtNom.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Id"
        '
        'TxtId
        '
        Me.TxtId.Location = New System.Drawing.Point(180, 13)
        Me.TxtId.Name = "TxtId"
        Me.TxtId.Size = New System.Drawing.Size(158, 22)
        Me.TxtId.TabIndex = 3
        '
        'Mesas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.panSearch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Mesas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mesas"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.panSearch.ResumeLayout(False)
        Me.panSearch.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents panSearch As Panel
    Private WithEvents CmdNuevo As Button
    Private WithEvents CmdBuscar As Button
    Private WithEvents CmdExportar As Button
    Private WithEvents CmdSalir As Button
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtNom As Qios.DevSuite.Components.QTextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtId As Qios.DevSuite.Components.QTextBox
End Class
