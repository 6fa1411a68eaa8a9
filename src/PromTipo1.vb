Imports MySql.Data.MySqlClient

''' <summary>
''' Edits one row of tbl_ofertas. cargar copies a stored row into the controls, and CmdSave writes
''' them back. LblId links the two: it holds the row's id, or the text "Id" while the row has not
''' been saved yet.
''' </summary>
Public Class PromTipo1
    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        ' Only the text before the first "-" is kept, so a combo entry "005 - CENTRO" gives "005 "
        ' with its trailing space.
        Dim Serie() = CboTipoTienda.Text.Split("-")
        ' The placeholder "Id" means no row exists yet, so the insert leaves out the id column and
        ' the database assigns one.
        If LblId.Text = "Id" Then
            ' Factor and Unidades are written with the invariant culture, so a value typed as 1,5
            ' under a comma-decimal culture reaches SQL as 1.5. The seconds of the time are forced
            ' to zero, so 14:37:52 is stored as 14:37:00. If CDbl or CDate fails on the typed
            ' text, it throws while the string is being built, so nothing is sent.
            BDTools.UpdateRegistrosC("INSERT INTO tbl_ofertas ( tipo, Codigo, Descripcion, Factor, Unidades, Desde, Hasta,HORA,SERIE) VALUES (0, '" & MySqlHelper.EscapeString(TxtCodigo.Text) & "', '" & MySqlHelper.EscapeString(TxtComentarios.Text) & "', " & CDbl(TxtCant.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(TxtPrecio.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", '" & Format(TxtDesde.Value, "yyyy-MM-dd") & "', '" & Format(TxtHasta.Value, "yyyy-MM-dd") & "','" & Format(CDate(TxtHora.Text), "HH:mm:00") & "', '" & Serie(0).ToString & "') ON DUPLICATE KEY UPDATE Codigo='" & MySqlHelper.EscapeString(TxtCodigo.Text) & "', Descripcion='" & MySqlHelper.EscapeString(TxtComentarios.Text) & "', Factor=" & CDbl(TxtCant.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", Unidades=" & CDbl(TxtPrecio.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", Desde='" & Format(TxtDesde.Value, "yyyy-MM-dd") & "', Hasta='" & Format(TxtHasta.Value, "yyyy-MM-dd") & "',HORA='" & Format(CDate(TxtHora.Text), "HH:mm:00") & "',SERIE=" & Serie(0).ToString & " ")
            ' The new id replaces the placeholder, so a second click takes the Else branch and
            ' rewrites this row instead of inserting another one.
            LblId.Text = Conexion.BuscarDato("SELECT LAST_INSERT_ID()", 0)
        Else
            ' With an explicit id the insert meets the existing key, so the update list rewrites
            ' the row and tipo keeps its stored value.
            BDTools.UpdateRegistrosC("INSERT INTO tbl_ofertas (id, tipo, Codigo, Descripcion, Factor, Unidades, Desde, Hasta,HORA,SERIE) VALUES (" & CInt(LblId.Text) & ",0, '" & MySqlHelper.EscapeString(TxtCodigo.Text) & "', '" & MySqlHelper.EscapeString(TxtComentarios.Text) & "', " & CDbl(TxtCant.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", " & CDbl(TxtPrecio.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", '" & Format(TxtDesde.Value, "yyyy-MM-dd") & "', '" & Format(TxtHasta.Value, "yyyy-MM-dd") & "','" & Format(CDate(TxtHora.Text), "HH:mm:00") & "', '" & Serie(0).ToString & "') ON DUPLICATE KEY UPDATE Codigo='" & MySqlHelper.EscapeString(TxtCodigo.Text) & "', Descripcion='" & MySqlHelper.EscapeString(TxtComentarios.Text) & "', Factor=" & CDbl(TxtCant.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", Unidades=" & CDbl(TxtPrecio.Text).ToString(Globalization.CultureInfo.InvariantCulture) & ", Desde='" & Format(TxtDesde.Value, "yyyy-MM-dd") & "', Hasta='" & Format(TxtHasta.Value, "yyyy-MM-dd") & "',HORA='" & Format(CDate(TxtHora.Text), "HH:mm:00") & "',SERIE=" & Serie(0).ToString & " ")
        End If
    End Sub

    ''' <summary>
    ''' The extra row, with id 0 and code 000, offers a choice that covers every branch. Saving that
    ''' choice writes "000 " as the serie.
    ''' </summary>
    Private Sub PromTipo1_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' RIGHT(CONCAT('000',ID),3) pads the id to three digits: ID 5 shows as "005 - ...".
        Conexion.Cargar_Combo(CboTipoTienda, "SELECT 0, '000 - TODAS LAS SUCURSALES' DESCRIPCION UNION SELECT ID,CONCAT(RIGHT(CONCAT('000',ID),3),' - ',DESCRIPCION) DESCRIPCION  FROM TBL_TERMINALES WHERE TIPDOC='03'") 'Cargamos el combo
    End Sub

    Private Sub TxtCodigo_TextChanged(sender As Object, e As EventArgs) Handles TxtCodigo.TextChanged
        Dim DsMuestra As New DataSet
        ' This query runs on every change to the text, matching the typed code against the article
        ' ID.
        DsMuestra = BDTools.CargaDS("SELECT DESCRIPCION FROM TBL_ARTICULOS WHERE ID='" & MySqlHelper.EscapeString(TxtCodigo.Text) & "'")
        ' Anything other than exactly one row, an empty code included, clears the description.
        If DsMuestra.Tables(0).Rows.Count = 1 Then
            LblDescripcion.Text = DsMuestra.Tables(0).Rows(0)(0).ToString
        Else
            LblDescripcion.Text = ""
        End If
        DsMuestra.Dispose()
    End Sub

    Public Sub cargar(Id As Integer)
        Dim DsOferta As New DataSet
        ' Id is an Integer, so the concatenated filter is always a plain number.
        DsOferta = BDTools.CargaDS("select * from tbl_ofertas where id=" & Id & "")
        ' If no row or several rows match, every control keeps its current value and LblId still
        ' holds whatever it held before.
        If DsOferta.Tables(0).Rows.Count = 1 Then
            LblId.Text = DsOferta.Tables(0).Rows(0)("id")
            ' The stored serie selects the combo entry with that value, so a row saved with serie
            ' 0 shows the all-branches entry.
            CboTipoTienda.SelectedValue = DsOferta.Tables(0).Rows(0)("serie")
            TxtCodigo.Text = DsOferta.Tables(0).Rows(0)("codigo").ToString
            TxtComentarios.Text = DsOferta.Tables(0).Rows(0)("descripcion").ToString
            TxtCant.Text = DsOferta.Tables(0).Rows(0)("factor")
            TxtPrecio.Text = DsOferta.Tables(0).Rows(0)("unidades")
            TxtDesde.Value = DsOferta.Tables(0).Rows(0)("desde")
            TxtHasta.Value = DsOferta.Tables(0).Rows(0)("hasta")
            ' The hour comes back as text and is parsed again with CDate when the row is saved.
            TxtHora.Text = DsOferta.Tables(0).Rows(0)("hora").ToString
        End If
        DsOferta.Dispose()
    End Sub

    ''' <summary>
    ''' LblId must hold a number before the timer runs, since CInt("Id") throws; the timer is
    ''' switched off so the record loads only once.
    ''' </summary>
    Private Sub Tm_Tick(sender As Object, e As EventArgs) Handles Tm.Tick
        cargar(CInt(LblId.Text))
        Tm.Enabled = False
    End Sub

    Private Sub PromTipo1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Disposing on close means this instance cannot be shown again, so each opening needs a
        ' new form.
        Me.Dispose()
    End Sub
End Class
