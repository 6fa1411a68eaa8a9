' Edits one header row of tbl_tomainventah, a physical inventory count. LoadChecks fills the zone,
' warehouse and status combos. Carga then selects the stored values in those combos, so the lists
' must already be loaded when it runs. CmdAceptar inserts the row when LblId is 0 and replaces it
' otherwise, then closes the form, which disposes itself.
Imports MySql.Data.MySqlClient

Public Class Tomaconteofisico


    Private Sub Tomaconteofisico_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub CmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAceptar.Click

        ' LblId reads 0 for a count not yet saved. Any other value is taken as the key of an
        ' existing row.
        If LblId.Text = 0 Then
            ' Hora comes from the server's current_time, not the form. The comment and responsible
            ' texts are stored upper-cased and escaped.
            BDTools.UpdateRegistrosC(String.Format("INSERT INTO tbl_tomainventah (id_zona, id_almacen, Fecha, Hora, Comentario, Responsable, Estado)
                                VALUES ({0}, {1}, '{2}', current_time, '{3}', '{4}', {5});", DtZona.SelectedValue, DtAlmacen.SelectedValue, Format(Me.TxtFecha.Value, "yyyy-MM-dd"), MySqlHelper.EscapeString(Me.TxtDescripción.Text.ToUpper), MySqlHelper.EscapeString(TxtResponsable.Text.ToUpper), DtEstado.SelectedValue))
            ' Reading the generated key back makes LblId match the row that was just inserted.
            LblId.Text = Conexion.BuscarDato("Select LAST_INSERT_ID();", 0)
        Else
            ' REPLACE rewrites the row identified by LblId with every value from the form. Hora is
            ' reset to the current time on each save.
            BDTools.UpdateRegistrosC(String.Format("REPLACE INTO tbl_tomainventah (id_inventario,id_zona, id_almacen, Fecha, Hora, Comentario, Responsable, Estado)
                                VALUES ({0},{1}, {2}, '{3}', current_time, '{4}', '{5}', {6});", LblId.Text, DtZona.SelectedValue, DtAlmacen.SelectedValue, Format(Me.TxtFecha.Value, "yyyy-MM-dd"), MySqlHelper.EscapeString(Me.TxtDescripción.Text.ToUpper), MySqlHelper.EscapeString(TxtResponsable.Text.ToUpper), DtEstado.SelectedValue))

        End If
        Close()

    End Sub
    Sub LoadChecks()
        Conexion.Cargar_Combo(DtAlmacen, "Select id, Descripcion from tbl_almacenes order by descripcion asc")
        Conexion.Cargar_Combo(DtZona, "Select id_Zona Id, Zona Descripcion from tbl_tomainventaz order by id")
        Conexion.Cargar_Combo(DtEstado, "Select Id, estado Descripcion from tbl_tomainventas order by id asc")

        ' A count that has not been saved yet cannot choose its status.
        If LblId.Text = 0 Then
            DtEstado.Enabled = False
        End If

    End Sub
    Sub Carga(ByVal Id As Integer)
        Dim DSt As New DataSet
        DSt = BDTools.CargaDS(String.Format("select * from tbl_tomainventah where id_inventario={0}", Id))
        ' When no row or several rows are found, the controls keep their current values.
        If DSt.Tables(0).Rows.Count = 1 Then
            With DSt.Tables(0).Rows(0)
                If IsDBNull(.Item("id_inventario")) = False Then LblId.Text = CStr(.Item("id_inventario"))
                If IsDBNull(.Item("id_zona")) = False Then DtZona.SelectedValue = .Item("id_zona")
                If IsDBNull(.Item("Id_almacen")) = False Then DtAlmacen.SelectedValue = .Item("Id_almacen")
                If IsDBNull(.Item("Estado")) = False Then DtEstado.SelectedValue = .Item("Estado")
                If IsDBNull(.Item("Fecha")) = False Then TxtFecha.Value = .Item("Fecha")
                If IsDBNull(.Item("Comentario")) = False Then TxtDescripción.Text = .Item("Comentario").ToString
                If IsDBNull(.Item("Responsable")) = False Then TxtResponsable.Text = .Item("Responsable").ToString


                ' Status 2, 3, 4 or 99 locks both status and zone. Any other status can still be
                ' changed, but the zone stays locked for every loaded count.
                Select Case .Item("Estado")
                    Case 2, 3, 4, 99
                        DtEstado.Enabled = False
                        DtZona.Enabled = False


                    Case Else


                        DtEstado.Enabled = True
                        DtZona.Enabled = False


                End Select


            End With
        End If

        DSt.Dispose()
    End Sub

    Private Sub CmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSalir.Click
        Close()
    End Sub

    ''' <summary>
    ''' The form is disposed once it closes, so this instance cannot be shown again.
    ''' </summary>
    Private Sub Tomaconteofisico_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dispose()
    End Sub
End Class
