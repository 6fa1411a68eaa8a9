' Stores purchase documents and their detail lines in two MySQL tables, and reads documents back
' by SIRE period. GuardarDocumento opens one connection and one transaction and passes both to
' every private helper, so the existence check, the insert or update, the deletion of old detail
' rows and the insertion of new ones all commit or roll back together. A document is located by
' four values: issuer RUC, document type, series and number. InsertarDocumento and
' ActualizarDocumento both take their values from AgregarParametros, so the parameter names in
' both SQL texts must match the names it adds. ObtenerPorPeriodo uses its own connection with no
' transaction and builds each model through MapearDocumento, which fills only some properties.
Imports MySql.Data.MySqlClient
Imports System.Data

Namespace JalraLia
''' <summary>
''' Repositorio para operaciones CRUD de documentos de compra del monitor
''' </summary>
Public Class DocumentoCompraRepository

    ''' <summary>
    ''' Guarda o actualiza un documento de compra (Insert o Update segun si existe)
    ''' </summary>
    ''' <param name="doc">Documento de compra a guardar</param>
    ''' <returns>ID del documento</returns>
    Public Shared Function GuardarDocumento(doc As DocumentoCompraModel) As Integer
        ' The Using blocks dispose the transaction and connection on every exit, including the
        ' Return inside Try and the rethrow from Catch.
        Using conn = DatabaseHelper.GetConnection()
            conn.Open()
            ' Every helper below receives this transaction and builds its command with it, so all
            ' writes for one save form a single unit.
            Using trans = conn.BeginTransaction()
                Try
                    ' Verificar si existe
                    Dim existe = ExisteDocumento(doc.RucEmisor, doc.TipoDocumento, doc.Serie, doc.Numero, conn, trans)

                    ' Filled by one of the two branches below, and then used as the foreign key
                    ' for every detail row.
                    Dim idDocumento As Integer

                    ' The four-part key decides the path. Saving the same RUC, type, series and
                    ' number twice inserts a new row the first time and updates that row the
                    ' second time.
                    If existe Then
                        ' Actualizar
                        ActualizarDocumento(doc, conn, trans)
                        ' ActualizarDocumento returns nothing, so the id of the updated row is
                        ' read back with the same four-part key inside the same transaction.
                        idDocumento = ObtenerIdDocumento(doc.RucEmisor, doc.TipoDocumento, doc.Serie, doc.Numero, conn, trans)
                    Else
                        ' Insertar
                        idDocumento = InsertarDocumento(doc, conn, trans)
                    End If

                    ' Limpiar detalles previos
                    EliminarDetalles(idDocumento, conn, trans)

                    ' Insertar nuevos detalles
                    For Each detalle In doc.Detalles
                        ' Detail rows are replaced as a whole set. All old rows for this id were
                        ' deleted just above, so a resave with 3 lines after a save with 5 leaves
                        ' exactly 3. An empty Detalles list leaves the document with no detail
                        ' rows. This step also changes the caller's detail objects by writing the
                        ' id into them.
                        detalle.IdDocumento = idDocumento
                        InsertarDetalle(detalle, conn, trans)
                    Next

                    ' The commit happens only after every detail has been inserted. Any exception
                    ' before this point ends in the Catch block and nothing is kept.
                    trans.Commit()
                    Return idDocumento

                Catch ex As Exception
                    ' The rollback undoes the document insert or update and the detail deletion,
                    ' together with any detail rows already written in this call.
                    trans.Rollback()
                    ' The caller gets a generic Exception with a prefixed message. The database
                    ' error stays available as InnerException.
                    Throw New Exception($"Error al guardar documento: {ex.Message}", ex)
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns True when at least one row matches all four key values. Two or more matching rows
    ''' also count as existing.
    ''' </summary>
    Private Shared Function ExisteDocumento(ruc As String, tipo As String, serie As String, numero As String,
                                            conn As MySqlConnection, trans As MySqlTransaction) As Boolean
        Dim sql = "SELECT COUNT(*) FROM tbl_documentos_compra_monitor 
                       WHERE ruc_emisor = @ruc AND tipo_documento = @tipo AND serie = @serie AND numero = @numero"

        Using cmd = New MySqlCommand(sql, conn, trans)
            cmd.Parameters.AddWithValue("@ruc", ruc)
            cmd.Parameters.AddWithValue("@tipo", tipo)
            cmd.Parameters.AddWithValue("@serie", serie)
            cmd.Parameters.AddWithValue("@numero", numero)

            ' COUNT(*) comes back from MySQL as a 64-bit value, so it goes through Convert.ToInt32
            ' instead of a direct cast.
            Dim count = Convert.ToInt32(cmd.ExecuteScalar())
            Return count > 0
        End Using
    End Function

    ''' <summary>
    ''' Inserts the header row and returns its new id. The command holds two statements. The INSERT
    ''' yields no result set, so ExecuteScalar reads the single value from SELECT LAST_INSERT_ID().
    ''' That value is tracked per connection, so inserts from other sessions do not affect it.
    ''' </summary>
    Private Shared Function InsertarDocumento(doc As DocumentoCompraModel, conn As MySqlConnection, trans As MySqlTransaction) As Integer
        ' Columns and VALUES placeholders are listed in the same order. fecha_procesamiento is not
        ' written here; only ActualizarDocumento sets it.
        Dim sql = "INSERT INTO tbl_documentos_compra_monitor (
                ruc_emisor, razon_social_emisor, tipo_documento, serie, numero, fecha_emision, fecha_vcto_pago,
                ruc_receptor, razon_social_receptor, moneda, tipo_cambio,
                base_imponible_gravada, igv, base_imponible_exonerada, base_imponible_inafecta,
                isc, icbper, otros_cargos, total,
                tipo_doc_modificado, serie_doc_modificado, numero_doc_modificado,
                estado_sunat, codigo_respuesta_sunat, mensaje_sunat, fecha_recepcion_sunat,
                xml_content, cdr_content, xml_hash, cdr_hash,
                xml_file_path, cdr_file_path, pdf_file_path,
                origen, periodo_sire, fecha_descarga, usuario_descarga, procesado, observaciones
            ) VALUES (
                @ruc_emisor, @razon_social_emisor, @tipo_documento, @serie, @numero, @fecha_emision, @fecha_vcto_pago,
                @ruc_receptor, @razon_social_receptor, @moneda, @tipo_cambio,
                @base_imponible_gravada, @igv, @base_imponible_exonerada, @base_imponible_inafecta,
                @isc, @icbper, @otros_cargos, @total,
                @tipo_doc_modificado, @serie_doc_modificado, @numero_doc_modificado,
                @estado_sunat, @codigo_respuesta_sunat, @mensaje_sunat, @fecha_recepcion_sunat,
                @xml_content, @cdr_content, @xml_hash, @cdr_hash,
                @xml_file_path, @cdr_file_path, @pdf_file_path,
                @origen, @periodo_sire, @fecha_descarga, @usuario_descarga, @procesado, @observaciones
            ); SELECT LAST_INSERT_ID();"

        Using cmd = New MySqlCommand(sql, conn, trans)
            AgregarParametros(cmd, doc)
            Return Convert.ToInt32(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' The four key columns appear only in the WHERE clause and are never changed. origen,
    ''' periodo_sire, fecha_descarga and usuario_descarga are bound by AgregarParametros but are not
    ''' in the SET list, so those columns keep their values from the first insert.
    ''' fecha_procesamiento is set to the server's NOW() on every update.
    ''' </summary>
    Private Shared Sub ActualizarDocumento(doc As DocumentoCompraModel, conn As MySqlConnection, trans As MySqlTransaction)
        Dim sql = "UPDATE tbl_documentos_compra_monitor SET
                razon_social_emisor = @razon_social_emisor,
                fecha_emision = @fecha_emision,
                fecha_vcto_pago = @fecha_vcto_pago,
                ruc_receptor = @ruc_receptor,
                razon_social_receptor = @razon_social_receptor,
                moneda = @moneda,
                tipo_cambio = @tipo_cambio,
                base_imponible_gravada = @base_imponible_gravada,
                igv = @igv,
                base_imponible_exonerada = @base_imponible_exonerada,
                base_imponible_inafecta = @base_imponible_inafecta,
                isc = @isc,
                icbper = @icbper,
                otros_cargos = @otros_cargos,
                total = @total,
                tipo_doc_modificado = @tipo_doc_modificado,
                serie_doc_modificado = @serie_doc_modificado,
                numero_doc_modificado = @numero_doc_modificado,
                estado_sunat = @estado_sunat,
                codigo_respuesta_sunat = @codigo_respuesta_sunat,
                mensaje_sunat = @mensaje_sunat,
                fecha_recepcion_sunat = @fecha_recepcion_sunat,
                xml_content = @xml_content,
                cdr_content = @cdr_content,
                xml_hash = @xml_hash,
                cdr_hash = @cdr_hash,
                xml_file_path = @xml_file_path,
                cdr_file_path = @cdr_file_path,
                pdf_file_path = @pdf_file_path,
                fecha_procesamiento = NOW(),
                procesado = @procesado,
                observaciones = @observaciones
            WHERE ruc_emisor = @ruc_emisor AND tipo_documento = @tipo_documento 
              AND serie = @serie AND numero = @numero"

        Using cmd = New MySqlCommand(sql, conn, trans)
            AgregarParametros(cmd, doc)
            ' The number of affected rows is not checked. ExisteDocumento has already confirmed
            ' that a matching row exists in this transaction.
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Binds every header value used by the insert and update statements. For each property tested
    ''' against Nothing, a null becomes DBNull.Value so the column is stored as SQL NULL. The CType
    ''' to Object gives both branches of If a common type. Properties passed directly, such as the
    ''' key fields, the amounts, Moneda, Origen and Procesado, are bound exactly as the model holds
    ''' them.
    ''' </summary>
    Private Shared Sub AgregarParametros(cmd As MySqlCommand, doc As DocumentoCompraModel)
        cmd.Parameters.AddWithValue("@ruc_emisor", doc.RucEmisor)
        cmd.Parameters.AddWithValue("@razon_social_emisor", If(doc.RazonSocialEmisor Is Nothing, DBNull.Value, CType(doc.RazonSocialEmisor, Object)))
        cmd.Parameters.AddWithValue("@tipo_documento", doc.TipoDocumento)
        cmd.Parameters.AddWithValue("@serie", doc.Serie)
        cmd.Parameters.AddWithValue("@numero", doc.Numero)
        cmd.Parameters.AddWithValue("@fecha_emision", doc.FechaEmision)
        cmd.Parameters.AddWithValue("@fecha_vcto_pago", If(doc.FechaVctoPago Is Nothing, DBNull.Value, CType(doc.FechaVctoPago, Object)))
        cmd.Parameters.AddWithValue("@ruc_receptor", If(doc.RucReceptor Is Nothing, DBNull.Value, CType(doc.RucReceptor, Object)))
        cmd.Parameters.AddWithValue("@razon_social_receptor", If(doc.RazonSocialReceptor Is Nothing, DBNull.Value, CType(doc.RazonSocialReceptor, Object)))
        cmd.Parameters.AddWithValue("@moneda", doc.Moneda)
        cmd.Parameters.AddWithValue("@tipo_cambio", doc.TipoCambio)
        cmd.Parameters.AddWithValue("@base_imponible_gravada", doc.BaseImponibleGravada)
        cmd.Parameters.AddWithValue("@igv", doc.Igv)
        cmd.Parameters.AddWithValue("@base_imponible_exonerada", doc.BaseImponibleExonerada)
        cmd.Parameters.AddWithValue("@base_imponible_inafecta", doc.BaseImponibleInafecta)
        cmd.Parameters.AddWithValue("@isc", doc.Isc)
        cmd.Parameters.AddWithValue("@icbper", doc.Icbper)
        cmd.Parameters.AddWithValue("@otros_cargos", doc.OtrosCargos)
        cmd.Parameters.AddWithValue("@total", doc.Total)
        cmd.Parameters.AddWithValue("@tipo_doc_modificado", If(doc.TipoDocModificado Is Nothing, DBNull.Value, CType(doc.TipoDocModificado, Object)))
        cmd.Parameters.AddWithValue("@serie_doc_modificado", If(doc.SerieDocModificado Is Nothing, DBNull.Value, CType(doc.SerieDocModificado, Object)))
        cmd.Parameters.AddWithValue("@numero_doc_modificado", If(doc.NumeroDocModificado Is Nothing, DBNull.Value, CType(doc.NumeroDocModificado, Object)))
        cmd.Parameters.AddWithValue("@estado_sunat", If(doc.EstadoSunat Is Nothing, DBNull.Value, CType(doc.EstadoSunat, Object)))
        cmd.Parameters.AddWithValue("@codigo_respuesta_sunat", If(doc.CodigoRespuestaSunat Is Nothing, DBNull.Value, CType(doc.CodigoRespuestaSunat, Object)))
        cmd.Parameters.AddWithValue("@mensaje_sunat", If(doc.MensajeSunat Is Nothing, DBNull.Value, CType(doc.MensajeSunat, Object)))
        cmd.Parameters.AddWithValue("@fecha_recepcion_sunat", If(doc.FechaRecepcionSunat Is Nothing, DBNull.Value, CType(doc.FechaRecepcionSunat, Object)))
        cmd.Parameters.AddWithValue("@xml_content", If(doc.XmlContent Is Nothing, DBNull.Value, CType(doc.XmlContent, Object)))
        cmd.Parameters.AddWithValue("@cdr_content", If(doc.CdrContent Is Nothing, DBNull.Value, CType(doc.CdrContent, Object)))
        cmd.Parameters.AddWithValue("@xml_hash", If(doc.XmlHash Is Nothing, DBNull.Value, CType(doc.XmlHash, Object)))
        cmd.Parameters.AddWithValue("@cdr_hash", If(doc.CdrHash Is Nothing, DBNull.Value, CType(doc.CdrHash, Object)))
        cmd.Parameters.AddWithValue("@xml_file_path", If(doc.XmlFilePath Is Nothing, DBNull.Value, CType(doc.XmlFilePath, Object)))
        cmd.Parameters.AddWithValue("@cdr_file_path", If(doc.CdrFilePath Is Nothing, DBNull.Value, CType(doc.CdrFilePath, Object)))
        cmd.Parameters.AddWithValue("@pdf_file_path", If(doc.PdfFilePath Is Nothing, DBNull.Value, CType(doc.PdfFilePath, Object)))
        cmd.Parameters.AddWithValue("@origen", doc.Origen)
        cmd.Parameters.AddWithValue("@periodo_sire", If(doc.PeriodoSire Is Nothing, DBNull.Value, CType(doc.PeriodoSire, Object)))
        cmd.Parameters.AddWithValue("@fecha_descarga", doc.FechaDescarga)
        cmd.Parameters.AddWithValue("@usuario_descarga", If(doc.UsuarioDescarga Is Nothing, DBNull.Value, CType(doc.UsuarioDescarga, Object)))
        cmd.Parameters.AddWithValue("@procesado", doc.Procesado)
        cmd.Parameters.AddWithValue("@observaciones", If(doc.Observaciones Is Nothing, DBNull.Value, CType(doc.Observaciones, Object)))
    End Sub

    ''' <summary>
    ''' Reads the id of the first row matching the key; there is no ORDER BY. With no match,
    ''' ExecuteScalar returns Nothing and Convert.ToInt32 turns that into 0. GuardarDocumento calls
    ''' this only after ExisteDocumento has returned True on the same transaction.
    ''' </summary>
    Private Shared Function ObtenerIdDocumento(ruc As String, tipo As String, serie As String, numero As String,
                                               conn As MySqlConnection, trans As MySqlTransaction) As Integer
        Dim sql = "SELECT id FROM tbl_documentos_compra_monitor 
                       WHERE ruc_emisor = @ruc AND tipo_documento = @tipo AND serie = @serie AND numero = @numero"

        Using cmd = New MySqlCommand(sql, conn, trans)
            cmd.Parameters.AddWithValue("@ruc", ruc)
            cmd.Parameters.AddWithValue("@tipo", tipo)
            cmd.Parameters.AddWithValue("@serie", serie)
            cmd.Parameters.AddWithValue("@numero", numero)

            Return Convert.ToInt32(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Removes every detail row linked to the document. For an id that was just inserted, there is
    ''' nothing to remove.
    ''' </summary>
    Private Shared Sub EliminarDetalles(idDocumento As Integer, conn As MySqlConnection, trans As MySqlTransaction)
        Dim sql = "DELETE FROM tbl_documentos_compra_detalle WHERE id_documento = @id"

        Using cmd = New MySqlCommand(sql, conn, trans)
            cmd.Parameters.AddWithValue("@id", idDocumento)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Inserts one detail row and returns no id. Its IdDocumento must already be set, which the
    ''' loop in GuardarDocumento does before each call.
    ''' </summary>
    Private Shared Sub InsertarDetalle(detalle As DocumentoCompraDetalleModel, conn As MySqlConnection, trans As MySqlTransaction)
        Dim sql = "INSERT INTO tbl_documentos_compra_detalle (
                id_documento, item, codigo_producto, codigo_sunat, descripcion, unidad_medida,
                cantidad, precio_unitario, valor_unitario, subtotal,
                igv_item, isc_item, icbper_item, total_item, tipo_afectacion_igv
            ) VALUES (
                @id_documento, @item, @codigo_producto, @codigo_sunat, @descripcion, @unidad_medida,
                @cantidad, @precio_unitario, @valor_unitario, @subtotal,
                @igv_item, @isc_item, @icbper_item, @total_item, @tipo_afectacion_igv
            )"

        Using cmd = New MySqlCommand(sql, conn, trans)
            cmd.Parameters.AddWithValue("@id_documento", detalle.IdDocumento)
            cmd.Parameters.AddWithValue("@item", detalle.Item)
            cmd.Parameters.AddWithValue("@codigo_producto", If(detalle.CodigoProducto Is Nothing, DBNull.Value, CType(detalle.CodigoProducto, Object)))
            cmd.Parameters.AddWithValue("@codigo_sunat", If(detalle.CodigoSunat Is Nothing, DBNull.Value, CType(detalle.CodigoSunat, Object)))
            ' Descripcion is bound without a null check, unlike the optional code, unit and
            ' IGV-type fields around it.
            cmd.Parameters.AddWithValue("@descripcion", detalle.Descripcion)
            cmd.Parameters.AddWithValue("@unidad_medida", If(detalle.UnidadMedida Is Nothing, DBNull.Value, CType(detalle.UnidadMedida, Object)))
            cmd.Parameters.AddWithValue("@cantidad", detalle.Cantidad)
            cmd.Parameters.AddWithValue("@precio_unitario", detalle.PrecioUnitario)
            cmd.Parameters.AddWithValue("@valor_unitario", detalle.ValorUnitario)
            cmd.Parameters.AddWithValue("@subtotal", detalle.Subtotal)
            cmd.Parameters.AddWithValue("@igv_item", detalle.IgvItem)
            cmd.Parameters.AddWithValue("@isc_item", detalle.IscItem)
            cmd.Parameters.AddWithValue("@icbper_item", detalle.IcbperItem)
            cmd.Parameters.AddWithValue("@total_item", detalle.TotalItem)
            cmd.Parameters.AddWithValue("@tipo_afectacion_igv", If(detalle.TipoAfectacionIgv Is Nothing, DBNull.Value, CType(detalle.TipoAfectacionIgv, Object)))

            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Obtiene documentos por periodo SIRE
    ''' </summary>
    Public Shared Function ObtenerPorPeriodo(periodo As String) As List(Of DocumentoCompraModel)
        ' Returns an empty list when no row has the given period. The query runs on a fresh
        ' connection outside any transaction, so it sees only committed saves.
        Dim lista As New List(Of DocumentoCompraModel)

        Using conn = DatabaseHelper.GetConnection()
            conn.Open()

            ' Rows are ordered by issue date, newest first. The list keeps the order in which the
            ' reader returns them.
            Dim sql = "SELECT * FROM tbl_documentos_compra_monitor WHERE periodo_sire = @periodo ORDER BY fecha_emision DESC"

            Using cmd = New MySqlCommand(sql, conn)
                cmd.Parameters.AddWithValue("@periodo", periodo)

                ' The reader is disposed before its command and connection, in the reverse order
                ' of the nested Using blocks.
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        Dim doc = MapearDocumento(dr)
                        lista.Add(doc)
                    End While
                End Using
            End Using
        End Using

        Return lista
    End Function

    ''' <summary>
    ''' Fills only id, the four key fields, issuer name, issue date, total, SUNAT status and the
    ''' processed flag. Every other model property keeps whatever default DocumentoCompraModel gives
    ''' it, including Detalles. Only razon_social_emisor and estado_sunat are checked with IsDBNull,
    ''' which needs an ordinal, hence GetOrdinal. A NULL in any other column read here makes the
    ''' typed getter throw.
    ''' </summary>
    Private Shared Function MapearDocumento(dr As MySqlDataReader) As DocumentoCompraModel
        Return New DocumentoCompraModel With {
            .Id = dr.GetInt32("id"),
            .RucEmisor = dr.GetString("ruc_emisor"),
            .RazonSocialEmisor = If(dr.IsDBNull(dr.GetOrdinal("razon_social_emisor")), Nothing, dr.GetString("razon_social_emisor")),
            .TipoDocumento = dr.GetString("tipo_documento"),
            .Serie = dr.GetString("serie"),
            .Numero = dr.GetString("numero"),
            .FechaEmision = dr.GetDateTime("fecha_emision"),
            .Total = dr.GetDecimal("total"),
            .EstadoSunat = If(dr.IsDBNull(dr.GetOrdinal("estado_sunat")), Nothing, dr.GetString("estado_sunat")),
            .Procesado = dr.GetBoolean("procesado")
        }
    End Function

End Class
End Namespace
