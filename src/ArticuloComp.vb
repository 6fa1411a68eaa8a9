''' <summary>
''' Adds a component, with a quantity, to the parent item shown in Padre, or updates an existing
''' one. Typing a code in TxtDato0 looks up its description. A found description plus a positive
''' quantity in TxtDato4 enables accepting. Accepting writes the row, has the parent reload its
''' detail list, and closes the form. Carga preloads an existing row for editing.
''' </summary>
Public Class ArticuloComp
    Public Padre As Articulo

    Private Function SqlTexto(valor As String) As String
        ' Turns Nothing into an empty string and doubles backslashes and single quotes so the
        ' value fits inside a quoted SQL literal, e.g. O'Neil becomes O''Neil.
        Return If(valor, "").Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub TxtDato0_TextChanged(sender As Object, e As EventArgs) Handles TxtDato0.TextChanged
        Dim DsString As New DataSet
        DsString = CargaDS("select descripcion from tbl_articulos where id='" & SqlTexto(TxtDato0.Text) & "'")
        ' A match clears nothing; no match clears the description and the quantity, and the empty
        ' description then blocks accepting.
        If DsString.Tables(0).Rows.Count = 1 Then
            LblDesc.Text = DsString.Tables(0).Rows(0).Item(0).ToString
        Else
            LblDesc.Text = ""
            TxtDato4.Text = ""
        End If
        DsString.Dispose()
    End Sub
    Private Sub CmdAceptar_Click(sender As Object, e As EventArgs) Handles CmdAceptar.Click
        ' Checks run in order: known code, non-blank quantity, positive number, then not the
        ' parent itself.
        If LblDesc.Text.Trim.Length = 0 Then
            MessageBox.Show(Main, "Ingrese código de componente", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            If TxtDato4.Text.Trim.Length = 0 Then
                MessageBox.Show(Main, "Ingrese la cantidad válida", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Dim Cantidad As Double = 0
                ' Parses with the current culture but writes with the invariant one, so "1,5"
                ' under a comma-decimal culture is stored as 1.5.
                If Not Double.TryParse(TxtDato4.Text, Cantidad) OrElse Cantidad <= 0 Then
                    MessageBox.Show(Main, "Ingrese la cantidad válida", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    If Padre.TxtCodigo.Text = TxtDato0.Text Then
                        MessageBox.Show(Main, "No puede ingresar un código padre como componente del mismo", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        ' If the row collides with an existing unique key, only the quantity is
                        ' replaced, which lets the same path serve edits after Carga.
                        UpdateRegistrosS("INSERT INTO tbl_artcomponente (id_padre, id_articulo, Cantidad) VALUES ('" & SqlTexto(Padre.TxtCodigo.Text) & "', '" & SqlTexto(TxtDato0.Text) & "', " & Cantidad.ToString(System.Globalization.CultureInfo.InvariantCulture) & ") ON DUPLICATE KEY UPDATE cantidad=" & Cantidad.ToString(System.Globalization.CultureInfo.InvariantCulture) & "")
                        Padre.CargaDetalles()
                        Me.Close()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub
    Private Sub ArticuloComp_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Once disposed, this instance cannot be shown again.
        Me.Dispose()
    End Sub

    Private Sub TxtDato4_TextChanged(sender As Object, e As EventArgs) Handles TxtDato4.TextChanged
        ' A blank quantity leaves the button state unchanged.
        If TxtDato4.Text.Trim.Length > 0 Then
            Dim Cantidad As Double = 0
            If Double.TryParse(TxtDato4.Text, Cantidad) AndAlso (Cantidad > 0) And LblDesc.Text.Trim.Length > 0 Then
                CmdAceptar.Enabled = True
            Else
                CmdAceptar.Enabled = False
            End If
        End If
    End Sub

    Private Sub TxtDato4_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtDato4.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter runs the full validation even while the button is disabled.
            CmdAceptar_Click(sender, e)
        End If
    End Sub
    Public Sub Carga(id As String)
        Dim DsString As New DataSet
        ' Reads columns by position, so the table's second column must be the item code and its
        ' third the quantity. Setting TxtDato0 also triggers the description lookup.
        DsString = CargaDS("select * from tbl_artcomponente where id_padre='" & SqlTexto(Padre.TxtCodigo.Text) & "' and id_articulo='" & SqlTexto(id) & "'")
        If DsString.Tables(0).Rows.Count = 1 Then
            TxtDato0.Text = DsString.Tables(0).Rows(0).Item(1).ToString
            TxtDato4.Text = CStr(DsString.Tables(0).Rows(0).Item(2))
        End If
        DsString.Dispose()
    End Sub

    Private Sub ArticuloComp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Padre Is Nothing Then
            ' Falls back to the default Articulo form instance.
            Padre = Articulo
        End If
    End Sub

    Private Sub TxtDato0_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtDato0.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' The Tag marks this as a component search before the modal dialog opens.
            Buscar.Tag = "Componente"
            Buscar.ShowDialog()
        End If
    End Sub
End Class
