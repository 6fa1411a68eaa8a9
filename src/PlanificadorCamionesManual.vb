' Assigns one truck and its driver to every packing-order line of a chosen zone on a given
' delivery date. A caller must call LoadZonas with the dispatch date before the user assigns,
' since it stores that date in TxtCamion.Tag and fills the zone list. Typing a truck id looks up
' its plate and driver and keeps the driver id in LblChofer.Tag. The assign button then reads both
' tags and the selected zone to run a single update.
Imports MySql.Data.MySqlClient

Public Class PlanificadorCamionesManual

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs)


    End Sub

    Private Sub PlanificadoresAsignarCamionesManual_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Suggestions come from tbl_movilidades, limited to rows with Estado=1, with id, Placa and
        ' Descripcion as columns.
        AutoCompleteModule.ConfigurarAutoComplete(
    TxtCamion,
    LblPlaca,
    "tbl_movilidades",
    "Descripcion",
    {"id", "Placa", "Descripcion"},
    Nothing,
    Nothing,
    "Estado=1",
    4,
    False,
    False
)

    End Sub

    Sub LoadZonas(Despacho As Date)
        ' BtnAsignar_Click later reads this Tag with CDate, so assigning depends on this call
        ' having been made.
        TxtCamion.Tag = Despacho
        ' Zones are listed only if they have packing lines on that delivery date, and the GROUP BY
        ' makes each zone appear once.
        Dim SqlZona = $"SELECT id_zona Id, b.Zona Descripcíon FROM tbl_pedidod_packing a JOIN tbl_ubigeo_zona b ON a.id_Zona=b.id WHERE FechaEntrega='{Format(Despacho, "yyyy-MM-dd")}' group by id_zona"
        Conexion.Cargar_Combo(cboZona, SqlZona)
    End Sub


    Private Sub TxtCamion_TextChanged(sender As Object, e As EventArgs) Handles TxtCamion.TextChanged
        ' The lookup runs on every keystroke, so partial ids can briefly show another truck or "No
        ' encontrado".
        CargarDatosCamion(TxtCamion.Text)
    End Sub
    Private Sub CargarDatosCamion(idcamion As String)
        If String.IsNullOrWhiteSpace(idcamion) Then
            LblChofer.Text = ""
            LblPlaca.Text = ""
            Exit Sub
        End If

        Try
            Using conn As New MySqlConnection(BDTools.cnString)
                conn.Open()

                Dim query = "
                SELECT Placa, CONCAT(Nombres, ' ', Apellidos) AS Chofer , id_chofer AS IdChofer
                FROM vw_camiones 
                WHERE Movilidad_id = @id
            "

                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@id", idcamion)

                    Using reader As MySqlDataReader = cmd.ExecuteReader()
                        ' Only the first row returned by the view for this vehicle is used.
                        If reader.Read() Then
                            Dim placa As String = If(IsDBNull(reader("Placa")), "", reader("Placa").ToString())
                            Dim chofer As String = If(IsDBNull(reader("Chofer")), "", reader("Chofer").ToString())
                            ' A truck without a driver keeps DBNull, and the update then stores no driver.
                            Dim IdChofer As Object = If(IsDBNull(reader("IdChofer")), CObj(DBNull.Value), CObj(CInt(reader("IdChofer"))))

                            LblPlaca.Text = placa
                            LblChofer.Text = chofer
                            LblChofer.Tag = IdChofer
                        Else
                            LblPlaca.Text = "No encontrado"
                            LblChofer.Text = "No encontrado"
                            ' An empty-string Tag is neither DBNull nor an integer, so
                            ' BtnAsignar_Click rejects this truck.
                            LblChofer.Tag = ""

                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' The exception message is discarded. The empty Tag again blocks assignment.
            LblPlaca.Text = "Error"
            LblChofer.Text = "Error"
            LblChofer.Tag = ""
        End Try
    End Sub

    Private Sub BtnAsignar_Click(sender As Object, e As EventArgs) Handles BtnAsignar.Click
        Dim idCamion As Integer
        Dim idChofer As Integer
        ' The truck text must parse as an integer. The driver Tag must be DBNull (a truck with no
        ' driver) or parse as an integer. A Tag of Nothing (no lookup yet) or "" fails.
        If Not Integer.TryParse(TxtCamion.Text, idCamion) OrElse LblChofer.Tag Is Nothing OrElse
           Not (TypeOf LblChofer.Tag Is DBNull OrElse Integer.TryParse(LblChofer.Tag.ToString(), idChofer)) Then
            MessageBox.Show("Seleccione un camión válido.")
            Exit Sub
        End If
        ' A DBNull Tag becomes an empty Integer?, which the update writes as NULL.
        ActualizarCamionChoferPorZona(CInt(cboZona.SelectedValue), idCamion, If(TypeOf LblChofer.Tag Is DBNull, CType(Nothing, Integer?), idChofer), CDate(TxtCamion.Tag))
        ' The form closes even when the update found no rows or failed, since those outcomes are
        ' only reported by message box.
        Me.Close()
    End Sub
    Private Sub ActualizarCamionChoferPorZona(idZona As Integer, idCamion As Integer, idChofer As Integer?, Entrega As Date)
        Try
            Using conn As New MySqlConnection(BDTools.cnString)
                conn.Open()

                ' Every line of the zone for that day is overwritten. DATE() lets values that
                ' carry a time of day still match the delivery date.
                Dim query = "
                UPDATE tbl_pedidod_packing
                SET id_Camion = @idCamion, 
                    id_chofer = @idChofer
                WHERE id_Zona = @idZona AND DATE(FechaEntrega) = @FechaEntrega
            "

                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@idCamion", idCamion)
                    cmd.Parameters.AddWithValue("@idChofer", If(idChofer.HasValue, CObj(idChofer.Value), DBNull.Value))
                    cmd.Parameters.AddWithValue("@idZona", idZona)
                    cmd.Parameters.AddWithValue("@FechaEntrega", Entrega.Date)

                    Dim rowsAffected As Integer = cmd.ExecuteNonQuery()

                    If rowsAffected > 0 Then
                        MessageBox.Show("Actualización exitosa.")
                    Else
                        MessageBox.Show("No se encontraron registros con esa zona y fecha.")
                    End If
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al actualizar: " & ex.Message)
        End Try
    End Sub

    Private Sub PlanificadoresAsignarCamionesManual_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Disposing here means each use needs a fresh instance of the form.
        Me.Dispose()
    End Sub
End Class
