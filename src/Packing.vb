' A dialog for adding or editing one row of tbl_packinglist. Load must be called to fill both
' unit-of-measure combos, and Obtenerpacking loads an existing row and puts its id in LblRegistro.
' CmdAceptar validates the fields, then inserts when LblRegistro is empty or updates the row with
' that id. Typing in TxtCodigo looks up the article description, and F1 opens the Buscar dialog
' for the same box.
Imports MySql.Data.MySqlClient

Public Class Packing
    Private Sub Packing_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    Public Sub Load()
        Conexion.Cargar_Combo(dtUmed, "Select id, Medida from tbl_umedida order by medida asc")
        Conexion.Cargar_Combo(dtumedm, "Select id, Medida from tbl_umedida order by medida asc")
        ' The defaults CAJAS and UNIDADES are set only after both combos are filled from
        ' tbl_umedida.
        dtUmed.Text = "CAJAS"
        dtumedm.Text = "UNIDADES"
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        ' The form is disposed here, not just closed, and FormClosed also disposes it, so an
        ' instance is never shown twice.
        Me.Dispose()
    End Sub

    Private Sub CmdAceptar_Click(sender As Object, e As EventArgs) Handles CmdAceptar.Click
        If ValidarDatos() = True Then
            ' An empty LblRegistro means a new record, since only Obtenerpacking fills it with a
            ' row id.
            If LblRegistro.Text.Trim.Length = 0 Then
                UpdateRegistrosS($"INSERT INTO tbl_packinglist (Codigo, Descripcion,Color,UMPaking,Cantidad,UMMinima,Distribucion) 
                          VALUES ('{MySqlHelper.EscapeString(TxtCodigo.Text)}', '{MySqlHelper.EscapeString(LblArt.Text)}', '{MySqlHelper.EscapeString(TxtColor.Text.ToUpper)}', '{MySqlHelper.EscapeString(dtUmed.Text)}', '{MySqlHelper.EscapeString(TxtCantidad.Text)}', '{MySqlHelper.EscapeString(dtumedm.Text)}', '{MySqlHelper.EscapeString(TxtDistribucion.Text.ToUpper)}');")
            Else
                UpdateRegistrosS($"UPDATE tbl_packinglist 
                          SET Codigo = '{MySqlHelper.EscapeString(TxtCodigo.Text)}', 
                              Descripcion = '{MySqlHelper.EscapeString(LblArt.Text)}', 
                              Color = '{MySqlHelper.EscapeString(TxtColor.Text.ToUpper)}', 
                              UMPaking = '{MySqlHelper.EscapeString(dtUmed.Text)}', 
                              Cantidad = '{MySqlHelper.EscapeString(TxtCantidad.Text)}', 
                              UMMinima = '{MySqlHelper.EscapeString(dtumedm.Text)}', 
                              Distribucion = '{MySqlHelper.EscapeString(TxtDistribucion.Text.ToUpper)}' 
                          WHERE Id = {LblRegistro.Text};")
            End If
            ' The form closes only when validation passes; on failure the message box is shown and
            ' the form stays open for correction.
            Me.Close()
        End If
    End Sub
    Public Sub Obtenerpacking(id As Integer)
        Dim query As String = $"SELECT Codigo, Descripcion, Color, UMPaking, Cantidad, UMMinima, Distribucion FROM tbl_packinglist WHERE Id = {id};"

        Dim ds As DataSet = New DataSet
        ds = BDTools.CargaDS(query)

        ' When no row matches the id, LblRegistro stays empty, so Accept would insert a new row
        ' instead of updating.
        If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
            LblRegistro.Text = id
            TxtCodigo.Text = ds.Tables(0).Rows(0)("Codigo").ToString()
            LblArt.Text = ds.Tables(0).Rows(0)("Descripcion").ToString()
            TxtColor.Text = ds.Tables(0).Rows(0)("Color").ToString()
            dtUmed.Text = ds.Tables(0).Rows(0)("UMPaking").ToString()
            TxtCantidad.Text = ds.Tables(0).Rows(0)("Cantidad").ToString()
            dtumedm.Text = ds.Tables(0).Rows(0)("UMMinima").ToString()
            TxtDistribucion.Text = ds.Tables(0).Rows(0)("Distribucion").ToString()
        End If
        If ds IsNot Nothing Then ds.Dispose()
    End Sub
    Private Function ValidarDatos() As Boolean
        ' Validar el Código (no puede estar vacío)
        If String.IsNullOrEmpty(TxtCodigo.Text) Then
            MessageBox.Show("Debe ingresar un código válido.", "Error de Validación", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        ' LblArt is filled only by the code lookup in TxtCodigo_TextChanged, so an empty
        ' description means the typed code matched no single article.
        If String.IsNullOrEmpty(LblArt.Text) Then
            MessageBox.Show("Debe ingresar una descripción de artículo válida.", "Error de Validación", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        If String.IsNullOrEmpty(dtUmed.Text) Then
            MessageBox.Show("Debe ingresar una unidad de medida de embalaje válida.", "Error de Validación", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        ' IsNumeric accepts values such as "12.5" or " 3", and the quantity is still saved as
        ' quoted text.
        If String.IsNullOrEmpty(TxtCantidad.Text) OrElse Not IsNumeric(TxtCantidad.Text) Then
            MessageBox.Show("Debe ingresar una cantidad válida en formato numérico.", "Error de Validación", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        If String.IsNullOrEmpty(dtumedm.Text) Then
            MessageBox.Show("Debe ingresar una unidad mínima válida.", "Error de Validación", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function


    Private Sub TxtCodigo_TextChanged(sender As Object, e As EventArgs) Handles TxtCodigo.TextChanged
        Dim d_s As DataSet = New DataSet
        ' The query runs on every keystroke, matching the typed code against the article id.
        d_s = BDTools.CargaDS("select descripcion,Umedida from vw_articulos where id='" & MySqlHelper.EscapeString(TxtCodigo.Text) & "' ")
        ' Only exactly one match fills the description; zero or several matches clear it, which
        ' then fails validation.
        If d_s.Tables(0).Rows.Count = 1 Then
            LblArt.Text = d_s.Tables(0).Rows(0).Item(0).ToString
        Else
            LblArt.Text = ""
        End If
        d_s.Dispose()
    End Sub
    Private Sub TxtCodigo_GotFocus(sender As Object, e As EventArgs) Handles TxtCodigo.GotFocus
        ' RecControl is shared state recording which control last had focus.
        RecControl = TxtCodigo
    End Sub

    Private Sub TxtCodigo_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtCodigo.KeyDown
        If e.KeyCode = Keys.F1 Then
            ' Tag and LastControl are assigned before the modal ShowDialog call, so both keep
            ' these values for as long as Buscar is open.
            Buscar.Tag = "Generico"
            LastControl = TxtCodigo
            Buscar.ShowDialog()
        End If
    End Sub

    Private Sub Packing_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
End Class
