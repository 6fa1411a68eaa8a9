' A Windows Forms dialog for creating or editing one truck row in tbl_movilidades, with its driver
' and carrier. Loading goes through CargarCamionPorId, which fills the controls and picks the
' carrier in CboTransportista. Saving goes through BtnGuardar_Click, which runs ValidarCampos and
' then either inserts or updates, depending on whether lblId holds a positive id. Whether the
' optional id_transp_emp column exists is checked once against information_schema and cached in
' _hayIte, and the INSERT and UPDATE texts are built to match. The hidden legacy carrier text
' boxes are still filled from the combo selection, so they carry the RUC, name and address into
' the saved row.
Imports MySql.Data.MySqlClient
Imports System.Text.RegularExpressions

Public Class Camion
    ''' <summary>
    ''' Tri-state cache for HayColIdTranspEmp: -1 means not checked yet, 0 means the column is
    ''' absent or the check failed, and 1 means it exists.
    ''' </summary>
    Private _hayIte As Integer = -1
    ''' <summary>
    ''' Set once AsegurarTransportistas has filled the combo, so that Load and
    ''' SeleccionarTransportista do not reload it and add duplicate items.
    ''' </summary>
    Private _transpCargados As Boolean = False

    'GUARDAR 

    Private Sub BtnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Validation runs before the Try, so a failed check leaves the dialog open without a
        ' database write.
        If ValidarCampos() Then
            Try
                Dim id As Integer
                ' lblId doubles as the mode switch: a positive integer means editing an existing
                ' row, while empty or non-numeric text means a new insert.
                If Integer.TryParse(lblId.Text, id) AndAlso id > 0 Then
                    ActualizarCamion(id)
                Else
                    InsertarCamion()
                End If
                MessageBox.Show("Datos guardados correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Setting DialogResult to OK before Close lets the caller that opened the form
                ' with ShowDialog know a row was saved.
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Catch ex As Exception
                MessageBox.Show("Error al guardar: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Inserts a new row and writes the generated id back into lblId, so the form then reflects the
    ''' stored record.
    ''' </summary>
    Private Sub InsertarCamion()
        Try
            Using cn As New MySqlConnection(cnString)
                cn.Open()
                ' Checked before building the SQL, because the column list and the parameter set
                ' must both include id_transp_emp or both leave it out.
                Dim hayIte = HayColIdTranspEmp()
                ' Both statements go in one command. ExecuteScalar returns the first column of the
                ' first result set, and the INSERT produces none, so the scalar is the id from the
                ' trailing SELECT LAST_INSERT_ID() on the same connection.
                Dim query = "INSERT INTO tbl_movilidades (Placa, Registro, Descripcion, Alto, Largo, Ancho, Merma, Volumen, Peso, id_chofer, Estado," &
                    "  ruc_transportista, razon_social_transportista, direccion_transportista" & If(hayIte, ", id_transp_emp", "") &
                    ") VALUES (@Placa, @Registro, @Descripcion, @Alto, @Largo, @Ancho, @Merma, @Volumen, @Peso, @id_chofer, @Estado," &
                    "  @RucTrans, @RsTrans, @DirTrans" & If(hayIte, ", @idTransp", "") & "); SELECT LAST_INSERT_ID();"
                Using cmd As New MySqlCommand(query, cn)
                    ' AsignarParametros adds @idTransp only when hayIte is True, matching the
                    ' optional placeholder spliced into the VALUES list.
                    AsignarParametros(cmd, hayIte)
                    ' Obtener el ID insertado usando LAST_INSERT_ID()
                    Dim lastId = cmd.ExecuteScalar()
                    ' Verificar si se obtuvo el ID correctamente
                    If lastId IsNot Nothing AndAlso Not IsDBNull(lastId) Then
                        lblId.Text = Convert.ToInt32(lastId).ToString()
                    Else
                        MessageBox.Show("No se pudo obtener el ID insertado.", "Advertencia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Rethrows with a Spanish prefix and the original as InnerException; BtnGuardar_Click
            ' catches it and shows the message.
            Throw New Exception("Error al insertar el camión: " & ex.Message, ex)
        End Try
    End Sub


    'ACTUALIZAR 

    Private Sub ActualizarCamion(id As Integer)
        ' Updates the row identified by id with the same field set as the insert. Unlike the
        ' insert, exceptions go straight to the caller.
        Using cn As New MySqlConnection(cnString)
            cn.Open()
            Dim hayIte = HayColIdTranspEmp()
            Dim query = "UPDATE tbl_movilidades SET Placa = @Placa, Registro = @Registro, Descripcion = @Descripcion, Alto = @Alto, Largo = @Largo, Ancho = @Ancho, Merma = @Merma, Volumen = @Volumen, " &
                "Peso = @Peso, id_chofer = @id_chofer, Estado = @Estado, ruc_transportista = @RucTrans, razon_social_transportista = @RsTrans, direccion_transportista = @DirTrans" &
                If(hayIte, ", id_transp_emp = @idTransp", "") & " WHERE id = @id"
            Using cmd As New MySqlCommand(query, cn)
                AsignarParametros(cmd, hayIte)
                ' @id is added after the shared parameters; it is used only in the WHERE clause.
                cmd.Parameters.AddWithValue("@id", id)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Asigna los parámetros comunes; @idTransp sólo si la columna id_transp_emp existe.
    Private Sub AsignarParametros(cmd As MySqlCommand, hayIte As Boolean)
        ' Text values are trimmed. Numeric fields use Decimal.Parse, which relies on ValidarCampos
        ' having already confirmed with Decimal.TryParse that each one parses.
        cmd.Parameters.AddWithValue("@Placa", TxtPlaca.Text.Trim())
        cmd.Parameters.AddWithValue("@Registro", Txtregistro.Text.Trim())
        cmd.Parameters.AddWithValue("@Descripcion", TxtDescripcion.Text.Trim())
        cmd.Parameters.AddWithValue("@Alto", Decimal.Parse(txtAlto.Text))
        cmd.Parameters.AddWithValue("@Largo", Decimal.Parse(Txtlargo.Text))
        cmd.Parameters.AddWithValue("@Ancho", Decimal.Parse(TxtAncho.Text))
        cmd.Parameters.AddWithValue("@Merma", Decimal.Parse(Txtmerma.Text))
        cmd.Parameters.AddWithValue("@Volumen", Decimal.Parse(TxtVolumen.Text))
        cmd.Parameters.AddWithValue("@Peso", Decimal.Parse(Txtpeso.Text))
        ' id_chofer is sent as the trimmed text; ValidarCampos has checked that it is an integer.
        cmd.Parameters.AddWithValue("@id_chofer", txtChofer.Text.Trim())
        ' The checkbox maps to 1 or 0, the same values CargarCamionPorId reads back to set
        ' ChkActivo.
        cmd.Parameters.AddWithValue("@Estado", If(ChkActivo.Checked, 1, 0))
        ' ruc_transportista es la columna de texto que SUNAT usa en la GRE;
        ' razón social y dirección XML salen de columnas propias guardadas al seleccionar.
        Dim rucT = TxtRucTransportista.Text.Trim()
        ' An empty carrier field is stored as NULL rather than as an empty string, so "no carrier"
        ' is stored the same way for all three columns.
        cmd.Parameters.AddWithValue("@RucTrans", If(rucT.Length > 0, CType(rucT, Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@RsTrans", If(TxtRazonSocialTransportista.Text.Trim().Length > 0, CType(TxtRazonSocialTransportista.Text.Trim(), Object), DBNull.Value))
        cmd.Parameters.AddWithValue("@DirTrans", If(TxtDireccionTransportista.Text.Trim().Length > 0, CType(TxtDireccionTransportista.Text.Trim(), Object), DBNull.Value))
        If hayIte Then
            ' Only master rows (Id > 0) are linked. The own/private placeholder (Id 0) and items
            ' outside the master (Id -1) both store NULL in id_transp_emp; the -1 case keeps its
            ' data in the RUC text columns instead.
            Dim itm = TryCast(CboTransportista.SelectedItem, ItemTransp)
            Dim idTransp As Object = DBNull.Value
            If itm IsNot Nothing AndAlso itm.Id > 0 Then idTransp = itm.Id
            cmd.Parameters.AddWithValue("@idTransp", idTransp)
        End If
    End Sub

    ' ¿La columna id_transp_emp ya está migrada? (evita romper antes de la migración).
    Private Function HayColIdTranspEmp() As Boolean
        ' Uses the cached answer after the first call, so the information_schema query runs at
        ' most once per form instance.
        If _hayIte >= 0 Then Return (_hayIte = 1)
        ' Set to 0 before the query, so if the check throws, the swallowed error leaves the cache
        ' at "absent" and SQL is built without the column.
        _hayIte = 0
        Try
            Using cn As New MySqlConnection(cnString)
                cn.Open()
                Using cmd As New MySqlCommand("SELECT COUNT(*) FROM information_schema.COLUMNS WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_movilidades' AND COLUMN_NAME='id_transp_emp'", cn)
                    ' COUNT(*) is 0 or 1 for this one column in the current DATABASE() schema; any
                    ' positive count marks it present.
                    If Convert.ToInt32(cmd.ExecuteScalar()) > 0 Then _hayIte = 1
                End Using
            End Using
        Catch
        End Try
        Return (_hayIte = 1)
    End Function


    'VALIDACIONES

    Private Function ValidarCampos() As Boolean
        ' 1. Validar placa (ahora obligatoria)
        If String.IsNullOrWhiteSpace(TxtPlaca.Text) Then
            ' Each failed check shows its message, focuses the offending control and returns False
            ' at the first failure, so later checks are skipped.
            MessageBox.Show("La placa es obligatoria", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TxtPlaca.Focus()
            Return False
        Else
            ' Normalizar la placa: eliminar espacios y convertir a mayúsculas
            TxtPlaca.Text = TxtPlaca.Text.Trim().ToUpperInvariant()

            ' Validar formato de placa (ej. ARG-690 o ARG690)
            Dim placaPattern As String = "^[A-Z0-9]{3}[-]?\d{3}$"
            ' The pattern takes three letters or digits, an optional hyphen, then three digits:
            ' "ARG-690", "ARG690" and "AB1234" pass, while "AR-690" and "ARG-69" fail.
            If Not Regex.IsMatch(TxtPlaca.Text, placaPattern) Then
                MessageBox.Show("Formato de placa inválido. Ejemplo: ARG-690 o ARG690.", "Validación",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TxtPlaca.Focus()
                Return False
            End If
        End If


        ' 2. Validar transportista (opcional): si hay RUC, sus datos deben estar completos
        Dim rucT = TxtRucTransportista.Text.Trim()
        ' Carrier data is optional. It is validated only when a RUC is present, and then it must
        ' be exactly 11 digits with a non-empty business name; the address stays optional.
        If rucT.Length > 0 Then
            If Not Regex.IsMatch(rucT, "^\d{11}$") Then
                MessageBox.Show("RUC del transportista inválido. Debe tener 11 dígitos.", "Validación",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TxtRucTransportista.Focus()
                Return False
            End If
            If TxtRazonSocialTransportista.Text.Trim().Length = 0 Then
                MessageBox.Show("Falta la razón social del transportista.", "Validación",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TxtRazonSocialTransportista.Focus()
                Return False
            End If
        End If


        ' 3. Validar chofer
        If String.IsNullOrWhiteSpace(txtChofer.Text) Then
            MessageBox.Show("El ID del chofer es obligatorio", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtChofer.Focus()
            Return False
        Else
            Dim choferId As Integer = 0
            If Not Integer.TryParse(txtChofer.Text, choferId) Then
                MessageBox.Show("El ID del chofer debe ser un número entero", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtChofer.Focus()
                Return False
            End If
        End If


        ' 4. Validar campos numéricos (incluyendo Volumen)
        Dim camposNumericos = {txtAlto, Txtlargo, TxtAncho, Txtmerma, TxtVolumen, Txtpeso}
        ' The control's Tag, set in Camion_Load, supplies the field name in the message, such as
        ' "Valor inválido en Merma".
        For Each txt In camposNumericos
            Dim valor As String = txt.Text
            Dim num As Decimal = 0
            If Not Decimal.TryParse(valor, num) Then
                MessageBox.Show($"Valor inválido en {txt.Tag}", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txt.Focus()
                Return False
            End If
        Next

        ' 5. Validar rangos en merma
        Dim merma As Decimal
        ' This TryParse always succeeds here, because the loop above already rejected non-numeric
        ' merma; it only re-reads the value to check the 0–100 range, both ends inclusive.
        If Decimal.TryParse(Txtmerma.Text, merma) Then
            If merma < 0 Or merma > 100 Then
                MessageBox.Show("La merma debe estar entre 0% y 100%", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Txtmerma.Focus()
                Return False
            End If
        End If


        ' 6. Validar placa única (opcional, si la base de datos así lo requiere)
        If ValidarPlacaUnica() Then
            ' ValidarPlacaUnica returns True when a conflicting row exists, which is why a True
            ' result blocks the save.
            MessageBox.Show("Ya existe un registro con esta placa", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TxtPlaca.Focus()
            Return False
        End If

        ' Every check passed; the plate text box now holds its normalized form.
        Return True
    End Function

    'Validar que placa no exista
    Private Function ValidarPlacaUnica() As Boolean
        ' Counts other rows with the same plate and returns True if there is at least one. When
        ' editing, the current row is excluded so that re-saving an unchanged plate is not
        ' flagged.
        Using cn As New MySqlConnection(cnString)
            cn.Open()
            Dim query As String = "SELECT COUNT(*) FROM tbl_movilidades WHERE Placa = @Placa"

            ' En caso de edición excluir el ID actual
            Dim currentId As Integer
            ' currentId stays 0 when lblId is not a positive integer, so the same test at the
            ' parameter step matches whether " AND id <> @id" was appended.
            If Integer.TryParse(lblId.Text, currentId) AndAlso currentId > 0 Then
                query &= " AND id <> @id"
            End If

            Using cmd As New MySqlCommand(query, cn)
                cmd.Parameters.AddWithValue("@Placa", TxtPlaca.Text.Trim())
                If currentId > 0 Then
                    cmd.Parameters.AddWithValue("@id", currentId)
                End If

                Dim count As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                Return count > 0
            End Using
        End Using
    End Function


    Private Sub Camion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' These Tag values are the display names used in ValidarCampos' invalid-number message.
        txtAlto.Tag = "Alto"
        Txtlargo.Tag = "Largo"
        TxtAncho.Tag = "Ancho"
        Txtmerma.Tag = "Merma"
        TxtVolumen.Tag = "Volumen"
        Txtpeso.Tag = "Peso"


        ConfigurarAutoComplete(
            txtChofer,                  ' TextBox de entrada
            LblChofer,                  ' Label donde se muestra el resultado
            "tbl_transportistas",       ' Tabla a consultar
            "Descripcion",              ' Título para mostrar en el descriptor
            {"id", "Nombres"},          ' Campos a mostrar en el descriptor
            Nothing,                    ' Campo(s) a usar para autocompletado (Nothing para usar los campos a mostrar)
            Nothing,                    ' Campo(s) a usar para búsqueda (Nothing para usar los campos a mostrar)
            "Estado=1",                 ' Condiciones WHERE adicionales sin la palabra WHERE
            4,                          ' Longitud mínima para búsqueda (caracteres)
            False,                      ' No es necesario incluir contraseñas
            False                       ' No es confidencial
        )

        ' The combo is filled on Load so it is ready before SeleccionarTransportista or the user
        ' picks an entry.
        AsegurarTransportistas()

        ' La modalidad SUNAT del traslado se hereda del TIPO del transportista, no
        ' se pide por camión: se ocultan los campos legacy RUC/razón social/dirección.
        LblRucTrans.Visible = False
        ' The legacy boxes are only hidden, not disabled. CboTransportista_SelectedIndexChanged
        ' still writes into them, and AsignarParametros still saves from them.
        TxtRucTransportista.Visible = False
        LblRazonTrans.Visible = False
        TxtRazonSocialTransportista.Visible = False
        LblDirTrans.Visible = False
        TxtDireccionTransportista.Visible = False
        ' Moves the help label up and shrinks the group box to close the gap left by the hidden
        ' rows.
        LblAyudaTrans.Location = New Point(15, 62)
        GrpTransportista.Height = 92
    End Sub

    ''' <summary>
    ''' Rejects NaN and ±Infinity, which would otherwise pass the &lt;= 0 check and propagate
    ''' through the multiplication.
    ''' </summary>
    Private Function EsNumeroValido(valor As Double) As Boolean
        Return Not (Double.IsNaN(valor) OrElse Double.IsInfinity(valor))
    End Function

    ''' <summary>
    ''' Returns the volume in cubic metres, or Nothing for an unknown unit, a non-finite dimension,
    ''' a non-positive dimension or a non-finite result. Example: 200 × 100 × 150 cm gives 3,000,000
    ''' cm³, divided by 1,000,000, which is 3 m³.
    ''' </summary>
    Private Function CalcularVolumenM3Numerico(largo As Double, ancho As Double, alto As Double,
                                               Optional unidadEntrada As String = "mm") As Double?
        Dim factor As Double
        Select Case unidadEntrada.Trim().ToLower()
            ' Each factor is the number of cubic input units in one cubic metre: 1000³ for mm,
            ' 100³ for cm and 1 for m.
            Case "mm" : factor = 1000000000.0
            Case "cm" : factor = 1000000.0
            Case "m" : factor = 1.0
            Case Else : Return Nothing
        End Select
        ' The unit is resolved first, so an unknown unit returns Nothing even when the dimensions
        ' are valid.
        If Not (EsNumeroValido(largo) AndAlso EsNumeroValido(ancho)) OrElse Not EsNumeroValido(alto) Then
            Return Nothing
        End If
        If largo <= 0 OrElse ancho <= 0 OrElse alto <= 0 Then
            Return Nothing
        End If

        Try
            Dim volumenM3 As Double = largo * ancho * alto
            Dim resultado As Double = volumenM3 / factor
            ' Guards against a product that overflows Double to Infinity; Double arithmetic does
            ' not throw for this.
            If Double.IsInfinity(resultado) OrElse Double.IsNaN(resultado) Then
                Return Nothing
            End If
            Return resultado
        Catch ex As OverflowException
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Recomputes TxtVolumen from the three dimension boxes, treating their values as centimetres,
    ''' whenever any of them changes.
    ''' </summary>
    Private Sub InvocarCalculo()

        Dim unidad = "cm"
        Dim anchoStr = TxtAncho.Text.Trim()
        Dim largoStr = Txtlargo.Text.Trim()
        Dim altoStr = txtAlto.Text.Trim()

        ' Validación de campos vacíos y valores cero
        If (String.IsNullOrWhiteSpace(unidad) OrElse unidad = "0") AndAlso
       (String.IsNullOrWhiteSpace(anchoStr) OrElse anchoStr = "0") AndAlso
       (String.IsNullOrWhiteSpace(largoStr) OrElse largoStr = "0") AndAlso
       (String.IsNullOrWhiteSpace(altoStr) OrElse altoStr = "0") Then
            TxtVolumen.Text = "0"
        Else
            ' Cálculo del volumen
            Dim volumen = CalcularVolumenM3Numerico(Val(largoStr), Val(anchoStr), Val(altoStr), unidad)
            ' The "0.######" format drops trailing zeros and keeps up to six decimals, so 3 m³
            ' shows as "3" and 0.0125 as "0.0125".
            TxtVolumen.Text = If(volumen.HasValue, volumen.Value.ToString("0.######"), "0")
        End If

    End Sub

    'Validar valores numericos para campos
    Private Sub CamposNumericos_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAlto.KeyPress, Txtlargo.KeyPress, TxtAncho.KeyPress, Txtmerma.KeyPress, TxtVolumen.KeyPress, Txtpeso.KeyPress
        ' Setting Handled drops the typed character, so only digits, '.' and backspace reach the
        ' box. This filters keystrokes only; ValidarCampos still parses the final text.
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "." AndAlso e.KeyChar <> ChrW(Keys.Back) Then
            e.Handled = True
        End If

        ' Permitir solo un punto decimal
        If e.KeyChar = "." AndAlso CType(sender, TextBox).Text.Contains(".") Then
            e.Handled = True
        End If
    End Sub

    'Validar solo numeros
    Private Sub txtChofer_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtChofer.KeyPress
        ' Permitir solo dígitos y la tecla de retroceso (backspace)
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> ChrW(Keys.Back) Then
            ' Blocks everything except digits and backspace, consistent with the integer check on
            ' the driver id in ValidarCampos.
            e.Handled = True
        End If
    End Sub

    'Validar placa 
    Private Sub TxtPlaca_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtPlaca.KeyPress
        ' Permitir letras, convertirlas automáticamente a mayúsculas
        If Char.IsLetter(e.KeyChar) Then
            ' Replacing KeyChar uppercases letters as they are typed; ValidarCampos still applies
            ' ToUpperInvariant to the whole text.
            e.KeyChar = Char.ToUpper(e.KeyChar)
        End If

        ' Permitir letras, números y guiones
        If Not Char.IsLetterOrDigit(e.KeyChar) AndAlso e.KeyChar <> "-" AndAlso e.KeyChar <> ChrW(Keys.Back) Then
            e.Handled = True
        End If
    End Sub

    'Calcular Volumen
    Private Sub TxtAncho_TextChanged(sender As Object, e As EventArgs) Handles TxtAncho.TextChanged, txtAlto.TextChanged, Txtlargo.TextChanged
        ' One handler serves all three dimension boxes, so editing any of them refreshes the
        ' volume.
        InvocarCalculo()
    End Sub


    'FUNCIONES

    Public Sub CargarCamionPorId(id As Integer)
        ' Fills the form from one row. Setting the dimension texts raises TextChanged, which
        ' recalculates TxtVolumen, and the stored Volumen is then written over it.
        Using cn As New MySqlConnection(cnString)
            cn.Open()
            Dim query As String = "SELECT * FROM tbl_movilidades WHERE id = @id"
            Using cmd As New MySqlCommand(query, cn)
                cmd.Parameters.AddWithValue("@id", id)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        ' Setting lblId to the row id switches BtnGuardar_Click into update mode
                        ' for this record.
                        lblId.Text = reader("id").ToString()
                        TxtPlaca.Text = reader("Placa").ToString()
                        Txtregistro.Text = reader("Registro").ToString()
                        TxtDescripcion.Text = reader("Descripcion").ToString()
                        txtAlto.Text = Convert.ToDecimal(reader("Alto")).ToString("0.00")
                        Txtlargo.Text = Convert.ToDecimal(reader("Largo")).ToString("0.00")
                        TxtAncho.Text = Convert.ToDecimal(reader("Ancho")).ToString("0.00")
                        Txtmerma.Text = Convert.ToDecimal(reader("Merma")).ToString("0.00")
                        TxtVolumen.Text = Convert.ToDecimal(reader("Volumen")).ToString("0.00")
                        Txtpeso.Text = Convert.ToDecimal(reader("Peso")).ToString("0.00")
                        EstablecerTextoSilencioso(txtChofer, reader("id_chofer").ToString(), Nothing)
                        ChkActivo.Checked = If(Convert.ToInt32(reader("Estado")) = 1, True, False)
                        ' Datos del transportista
                        Dim rucLegacy As String = If(IsDBNull(reader("ruc_transportista")), "", reader("ruc_transportista").ToString())
                        Dim razonLegacy As String = If(IsDBNull(reader("razon_social_transportista")), "", reader("razon_social_transportista").ToString())
                        Dim dirLegacy As String = If(IsDBNull(reader("direccion_transportista")), "", reader("direccion_transportista").ToString())
                        Dim idTransp As Integer = 0
                        Try
                            ' Reading a column that is not in the result set throws; the empty
                            ' Catch leaves idTransp at 0, so the selection falls back to the
                            ' legacy RUC.
                            If Not IsDBNull(reader("id_transp_emp")) Then idTransp = Convert.ToInt32(reader("id_transp_emp"))
                        Catch
                        End Try
                        ' Selecting an entry raises SelectedIndexChanged, which overwrites the
                        ' legacy text boxes with the selected item's data.
                        SeleccionarTransportista(idTransp, rucLegacy, razonLegacy, dirLegacy)
                        ' Cargar el nombre del chofer basado en el id
                        CargarNombreChofer(reader("id_chofer").ToString())
                    Else
                        MessageBox.Show("No se encontró el camión con ID: " & id, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Shows "Nombres Apellidos" for the driver id in LblChofer, or a not-found text when no row
    ''' matches or the result is NULL.
    ''' </summary>
    Private Sub CargarNombreChofer(idChofer As String)
        If String.IsNullOrEmpty(idChofer) Then
            LblChofer.Text = ""
        Else
            Using cn As New MySqlConnection(cnString)
                cn.Open()
                Dim query As String = "SELECT concat(Nombres, ' ', Apellidos) Nombre FROM tbl_transportistas WHERE id = @id"
                Using cmd As New MySqlCommand(query, cn)
                    cmd.Parameters.AddWithValue("@id", idChofer)
                    Dim nombre = cmd.ExecuteScalar()
                    If nombre IsNot Nothing AndAlso Not IsDBNull(nombre) Then
                        LblChofer.Text = nombre.ToString()
                    Else
                        LblChofer.Text = "Chofer no encontrado"
                    End If
                End Using
            End Using
        End If
    End Sub

    'TRANSPORTISTA POR MAESTRO
    Private Class ItemTransp
        ''' <summary>
        ''' 0 marks the own/private placeholder, a positive value is a tbl_transp_empresas id, and
        ''' -1 marks a RUC that exists only in legacy columns.
        ''' </summary>
        Public Id As Integer
        ''' <summary>
        ''' Type code: "P" shows as Propia, "A" as Agencia and any other value as Público;
        ''' ActualizarBadgeModalidad treats T and A as public.
        ''' </summary>
        Public Tipo As String = "T"
        Public Ruc As String = ""
        Public Razon As String = ""
        Public Dir As String = ""
        Public Texto As String = ""
        Public Overrides Function ToString() As String
            ' The combo box displays the ToString value, so Texto is the visible label.
            Return Texto
        End Function
    End Class

    ''' <summary>
    ''' Recolors LblModalidad as public (01) or private (02) based on the current selection; it is
    ''' called on combo changes and on RUC text changes.
    ''' </summary>
    Private Sub ActualizarBadgeModalidad()
        Dim esPublico As Boolean
        Dim itm = TryCast(CboTransportista.SelectedItem, ItemTransp)
        If itm Is Nothing Then
            ' Sin maestro (pre-migración): la modalidad depende del RUC legacy.
            esPublico = (TxtRucTransportista.Text.Trim().Length > 0)
        ElseIf itm.Id = -1 Then
            ' Fuera del maestro: sólo hay RUC legacy.
            esPublico = True
        Else
            ' Con maestro: la modalidad sale del TIPO del transportista (P=Privado).
            esPublico = (itm.Tipo = "T" OrElse itm.Tipo = "A")
        End If
        ' Example: the placeholder has Tipo "P", so it shows Privado, while an item outside the
        ' master or a master row of type "T" or "A" shows Público.
        If esPublico Then
            LblModalidad.Text = "🚚 Público (01)"
            LblModalidad.BackColor = Color.FromArgb(255, 244, 220)
            LblModalidad.ForeColor = Color.FromArgb(133, 79, 11)
        Else
            LblModalidad.Text = "🏠 Privado (02)"
            LblModalidad.BackColor = Color.FromArgb(225, 245, 238)
            LblModalidad.ForeColor = Color.FromArgb(15, 110, 86)
        End If
    End Sub

    Private Sub TxtRucTransportista_TextChanged(sender As Object, e As EventArgs) Handles TxtRucTransportista.TextChanged
        ' Keeps the badge in step when the RUC text changes, including the changes written by the
        ' combo handler.
        ActualizarBadgeModalidad()
    End Sub

    ' Llena el combo con el maestro de transportistas desde la BD principal.
    Private Sub AsegurarTransportistas()
        ' Runs its body only once per form instance, after which _transpCargados stays True.
        If _transpCargados Then Return
        CboTransportista.Items.Clear()
        ' The placeholder at index 0 is always present, even when both queries fail, so the combo
        ' is never empty.
        CboTransportista.Items.Add(New ItemTransp() With {.Id = 0, .Tipo = "P", .Texto = "— Propio / privado —"})
        ' One loader for both query shapes: the first includes the tipo column, and the second
        ' omits it and defaults every row to "T". A False return means the query threw.
        Dim cargar As Func(Of Boolean, Boolean) = Function(conTipo As Boolean) As Boolean
                                                      Try
                                                          Using cn As New MySqlConnection(cnString)
                                                              cn.Open()
                                                              Dim sql As String
                                                              If conTipo Then
                                                                  ' Sorting by the boolean (tipo = 'P') DESC lists the
                                                                  ' company's own carriers first, then the rest, by
                                                                  ' business name.
                                                                  sql = "SELECT id, RazonSocial, RUC, Direccion, COALESCE(tipo,'T') AS tipo FROM tbl_transp_empresas WHERE Estado=1 ORDER BY (COALESCE(tipo,'T')='P') DESC, RazonSocial"
                                                              Else
                                                                  sql = "SELECT id, RazonSocial, RUC, Direccion FROM tbl_transp_empresas WHERE Estado=1 ORDER BY RazonSocial"
                                                              End If
                                                              Using cmd As New MySqlCommand(sql, cn)
                                                                  Using rd = cmd.ExecuteReader()
                                                                      While rd.Read()
                                                                          Dim tipo As String = If(conTipo, rd("tipo").ToString(), "T")
                                                                          Dim razon As String = If(IsDBNull(rd("RazonSocial")), "", rd("RazonSocial").ToString())
                                                                          Dim item = New ItemTransp() With {
                                                                          .Id = Convert.ToInt32(rd("id")),
                                                                          .Tipo = tipo,
                                                                          .Ruc = If(IsDBNull(rd("RUC")), "", rd("RUC").ToString()),
                                                                          .Razon = razon,
                                                                          .Dir = If(IsDBNull(rd("Direccion")), "", rd("Direccion").ToString()),
                                                                          .Texto = razon & "  [" & EtiquetaTipo(tipo) & "]"
                                                                      }
                                                                          CboTransportista.Items.Add(item)
                                                                      End While
                                                                  End Using
                                                              End Using
                                                          End Using
                                                          Return True
                                                      Catch
                                                          Return False
                                                      End Try
                                                  End Function

        ' Falls back to the query without tipo when the first attempt fails, for example when that
        ' column is missing.
        If Not cargar(True) Then cargar(False)
        _transpCargados = True
        ' Makes sure something is selected, which fires SelectedIndexChanged and sets the badge.
        If CboTransportista.SelectedIndex < 0 Then CboTransportista.SelectedIndex = 0
    End Sub

    Private Function EtiquetaTipo(t As String) As String
        ' A null or blank code maps to "Público" through Case Else.
        Select Case (If(t, "").Trim().ToUpper())
            Case "P" : Return "Propia"
            Case "A" : Return "Agencia"
            Case Else : Return "Público"
        End Select
    End Function

    ' Selecciona el transportista de la fila (maestro > RUC legacy > ninguno).
    Private Sub SeleccionarTransportista(idTransp As Integer, rucLegacy As String, razonLegacy As String, dirLegacy As String)
        ' Ensures the combo is filled before it is searched; this is a no-op after the first load.
        AsegurarTransportistas()
        If idTransp > 0 Then
            For i As Integer = 0 To CboTransportista.Items.Count - 1
                Dim itm = TryCast(CboTransportista.Items(i), ItemTransp)
                ' Matches the stored master id against the loaded items; the first match is
                ' selected.
                If itm IsNot Nothing AndAlso itm.Id = idTransp Then
                    CboTransportista.SelectedIndex = i
                    Return
                End If
            Next
            ' Referencia a un transportista que ya no está vigente: se conserva.
            Dim h = New ItemTransp() With {
                .Id = idTransp, .Tipo = "T",
                .Ruc = If(rucLegacy, ""), .Razon = If(razonLegacy, ""), .Dir = If(dirLegacy, ""),
                .Texto = If(razonLegacy <> "", razonLegacy, "Transportista #" & idTransp) & "  [inactivo]"
            }
            CboTransportista.Items.Add(h)
            CboTransportista.SelectedItem = h
        Else
            ' Sin maestro: ¿coincide el RUC legacy exactamente con uno de la tabla?
            Dim r As String = If(rucLegacy, "").Trim()
            If r.Length > 0 Then
                For i As Integer = 0 To CboTransportista.Items.Count - 1
                    Dim itm = TryCast(CboTransportista.Items(i), ItemTransp)
                    ' Only master rows (Id > 0) are compared, and the trimmed RUC must match
                    ' exactly; the first match wins.
                    If itm IsNot Nothing AndAlso itm.Id > 0 AndAlso itm.Ruc.Trim() = r Then
                        CboTransportista.SelectedIndex = i
                        Return
                    End If
                Next
                ' RUC suelto (legacy con datos no coincidentes): generar item temporal.
                Dim h = New ItemTransp() With {
                    .Id = -1, .Tipo = "T", .Ruc = r,
                    .Razon = If(razonLegacy, ""), .Dir = If(dirLegacy, ""),
                    .Texto = If(razonLegacy <> "", razonLegacy, "RUC " & r) & "  [fuera del maestro]"
                }
                CboTransportista.Items.Add(h)
                CboTransportista.SelectedItem = h
            Else
                ' With no master id and no RUC, the own/private placeholder is selected.
                CboTransportista.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub CboTransportista_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboTransportista.SelectedIndexChanged
        Dim itm = TryCast(CboTransportista.SelectedItem, ItemTransp)
        If itm Is Nothing Then Return
        ' The placeholder clears the legacy fields, so saving stores NULL in all three carrier
        ' columns.
        If itm.Id = 0 Then
            TxtRucTransportista.Text = ""
            TxtRazonSocialTransportista.Text = ""
            TxtDireccionTransportista.Text = ""
        Else
            ' Any other item, including inactive entries and entries outside the master, copies
            ' its stored data into the hidden boxes used by AsignarParametros.
            TxtRucTransportista.Text = itm.Ruc
            TxtRazonSocialTransportista.Text = itm.Razon
            TxtDireccionTransportista.Text = itm.Dir
        End If
        ActualizarBadgeModalidad()
    End Sub

    ''' <summary>
    ''' Writes the first matching "id - Nombre" row into lblResultado. The label keeps its previous
    ''' text when nothing matches, and shows an error text on failure.
    ''' </summary>
    Private Sub BuscarChoferes(texto As String, lblResultado As Label, nombreTabla As String)
        Using cn As New MySqlConnection(cnString)
            Try
                cn.Open()
                ' El nombre de tabla no puede ir como parámetro: sólo se aceptan identificadores simples
                If Not Regex.IsMatch(If(nombreTabla, ""), "^[A-Za-z0-9_]+$") Then
                    lblResultado.Text = "Error en búsqueda"
                    Exit Sub
                End If
                Dim query As String = $"SELECT id, Nombre FROM {nombreTabla} WHERE Nombre LIKE @texto OR id LIKE @texto LIMIT 10"
                Using cmd As New MySqlCommand(query, cn)
                    ' The same %texto% pattern is matched against both Nombre and id.
                    cmd.Parameters.AddWithValue("@texto", $"%{texto}%")
                    Using reader As MySqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' Exit While stops after the first row, so only one of up to 10
                            ' results is shown.
                            lblResultado.Text = $"{reader("id")} - {reader("Nombre")}"
                            Exit While
                        End While
                    End Using
                End Using
            Catch ex As Exception
                lblResultado.Text = "Error en búsqueda"
            End Try
        End Using
    End Sub


End Class
