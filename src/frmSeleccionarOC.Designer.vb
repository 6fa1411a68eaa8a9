<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSeleccionarOC
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        TableLayoutPanel1 = New TableLayoutPanel()
        pnlSuperior = New Panel()
        lblBuscar = New Label()
        txtBuscar = New TextBox()
        btnActualizar = New Button()
        GroupBox1 = New GroupBox()
        sgOC = New SourceGrid.Grid()
        Panel1 = New Panel()
        lblContador = New Label()
        btnSeleccionar = New Button()
        btnCancelar = New Button()
        TableLayoutPanel1.SuspendLayout()
        pnlSuperior.SuspendLayout()
        GroupBox1.SuspendLayout()
        Panel1.SuspendLayout()
        SuspendLayout()
        ' 
        ' TableLayoutPanel1
        ' 
        TableLayoutPanel1.ColumnCount = 1
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TableLayoutPanel1.Controls.Add(pnlSuperior, 0, 0)
        TableLayoutPanel1.Controls.Add(GroupBox1, 0, 1)
        TableLayoutPanel1.Controls.Add(Panel1, 0, 2)
        TableLayoutPanel1.Dock = DockStyle.Fill
        TableLayoutPanel1.Location = New Point(0, 0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 3
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 52F))
        TableLayoutPanel1.Size = New Size(857, 433)
        TableLayoutPanel1.TabIndex = 0
        ' 
        ' pnlSuperior
        ' 
        pnlSuperior.Controls.Add(lblBuscar)
        pnlSuperior.Controls.Add(txtBuscar)
        pnlSuperior.Controls.Add(btnActualizar)
        pnlSuperior.Dock = DockStyle.Fill
        pnlSuperior.Location = New Point(3, 3)
        pnlSuperior.Name = "pnlSuperior"
        pnlSuperior.Size = New Size(851, 34)
        pnlSuperior.TabIndex = 2
        ' 
        ' lblBuscar
        ' 
        lblBuscar.AutoSize = True
        lblBuscar.Location = New Point(10, 10)
        lblBuscar.Name = "lblBuscar"
        lblBuscar.Size = New Size(43, 13)
        lblBuscar.TabIndex = 0
        lblBuscar.Text = "Buscar:"
        ' 
        ' txtBuscar
        ' 
        txtBuscar.Location = New Point(60, 7)
        txtBuscar.Name = "txtBuscar"
        txtBuscar.Size = New Size(200, 20)
        txtBuscar.TabIndex = 1
        ' 
        ' btnActualizar
        ' 
        btnActualizar.Location = New Point(270, 6)
        btnActualizar.Name = "btnActualizar"
        btnActualizar.Size = New Size(80, 23)
        btnActualizar.TabIndex = 2
        btnActualizar.Text = "🔄 Actualizar"
        btnActualizar.UseVisualStyleBackColor = True
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(sgOC)
        GroupBox1.Dock = DockStyle.Fill
        GroupBox1.Location = New Point(3, 43)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(851, 335)
        GroupBox1.TabIndex = 0
        GroupBox1.TabStop = False
        GroupBox1.Text = "Seleccione una Orden de Compra para Recepción"
        ' 
        ' sgOC
        ' 
        sgOC.Dock = DockStyle.Fill
        sgOC.Location = New Point(3, 16)
        sgOC.Name = "sgOC"
        sgOC.Size = New Size(845, 316)
        sgOC.TabIndex = 0
        ' 
        ' Panel1
        ' 
        Panel1.Controls.Add(lblContador)
        Panel1.Controls.Add(btnSeleccionar)
        Panel1.Controls.Add(btnCancelar)
        Panel1.Dock = DockStyle.Fill
        Panel1.Location = New Point(3, 384)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(851, 46)
        Panel1.TabIndex = 1
        ' 
        ' lblContador
        ' 
        lblContador.AutoSize = True
        lblContador.Location = New Point(10, 17)
        lblContador.Name = "lblContador"
        lblContador.Size = New Size(0, 13)
        lblContador.TabIndex = 2
        ' 
        ' btnSeleccionar
        ' 
        btnSeleccionar.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnSeleccionar.Location = New Point(671, 8)
        btnSeleccionar.Name = "btnSeleccionar"
        btnSeleccionar.Size = New Size(86, 30)
        btnSeleccionar.TabIndex = 1
        btnSeleccionar.Text = "✅ Seleccionar"
        btnSeleccionar.TextImageRelation = TextImageRelation.ImageBeforeText
        btnSeleccionar.UseVisualStyleBackColor = True
        ' 
        ' btnCancelar
        ' 
        btnCancelar.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancelar.Location = New Point(762, 8)
        btnCancelar.Name = "btnCancelar"
        btnCancelar.Size = New Size(86, 30)
        btnCancelar.TabIndex = 0
        btnCancelar.Text = "✖ Cancelar"
        btnCancelar.TextImageRelation = TextImageRelation.ImageBeforeText
        btnCancelar.UseVisualStyleBackColor = True
        ' 
        ' frmSeleccionarOC
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(857, 433)
        Controls.Add(TableLayoutPanel1)
        KeyPreview = True
        Name = "frmSeleccionarOC"
        StartPosition = FormStartPosition.CenterParent
        Text = "Seleccionar Orden de Compra"
        TableLayoutPanel1.ResumeLayout(False)
        pnlSuperior.ResumeLayout(False)
        pnlSuperior.PerformLayout()
        GroupBox1.ResumeLayout(False)
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        ResumeLayout(False)
    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents sgOC As SourceGrid.Grid
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnSeleccionar As Button
    Friend WithEvents btnCancelar As Button

    ' Panel superior con busqueda
    Friend WithEvents pnlSuperior As Panel
    Friend WithEvents lblBuscar As Label
    Friend WithEvents txtBuscar As TextBox
    Friend WithEvents btnActualizar As Button
    Friend WithEvents lblContador As Label

End Class
