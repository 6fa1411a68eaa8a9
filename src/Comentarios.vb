''' <summary>
''' Lets the user read, edit and save the comment on the order line selected in
''' DocumentoEmis.Lstorden, which is identified by terminal, sale number and the row's Tag as its
''' sequence. On load it reads the stored comment into the text box and styles both buttons. Saving
''' writes the upper-cased text back and then closes through the cancel handler, and closing
''' disposes the form.
''' </summary>
Public Class Comentarios

    Private Sub CmdCancelar_Click(sender As Object, e As EventArgs) Handles CmdCancelar.Click
        Me.Close()
    End Sub

    Private Sub Comentarios_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        MyBase.Dispose()
    End Sub

    Private Sub CmdAperturar_Click(sender As Object, e As EventArgs) Handles CmdAperturar.Click
        If DocumentoEmis.Lstorden.CurrentRow IsNot Nothing Then
            ' Before the text is placed inside the SQL literal it is upper-cased and every
            ' backslash and single quote is doubled, so O'Neil is written as 'O''NEIL'. With no
            ' current row nothing is written, but the form still closes.
            UpdateRegistrosS("update tbl_pedidod set comentarios='" & TxtComentarios.Text.ToUpper.Replace("\", "\\").Replace("'", "''") & "' where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secuencia=" & DocumentoEmis.Lstorden.CurrentRow.Tag & "")
        End If
        ' Reusing the cancel handler makes every save end by closing the form.
        CmdCancelar_Click(sender, e)
    End Sub

    Private Sub Comentarios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DocumentoEmis.Lstorden.RowCount > 0 Then
            ' The comment is read only when the grid has rows, and it uses the current row's Tag
            ' as the sequence, the same key the save uses.
            TxtComentarios.Text = BuscarDato("select comentarios from tbl_pedidod where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secuencia=" & DocumentoEmis.Lstorden.CurrentRow.Tag & "", 0)
        End If
        EstilizarBotones()
    End Sub

    Private Sub TxtComentarios_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtComentarios.TextChanged
        ' Save is enabled only for text that is not blank, so this form cannot store an empty
        ' comment.
        CmdAperturar.Enabled = (TxtComentarios.Text.Trim.Length > 0)
    End Sub

    Private Sub EstilizarBotones()
        Me.BackColor = Color.White
        ' Actualizar
        Me.CmdAperturar.FlatStyle = FlatStyle.Flat
        Me.CmdAperturar.FlatAppearance.BorderSize = 0
        Me.CmdAperturar.BackColor = Color.FromArgb(39, 174, 96)
        Me.CmdAperturar.ForeColor = Color.White
        Me.CmdAperturar.Font = New Font("Segoe UI Semibold", 11, FontStyle.Bold)
        Me.CmdAperturar.Cursor = Cursors.Hand
        Me.CmdAperturar.FlatAppearance.MouseOverBackColor = Color.FromArgb(46, 204, 113)
        Me.CmdAperturar.FlatAppearance.MouseDownBackColor = Color.FromArgb(32, 153, 85)
        ' Salir
        Me.CmdCancelar.FlatStyle = FlatStyle.Flat
        Me.CmdCancelar.FlatAppearance.BorderSize = 0
        Me.CmdCancelar.BackColor = Color.FromArgb(238, 240, 243)
        Me.CmdCancelar.ForeColor = Color.FromArgb(90, 100, 112)
        Me.CmdCancelar.Font = New Font("Segoe UI Semibold", 11)
        Me.CmdCancelar.Cursor = Cursors.Hand
        Me.CmdCancelar.FlatAppearance.MouseOverBackColor = Color.FromArgb(226, 229, 233)
        Me.CmdCancelar.FlatAppearance.MouseDownBackColor = Color.FromArgb(214, 218, 223)
        ' The rounding uses the buttons' current size, so it must run after layout, and a later
        ' resize would keep the old shape.
        RedondearBoton(Me.CmdAperturar, 10)
        RedondearBoton(Me.CmdCancelar, 10)
    End Sub

    Private Sub RedondearBoton(ByVal b As Button, ByVal radio As Integer)
        Try
            ' The radius is at least 2. For radius 10 the diameter is 20, giving four 20×20 corner
            ' arcs, and the -1 offsets keep the right and bottom arcs inside the button.
            Dim d As Integer = Math.Max(2, radio) * 2
            Using gp As New System.Drawing.Drawing2D.GraphicsPath()
            gp.AddArc(0, 0, d, d, 180, 90)
            gp.AddArc(b.Width - d - 1, 0, d, d, 270, 90)
            gp.AddArc(b.Width - d - 1, b.Height - d - 1, d, d, 0, 90)
            gp.AddArc(0, b.Height - d - 1, d, d, 90, 90)
            gp.CloseFigure()
            b.Region = New Region(gp)
            End Using
        Catch
        End Try
    End Sub
End Class
