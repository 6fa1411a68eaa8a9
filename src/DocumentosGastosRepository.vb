''' <summary>
''' Capa de datos para la pestaña Documentos y gastos del cierre de OC.
''' Tablas: tbl_oc_historial_documentos, tbl_oc_documento_archivos,
'''         tbl_oc_gastos_importacion
''' </summary>
Public Class DocumentosGastosRepository

    Private ReadOnly helper As DatabaseHelper

    Public Sub New()
        helper = New DatabaseHelper()
    End Sub

    ''' <summary>
    ''' Obtiene todos los documentos registrados para una OC.
    ''' </summary>
    Public Function ObtenerDocumentosOC(idOC As Integer) As DataTable
        Dim query As String =
            "SELECT d.id_documento, d.tipo_documento, d.numero_documento,
                    d.fecha_documento, d.fecha_recepcion, d.nombre_archivo,
                    d.estado_documento, d.usuario_carga, d.fecha_carga,
                    CASE WHEN a.id IS NOT NULL THEN 'Sí' ELSE 'No' END AS adjunto_online,
                    a.bytes_originales AS adjunto_bytes
             FROM tbl_oc_historial_documentos d
             LEFT JOIN tbl_oc_documento_archivos a ON a.id_documento = d.id_documento
             WHERE d.id_oc = @id_oc
             ORDER BY d.fecha_carga DESC"
        Dim parameters As MySql.Data.MySqlClient.MySqlParameter() = {
            MySqlParameterHelper.CreateIntParameter("@id_oc", idOC)
        }
        ' The LEFT JOIN keeps documents that have no stored file, so every document for the OC is
        ' listed with adjunto_online 'No' and a NULL adjunto_bytes when no
        ' tbl_oc_documento_archivos row matches. When a file row does match, adjunto_bytes is the
        ' original file length that GuardarArchivoEnBD wrote, not the content. Rows come newest
        ' upload first. A document that matched several file rows would appear once per match.
        Return DatabaseHelper.ExecuteQuery(query, parameters)
    End Function

    ''' <summary>
    ''' Actualiza el estado de un documento (aprobar / rechazar).
    ''' </summary>
    Public Sub ActualizarEstadoDocumento(idDocumento As Integer, nuevoEstado As String, usuario As String)
        Dim query As String =
            "UPDATE tbl_oc_historial_documentos SET
               estado_documento = @estado,
               usuario_revision = @usuario,
               fecha_revision = NOW()
             WHERE id_documento = @id"
        Dim parameters As MySql.Data.MySqlClient.MySqlParameter() = {
            New MySql.Data.MySqlClient.MySqlParameter("@estado", nuevoEstado),
            New MySql.Data.MySqlClient.MySqlParameter("@usuario", If(String.IsNullOrWhiteSpace(usuario), CType(DBNull.Value, Object), usuario)),
            New MySql.Data.MySqlClient.MySqlParameter("@id", idDocumento)
        }
        ' The status is written exactly as given, with no PENDIENTE default, unlike
        ' ActualizarDocumento. The reviewer is set to NULL when the user is blank or whitespace,
        ' and the review time comes from the server clock through NOW().
        DatabaseHelper.ExecuteNonQuery(query, parameters)
    End Sub

    ''' <summary>
    ''' Elimina un documento del historial (no borra el archivo en disco).
    ''' </summary>
    Public Sub EliminarDocumento(idDocumento As Integer)
        ' Issues a single DELETE against tbl_oc_historial_documentos and no statement against
        ' tbl_oc_documento_archivos, so any stored Base64 copy is handled only by whatever the
        ' schema does for that id_documento.
        DatabaseHelper.ExecuteNonQuery(
            "DELETE FROM tbl_oc_historial_documentos WHERE id_documento = @id",
            New MySql.Data.MySqlClient.MySqlParameter() {
                New MySql.Data.MySqlClient.MySqlParameter("@id", idDocumento)
            })
    End Sub

    ''' <summary>
    ''' Obtiene los datos de un documento por su ID (para edición).
    ''' </summary>
    Public Function ObtenerDocumentoPorId(idDocumento As Integer) As DataRow
        ' SELECT * returns every column of the history row, so callers read fields by column name
        ' rather than by position.
        Dim query As String = "SELECT * FROM tbl_oc_historial_documentos WHERE id_documento = @id"
        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(query, New MySql.Data.MySqlClient.MySqlParameter() {
            New MySql.Data.MySqlClient.MySqlParameter("@id", idDocumento)
        })
        ' An unknown id, or a Nothing table from the helper, yields Nothing instead of an
        ' exception, so callers must check for Nothing before reading the row.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Actualiza los campos editables de un documento existente.
    ''' </summary>
    Public Sub ActualizarDocumento(idDocumento As Integer, tipoDocumento As String, numeroDocumento As String,
                                   fechaDocumento As Nullable(Of Date), fechaRecepcion As Nullable(Of Date),
                                   ruta As String, nombreArchivo As String, tamano As Nullable(Of Integer),
                                   observaciones As String, estado As String)
        ' The COALESCE on the three file columns keeps the stored path, name and size when the
        ' matching parameter is NULL. For example, ruta "" becomes DBNull, so archivo_ruta keeps
        ' its old value. Every other column is overwritten, so a blank number, missing date or
        ' blank observations clears the stored value.
        Dim q As String =
            "UPDATE tbl_oc_historial_documentos SET
               tipo_documento=@tipo, numero_documento=@numero,
               fecha_documento=@fecha_doc, fecha_recepcion=@fecha_rec,
               archivo_ruta=COALESCE(@ruta, archivo_ruta),
               nombre_archivo=COALESCE(@nombre, nombre_archivo),
               tamano_archivo=COALESCE(@tamano, tamano_archivo),
               observaciones=@obs, estado_documento=@estado
             WHERE id_documento=@id"
        ' Upper bound 9 gives ten slots, one for each placeholder in the statement above.
        Dim ps = New MySql.Data.MySqlClient.MySqlParameter(9) {}
        ps(0) = New MySql.Data.MySqlClient.MySqlParameter("@tipo", tipoDocumento)
        ps(1) = New MySql.Data.MySqlClient.MySqlParameter("@numero", If(String.IsNullOrWhiteSpace(numeroDocumento), CType(DBNull.Value, Object), numeroDocumento))
        ps(2) = New MySql.Data.MySqlClient.MySqlParameter("@fecha_doc", If(fechaDocumento.HasValue, CType(fechaDocumento.Value, Object), DBNull.Value))
        ps(3) = New MySql.Data.MySqlClient.MySqlParameter("@fecha_rec", If(fechaRecepcion.HasValue, CType(fechaRecepcion.Value, Object), DBNull.Value))
        ps(4) = New MySql.Data.MySqlClient.MySqlParameter("@ruta", If(String.IsNullOrWhiteSpace(ruta), CType(DBNull.Value, Object), ruta))
        ps(5) = New MySql.Data.MySqlClient.MySqlParameter("@nombre", If(String.IsNullOrWhiteSpace(nombreArchivo), CType(DBNull.Value, Object), nombreArchivo))
        ps(6) = New MySql.Data.MySqlClient.MySqlParameter("@tamano", If(tamano.HasValue, CType(tamano.Value, Object), DBNull.Value))
        ps(7) = New MySql.Data.MySqlClient.MySqlParameter("@obs", If(String.IsNullOrWhiteSpace(observaciones), CType(DBNull.Value, Object), observaciones))
        ' A blank status is written as PENDIENTE, so an edit that sends no status resets an
        ' approved or rejected document to pending.
        ps(8) = New MySql.Data.MySqlClient.MySqlParameter("@estado", If(String.IsNullOrWhiteSpace(estado), "PENDIENTE", estado))
        ps(9) = New MySql.Data.MySqlClient.MySqlParameter("@id", idDocumento)
        ' The metadata UPDATE runs first and is not wrapped in a transaction here. If the later
        ' file copy throws, for example while reading the file, the new metadata stays committed.
        DatabaseHelper.ExecuteNonQuery(q, ps)
        ' Si hay archivo nuevo, guardar también en BD
        If Not String.IsNullOrWhiteSpace(ruta) AndAlso IO.File.Exists(ruta) Then
            ' The file is copied into the database only when a non-blank path exists on disk at
            ' this moment. Otherwise the previously stored Base64 row, if any, is left as it was.
            GuardarArchivoEnBD(idDocumento, ruta)
        End If
    End Sub

    ''' <summary>
    ''' Inserta un nuevo documento en tbl_oc_historial_documentos.
    ''' Retorna el id_documento generado.
    ''' </summary>
    Public Function InsertarDocumento(idOC As Integer, tipoDocumento As String, numeroDocumento As String,
                                      fechaDocumento As Nullable(Of Date), fechaRecepcion As Nullable(Of Date),
                                      ruta As String, nombreArchivo As String, tamano As Nullable(Of Integer),
                                      observaciones As String, estado As String, usuario As String) As Integer
        ' Both statements travel in one command, so LAST_INSERT_ID() runs on the same connection
        ' as the INSERT and returns the id_documento just generated. The INSERT yields no result
        ' set, so the scalar read is the SELECT's value. fecha_carga comes from the server clock.
        Dim query As String =
            "INSERT INTO tbl_oc_historial_documentos
               (id_oc, tipo_documento, numero_documento, fecha_documento, fecha_recepcion,
                archivo_ruta, nombre_archivo, tamano_archivo, observaciones,
                estado_documento, usuario_carga, fecha_carga)
             VALUES
               (@id_oc, @tipo, @numero, @fecha_doc, @fecha_rec,
                @ruta, @nombre, @tamano, @obs, @estado, @usuario, NOW());
             SELECT LAST_INSERT_ID();"
        ' Unlike the other text fields, usuario is passed through unchanged, so a blank user is
        ' stored as blank rather than NULL.
        Dim parameters As MySql.Data.MySqlClient.MySqlParameter() = {
            New MySql.Data.MySqlClient.MySqlParameter("@id_oc", idOC),
            New MySql.Data.MySqlClient.MySqlParameter("@tipo", tipoDocumento),
            New MySql.Data.MySqlClient.MySqlParameter("@numero", If(String.IsNullOrWhiteSpace(numeroDocumento), CType(DBNull.Value, Object), numeroDocumento)),
            New MySql.Data.MySqlClient.MySqlParameter("@fecha_doc", If(fechaDocumento.HasValue, CType(fechaDocumento.Value, Object), DBNull.Value)),
            New MySql.Data.MySqlClient.MySqlParameter("@fecha_rec", If(fechaRecepcion.HasValue, CType(fechaRecepcion.Value, Object), DBNull.Value)),
            New MySql.Data.MySqlClient.MySqlParameter("@ruta", If(String.IsNullOrWhiteSpace(ruta), CType(DBNull.Value, Object), ruta)),
            New MySql.Data.MySqlClient.MySqlParameter("@nombre", If(String.IsNullOrWhiteSpace(nombreArchivo), CType(DBNull.Value, Object), nombreArchivo)),
            New MySql.Data.MySqlClient.MySqlParameter("@tamano", If(tamano.HasValue, CType(tamano.Value, Object), DBNull.Value)),
            New MySql.Data.MySqlClient.MySqlParameter("@obs", If(String.IsNullOrWhiteSpace(observaciones), CType(DBNull.Value, Object), observaciones)),
            New MySql.Data.MySqlClient.MySqlParameter("@estado", If(String.IsNullOrWhiteSpace(estado), "PENDIENTE", estado)),
            New MySql.Data.MySqlClient.MySqlParameter("@usuario", usuario)
        }
        ' Convert.ToInt32 narrows the scalar to Integer. A Nothing scalar would give 0, while a
        ' DBNull would throw.
        Dim idDoc As Integer = Convert.ToInt32(DatabaseHelper.ExecuteScalar(query, parameters))
        ' Guardar archivo físico en BD
        If Not String.IsNullOrWhiteSpace(ruta) AndAlso IO.File.Exists(ruta) Then
            ' The file copy runs only after the insert, because the archivo row needs the id that
            ' the insert just produced.
            GuardarArchivoEnBD(idDoc, ruta)
        End If
        Return idDoc
    End Function

    ''' <summary>
    ''' Lee el archivo de un documento desde su ruta y lo guarda en
    ''' tbl_oc_documento_archivos como BLOB Base64.
    ''' </summary>
    Public Sub GuardarArchivoEnBD(idDocumento As Integer, rutaArchivo As String)
        ' The whole file is loaded into memory. A missing path throws here, which is why both
        ' callers check IO.File.Exists first.
        Dim bytes() As Byte = IO.File.ReadAllBytes(rutaArchivo)
        ' Base64 turns each 3 bytes into 4 characters, so a 300,000-byte PDF is stored as 400,000
        ' characters.
        Dim b64 As String = Convert.ToBase64String(bytes)
        Dim sha As String
        Using sh = Security.Cryptography.SHA256.Create()
            ' BitConverter produces uppercase pairs joined by dashes, such as "AB-0F-...".
            ' Removing the dashes and lowercasing gives the 64-character hex form of the 32-byte
            ' SHA-256 digest, computed over the raw bytes rather than the Base64 text.
            sha = BitConverter.ToString(sh.ComputeHash(bytes)).Replace("-", "").ToLowerInvariant()
        End Using
        ' Example: "C:\docs\Factura.PDF" gives "pdf". A path without an extension gives "", which
        ' is stored as NULL extension and NULL mime type.
        Dim ext As String = IO.Path.GetExtension(rutaArchivo).TrimStart("."c).ToLowerInvariant()
        ' The stored name is taken from the path on disk, not from the nombreArchivo the callers
        ' pass for the history row, so the two names can differ.
        Dim nombre As String = IO.Path.GetFileName(rutaArchivo)
        ' This is an upsert. When the insert hits an existing unique key, the existing file row is
        ' overwritten with the new content, hash and length, and fecha_creacion is reset to the
        ' time of this save.
        Dim q As String =
            "INSERT INTO tbl_oc_documento_archivos
               (id_documento, nombre_archivo, extension, mime_type, contenido_b64, bytes_originales, hash_sha256)
             VALUES (@id, @nombre, @ext, @mime, @b64, @bytes, @hash)
             ON DUPLICATE KEY UPDATE
               nombre_archivo=@nombre, extension=@ext, mime_type=@mime,
               contenido_b64=@b64, bytes_originales=@bytes, hash_sha256=@hash,
               fecha_creacion=NOW()"
        ' Upper bound 6 gives seven slots, one for each placeholder in the statement above.
        Dim ps = New MySql.Data.MySqlClient.MySqlParameter(6) {}
        ps(0) = New MySql.Data.MySqlClient.MySqlParameter("@id", idDocumento)
        ps(1) = New MySql.Data.MySqlClient.MySqlParameter("@nombre", nombre)
        ps(2) = New MySql.Data.MySqlClient.MySqlParameter("@ext", If(String.IsNullOrEmpty(ext), CType(DBNull.Value, Object), ext))
        ps(3) = New MySql.Data.MySqlClient.MySqlParameter("@mime", MimeTypePorExtension(ext))
        ps(4) = New MySql.Data.MySqlClient.MySqlParameter("@b64", b64)
        ' bytes_originales holds the length in bytes, not the content. It is the number
        ' ObtenerDocumentosOC reports as adjunto_bytes.
        ps(5) = New MySql.Data.MySqlClient.MySqlParameter("@bytes", bytes.Length)
        ps(6) = New MySql.Data.MySqlClient.MySqlParameter("@hash", sha)
        DatabaseHelper.ExecuteNonQuery(q, ps)
    End Sub

    ''' <summary>
    ''' Lee el archivo de un documento desde la BD.
    ''' Devuelve su contenido en bytes, o Nothing si no existe.
    ''' </summary>
    Public Function LeerArchivoDeBD(idDocumento As Integer) As Byte()
        ' Reads back the Base64 text written by GuardarArchivoEnBD, keyed by the same
        ' id_documento.
        Dim q As String = "SELECT contenido_b64 FROM tbl_oc_documento_archivos WHERE id_documento = @id"
        Dim result As Object = DatabaseHelper.ExecuteScalar(q, New MySql.Data.MySqlClient.MySqlParameter() {
            New MySql.Data.MySqlClient.MySqlParameter("@id", idDocumento)})
        ' No matching row gives Nothing and a NULL column gives DBNull. Both are returned as
        ' Nothing, meaning there is no stored file.
        If result Is Nothing OrElse IsDBNull(result) Then Return Nothing
        ' Reverses the Base64 encoding from GuardarArchivoEnBD and returns the original bytes.
        ' Text that is not valid Base64 throws FormatException.
        Return Convert.FromBase64String(result.ToString())
    End Function

    ''' <summary>
    ''' The return type is Object so that DBNull can go straight into a MySqlParameter. The match is
    ''' case-sensitive, which holds here because GuardarArchivoEnBD lowercases the extension first.
    ''' Any unlisted extension, such as "txt", maps to application/octet-stream.
    ''' </summary>
    Private Function MimeTypePorExtension(ext As String) As Object
        If String.IsNullOrEmpty(ext) Then Return DBNull.Value
        Select Case ext
            Case "pdf" : Return "application/pdf"
            Case "xml" : Return "application/xml"
            Case "jpg", "jpeg" : Return "image/jpeg"
            Case "png" : Return "image/png"
            Case "xlsx" : Return "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
            Case "xls" : Return "application/vnd.ms-excel"
            Case "docx" : Return "application/vnd.openxmlformats-officedocument.wordprocessingml.document"
            Case "doc" : Return "application/msword"
            Case "zip" : Return "application/zip"
            Case Else : Return "application/octet-stream"
        End Select
    End Function

    ''' <summary>
    ''' Obtiene los gastos de importación de una OC.
    ''' </summary>
    Public Function ObtenerGastosImportacion(idOC As Integer) As DataTable
        ' Expenses come newest first by fecha_gasto. Rows with a NULL date sort last in a MySQL
        ' DESC order. monto_mxn is the column that the montoLocal argument of the insert and
        ' update methods fills.
        Dim query As String =
            "SELECT id_gasto, concepto, tipo_gasto, monto, moneda, tipo_cambio,
                    monto_mxn, fecha_gasto, proveedor_gasto, numero_factura_gasto,
                    estado_gasto
             FROM tbl_oc_gastos_importacion
             WHERE id_oc = @id_oc
             ORDER BY fecha_gasto DESC"
        Dim parameters As MySql.Data.MySqlClient.MySqlParameter() = {
            MySqlParameterHelper.CreateIntParameter("@id_oc", idOC)
        }
        Return DatabaseHelper.ExecuteQuery(query, parameters)
    End Function

    ''' <summary>Obtiene un gasto por su ID.</summary>
    Public Function ObtenerGastoPorId(idGasto As Integer) As DataRow
        ' Same lookup pattern as ObtenerDocumentoPorId: every column, and Nothing when no row
        ' matches.
        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
            "SELECT * FROM tbl_oc_gastos_importacion WHERE id_gasto = @id",
            New MySql.Data.MySqlClient.MySqlParameter() {
                New MySql.Data.MySqlClient.MySqlParameter("@id", idGasto)
            })
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>Actualiza un gasto existente.</summary>
    Public Sub ActualizarGastoImportacion(idGasto As Integer, concepto As String, tipoGasto As String,
                                          monto As Decimal, moneda As String, tipoCambio As Nullable(Of Decimal),
                                          montoLocal As Nullable(Of Decimal), fechaGasto As Nullable(Of Date),
                                          proveedor As String, numeroFactura As String,
                                          estado As String, observaciones As String)
        ' There is no COALESCE here, so every column is replaced. Passing Nothing for the exchange
        ' rate, local amount or date clears the stored value. The local amount is stored as given
        ' and is never computed from monto and tipo_cambio. For example, 100 USD at 17.5 needs the
        ' caller to pass 1750.
        Dim q As String =
            "UPDATE tbl_oc_gastos_importacion SET
               concepto=@concepto, tipo_gasto=@tipo, monto=@monto, moneda=@moneda,
               tipo_cambio=@tc, monto_mxn=@local, fecha_gasto=@fecha,
               proveedor_gasto=@proveedor, numero_factura_gasto=@numero,
               estado_gasto=@estado, observaciones=@obs
             WHERE id_gasto=@id"
        ' Upper bound 11 gives twelve slots, one for each placeholder in the statement above.
        Dim ps = New MySql.Data.MySqlClient.MySqlParameter(11) {}
        ps(0) = New MySql.Data.MySqlClient.MySqlParameter("@concepto", concepto)
        ps(1) = New MySql.Data.MySqlClient.MySqlParameter("@tipo", tipoGasto)
        ps(2) = New MySql.Data.MySqlClient.MySqlParameter("@monto", monto)
        ps(3) = New MySql.Data.MySqlClient.MySqlParameter("@moneda", moneda)
        ps(4) = New MySql.Data.MySqlClient.MySqlParameter("@tc", If(tipoCambio.HasValue, CType(tipoCambio.Value, Object), DBNull.Value))
        ps(5) = New MySql.Data.MySqlClient.MySqlParameter("@local", If(montoLocal.HasValue, CType(montoLocal.Value, Object), DBNull.Value))
        ps(6) = New MySql.Data.MySqlClient.MySqlParameter("@fecha", If(fechaGasto.HasValue, CType(fechaGasto.Value, Object), DBNull.Value))
        ps(7) = New MySql.Data.MySqlClient.MySqlParameter("@proveedor", If(String.IsNullOrWhiteSpace(proveedor), CType(DBNull.Value, Object), proveedor))
        ps(8) = New MySql.Data.MySqlClient.MySqlParameter("@numero", If(String.IsNullOrWhiteSpace(numeroFactura), CType(DBNull.Value, Object), numeroFactura))
        ' A blank status falls back to PENDIENTE, the same default that the gasto insert and the
        ' document methods use.
        ps(9) = New MySql.Data.MySqlClient.MySqlParameter("@estado", If(String.IsNullOrWhiteSpace(estado), "PENDIENTE", estado))
        ps(10) = New MySql.Data.MySqlClient.MySqlParameter("@obs", If(String.IsNullOrWhiteSpace(observaciones), CType(DBNull.Value, Object), observaciones))
        ps(11) = New MySql.Data.MySqlClient.MySqlParameter("@id", idGasto)
        DatabaseHelper.ExecuteNonQuery(q, ps)
    End Sub

    ''' <summary>Actualiza solo el estado de un gasto.</summary>
    Public Sub ActualizarEstadoGasto(idGasto As Integer, nuevoEstado As String)
        ' Writes the status exactly as given, with no blank default and no reviewer or timestamp
        ' columns, unlike ActualizarEstadoDocumento.
        DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_oc_gastos_importacion SET estado_gasto=@e WHERE id_gasto=@id",
            New MySql.Data.MySqlClient.MySqlParameter() {
                New MySql.Data.MySqlClient.MySqlParameter("@e", nuevoEstado),
                New MySql.Data.MySqlClient.MySqlParameter("@id", idGasto)
            })
    End Sub

    ''' <summary>Elimina un gasto de importación.</summary>
    Public Sub EliminarGasto(idGasto As Integer)
        DatabaseHelper.ExecuteNonQuery(
            "DELETE FROM tbl_oc_gastos_importacion WHERE id_gasto=@id",
            New MySql.Data.MySqlClient.MySqlParameter() {
                New MySql.Data.MySqlClient.MySqlParameter("@id", idGasto)
            })
    End Sub

    ''' <summary>
    ''' Inserta un nuevo gasto de importación.
    ''' </summary>
    Public Sub InsertarGastoImportacion(idOC As Integer, concepto As String, tipoGasto As String, monto As Decimal,
                                        moneda As String, tipoCambio As Nullable(Of Decimal), montoLocal As Nullable(Of Decimal),
                                        fechaGasto As Nullable(Of Date), proveedor As String, numeroFactura As String,
                                        estado As String, observaciones As String, usuario As String,
                                        Optional idCompra As Integer = 0)

        ' usuario_registro and a server-side fecha_registro are filled on insert. The generated
        ' id_gasto is not read back.
        Dim query As String = "INSERT INTO tbl_oc_gastos_importacion
        (id_oc, id_compra, concepto, tipo_gasto, monto, moneda, tipo_cambio, monto_mxn, fecha_gasto, 
         proveedor_gasto, numero_factura_gasto, estado_gasto, observaciones, usuario_registro, fecha_registro)
        VALUES (@id_oc, @id_compra, @concepto, @tipo, @monto, @moneda, @tipo_cambio, @monto_local, @fecha_gasto,
                @proveedor, @numero_factura, @estado, @obs, @usuario, NOW())"

        ' The default idCompra of 0, or any value of 0 or below, is stored as NULL, so the expense
        ' is linked to a purchase only when a positive id is passed.
        Dim parameters As MySql.Data.MySqlClient.MySqlParameter() = {
        New MySql.Data.MySqlClient.MySqlParameter("@id_oc", idOC),
        New MySql.Data.MySqlClient.MySqlParameter("@id_compra", If(idCompra > 0, CType(idCompra, Object), DBNull.Value)),
        New MySql.Data.MySqlClient.MySqlParameter("@concepto", concepto),
        New MySql.Data.MySqlClient.MySqlParameter("@tipo", tipoGasto),
        New MySql.Data.MySqlClient.MySqlParameter("@monto", monto),
        New MySql.Data.MySqlClient.MySqlParameter("@moneda", moneda),
        New MySql.Data.MySqlClient.MySqlParameter("@tipo_cambio", If(tipoCambio.HasValue, CType(tipoCambio.Value, Object), DBNull.Value)),
        New MySql.Data.MySqlClient.MySqlParameter("@monto_local", If(montoLocal.HasValue, CType(montoLocal.Value, Object), DBNull.Value)),
        New MySql.Data.MySqlClient.MySqlParameter("@fecha_gasto", If(fechaGasto.HasValue, CType(fechaGasto.Value, Object), DBNull.Value)),
        New MySql.Data.MySqlClient.MySqlParameter("@proveedor", If(String.IsNullOrWhiteSpace(proveedor), CType(DBNull.Value, Object), proveedor)),
        New MySql.Data.MySqlClient.MySqlParameter("@numero_factura", If(String.IsNullOrWhiteSpace(numeroFactura), CType(DBNull.Value, Object), numeroFactura)),
        New MySql.Data.MySqlClient.MySqlParameter("@estado", If(String.IsNullOrWhiteSpace(estado), "PENDIENTE", estado)),
        New MySql.Data.MySqlClient.MySqlParameter("@obs", If(String.IsNullOrWhiteSpace(observaciones), CType(DBNull.Value, Object), observaciones)),
        New MySql.Data.MySqlClient.MySqlParameter("@usuario", usuario)
    }

        ' The statement returns nothing to the caller, so callers that need the new row must
        ' reload it, for example with ObtenerGastosImportacion.
        DatabaseHelper.ExecuteNonQuery(query, parameters)

    End Sub

End Class
