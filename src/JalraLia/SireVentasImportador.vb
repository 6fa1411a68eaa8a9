' Loads a pipe-delimited TXT, given bare or as the first .txt entry inside a ZIP, into the MySQL
' table tbl_sire_propuesta_ventas, replacing whatever rows that table already holds for the given
' period. ImportarAsync reads every line into memory and drops a leading "RUC" header. Then, on a
' worker thread, it ensures the table exists and, in one transaction, deletes the period and
' inserts one row per non-blank line. V and D turn positional fields into trimmed text or
' decimals, with DBNull for missing ones. ObtenerSqlCrearTabla and ObtenerSqlInsert supply the
' schema and the 57-column insert whose placeholders must stay in step with the AddWithValue
' calls. Any exception ends as a failed SireImportResult rather than propagating.
Imports System.IO

Namespace JalraLia


    Public Class SireVentasImportador

        ' ══════════════════════════════════════════════════════════════════════════
        '  Crear tabla e importar TXT de la propuesta SIRE Ventas
        ' ══════════════════════════════════════════════════════════════════════════

        Private Shared Function V(f As String(), idx As Integer) As Object
            ' Returns the field at idx trimmed, or DBNull.Value when the line has too few fields
            ' or the field is blank, so short lines insert NULL instead of throwing; e.g. f =
            ' {"20100", "  ACME "} gives V(f, 1) = "ACME" and V(f, 5) = DBNull.Value.
            If idx >= f.Length OrElse String.IsNullOrWhiteSpace(f(idx)) Then Return DBNull.Value
            Return f(idx).Trim
        End Function

        ''' <summary>
        ''' Same range and blank check as V, then parses with NumberStyles.Any under the invariant
        ''' culture: "1,234.50" gives 1234.50 and "(15.00)" gives -15. Text that will not parse also
        ''' yields DBNull.Value, so a bad amount stores NULL rather than failing the import.
        ''' </summary>
        Private Shared Function D(f As String(), idx As Integer) As Object
            If idx >= f.Length OrElse String.IsNullOrWhiteSpace(f(idx)) Then Return DBNull.Value
            Dim r As Decimal
            If Decimal.TryParse(f(idx).Trim, Globalization.NumberStyles.Any,
                            Globalization.CultureInfo.InvariantCulture, r) Then Return r
            Return DBNull.Value
        End Function

        ''' <summary>
        ''' IF NOT EXISTS makes this a no-op once the table exists, so column changes made here do
        ''' not reach an existing table. The insert never names fecha_importacion, so its
        ''' CURRENT_TIMESTAMP default fills it. The indexes cover period, customer document number
        ''' and the type/series/number triple.
        ''' </summary>
        Private Shared Function ObtenerSqlCrearTabla() As String
            Return "CREATE TABLE IF NOT EXISTS `tbl_sire_propuesta_ventas` (" &
           "`id` INT UNSIGNED NOT NULL AUTO_INCREMENT," &
           "`ruc_empresa` VARCHAR(11) NOT NULL," &
           "`razon_social_empresa` VARCHAR(200) NOT NULL," &
           "`periodo` VARCHAR(6) NOT NULL," &
           "`car_sunat` VARCHAR(50) NULL," &
           "`fecha_emision` VARCHAR(10) NULL," &
           "`fecha_vcto_pago` VARCHAR(10) NULL," &
           "`tipo_cp` VARCHAR(2) NULL," &
           "`serie_cdp` VARCHAR(10) NULL," &
           "`anio` VARCHAR(4) NULL," &
           "`nro_cp_inicial` VARCHAR(20) NULL," &
           "`nro_cp_final` VARCHAR(20) NULL," &
           "`tipo_doc_identidad` VARCHAR(2) NULL," &
           "`nro_doc_identidad` VARCHAR(20) NULL," &
           "`razon_social_cliente` VARCHAR(200) NULL," &
           "`valor_fact_exportacion` DECIMAL(18,2) NULL," &
           "`bi_gravada` DECIMAL(18,2) NULL," &
           "`dscto_bi` DECIMAL(18,2) NULL," &
           "`igv_ipm` DECIMAL(18,2) NULL," &
           "`dscto_igv` DECIMAL(18,2) NULL," &
           "`mto_exonerado` DECIMAL(18,2) NULL," &
           "`mto_inafecto` DECIMAL(18,2) NULL," &
           "`isc` DECIMAL(18,2) NULL," &
           "`bi_grav_ivap` DECIMAL(18,2) NULL," &
           "`ivap` DECIMAL(18,2) NULL," &
           "`icbper` DECIMAL(18,2) NULL," &
           "`otros_trib_cargos` DECIMAL(18,2) NULL," &
           "`total_cp` DECIMAL(18,2) NULL," &
           "`moneda` VARCHAR(3) NULL," &
           "`tipo_cambio` DECIMAL(10,3) NULL," &
           "`fec_emision_doc_modificado` VARCHAR(10) NULL," &
           "`tipo_cp_modificado` VARCHAR(2) NULL," &
           "`serie_cp_modificado` VARCHAR(10) NULL," &
           "`nro_cp_modificado` VARCHAR(20) NULL," &
           "`id_proyecto_operadores` VARCHAR(20) NULL," &
           "`tipo_nota` VARCHAR(2) NULL," &
           "`est_comp` VARCHAR(2) NULL," &
           "`car_orig_ind_e_i` VARCHAR(50) NULL," &
           "`clu1` VARCHAR(100) NULL," &
           "`clu2` VARCHAR(100) NULL," &
           "`clu3` VARCHAR(100) NULL," &
           "`clu4` VARCHAR(100) NULL," &
           "`clu5` VARCHAR(100) NULL," &
           "`clu6` VARCHAR(100) NULL," &
           "`clu7` VARCHAR(100) NULL," &
           "`clu8` VARCHAR(100) NULL," &
           "`clu9` VARCHAR(100) NULL," &
           "`clu10` VARCHAR(100) NULL," &
           "`clu11` VARCHAR(100) NULL," &
           "`clu12` VARCHAR(100) NULL," &
           "`clu13` VARCHAR(100) NULL," &
           "`clu14` VARCHAR(100) NULL," &
           "`clu15` VARCHAR(100) NULL," &
           "`clu16` VARCHAR(100) NULL," &
           "`clu17` VARCHAR(100) NULL," &
           "`clu18` VARCHAR(100) NULL," &
           "`clu19` VARCHAR(100) NULL," &
           "`clu20` VARCHAR(100) NULL," &
           "`fecha_importacion` DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP," &
           "PRIMARY KEY (`id`)," &
           "INDEX `idx_periodo` (`periodo`)," &
           "INDEX `idx_cliente` (`nro_doc_identidad`)," &
           "INDEX `idx_tipo_serie_nro` (`tipo_cp`,`serie_cdp`,`nro_cp_inicial`)" &
           ") ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;"
        End Function

        ''' <summary>
        ''' Column names and @-placeholders appear in the same order and must stay in step with the
        ''' 57 parameters ImportarAsync adds per row, one per placeholder, matched by name.
        ''' </summary>
        Private Shared Function ObtenerSqlInsert() As String
            Return "INSERT INTO tbl_sire_propuesta_ventas " &
           "(ruc_empresa,razon_social_empresa,periodo,car_sunat," &
           "fecha_emision,fecha_vcto_pago,tipo_cp,serie_cdp,anio," &
           "nro_cp_inicial,nro_cp_final,tipo_doc_identidad,nro_doc_identidad," &
           "razon_social_cliente,valor_fact_exportacion,bi_gravada,dscto_bi," &
           "igv_ipm,dscto_igv,mto_exonerado,mto_inafecto," &
           "isc,bi_grav_ivap,ivap,icbper,otros_trib_cargos,total_cp," &
           "moneda,tipo_cambio,fec_emision_doc_modificado,tipo_cp_modificado," &
           "serie_cp_modificado,nro_cp_modificado,id_proyecto_operadores," &
           "tipo_nota,est_comp,car_orig_ind_e_i," &
           "clu1,clu2,clu3,clu4,clu5,clu6,clu7,clu8,clu9,clu10," &
           "clu11,clu12,clu13,clu14,clu15,clu16,clu17,clu18,clu19,clu20)" &
           " VALUES " &
           "(@ruc_empresa,@razon_social_empresa,@periodo,@car_sunat," &
           "@fecha_emision,@fecha_vcto_pago,@tipo_cp,@serie_cdp,@anio," &
           "@nro_cp_inicial,@nro_cp_final,@tipo_doc_identidad,@nro_doc_identidad," &
           "@razon_social_cliente,@valor_fact_exportacion,@bi_gravada,@dscto_bi," &
           "@igv_ipm,@dscto_igv,@mto_exonerado,@mto_inafecto," &
           "@isc,@bi_grav_ivap,@ivap,@icbper,@otros_trib_cargos,@total_cp," &
           "@moneda,@tipo_cambio,@fec_emision_doc_modificado,@tipo_cp_modificado," &
           "@serie_cp_modificado,@nro_cp_modificado,@id_proyecto_operadores," &
           "@tipo_nota,@est_comp,@car_orig_ind_e_i," &
           "@clu1,@clu2,@clu3,@clu4,@clu5,@clu6,@clu7,@clu8,@clu9,@clu10," &
           "@clu11,@clu12,@clu13,@clu14,@clu15,@clu16,@clu17,@clu18,@clu19,@clu20)"
        End Function

        ''' <summary>
        ''' All lines are read into memory before the database is touched, so a read failure leaves
        ''' the table unchanged. periodo is both the key of the rows deleted and the fallback period
        ''' for lines whose third field is blank. When progreso is given it receives two messages:
        ''' lines read, and rows inserted.
        ''' </summary>
        Public Shared Async Function ImportarAsync(rutaZip As String, periodo As String,
                                                Optional progreso As IProgress(Of String) = Nothing) _
                                        As Task(Of SireImportResult)
            Try
                ' A missing file returns a failed result at once, without opening the database.
                If Not File.Exists(rutaZip) Then
                    Return SireImportResult.Fallido($"Archivo no encontrado: {rutaZip}")
                End If

                Dim lineas As New List(Of String)
                Dim ext As String = Path.GetExtension(rutaZip).ToLowerInvariant()

                ' ToLowerInvariant makes the check case-insensitive, so ".ZIP" is unpacked too;
                ' any other extension, or none, is read as plain UTF-8 text.
                If ext = ".zip" Then
                    Using fs = New FileStream(rutaZip, FileMode.Open, FileAccess.Read),
                        archivo As New System.IO.Compression.ZipArchive(
                            fs, System.IO.Compression.ZipArchiveMode.Read)

                        ' Only the first entry ending in .txt, in the archive's entry order, is
                        ' read and the rest are ignored; Name is the entry's file name without
                        ' folders, so a .txt inside a subfolder matches as well.
                        Dim entrada = archivo.Entries.FirstOrDefault(Function(e) e.Name.EndsWith(".txt", StringComparison.OrdinalIgnoreCase))
                        If entrada Is Nothing Then
                            Return SireImportResult.Fallido("No se encontró archivo .txt dentro del ZIP.")
                        End If

                        ' Decoding is UTF-8 here as in the plain-text branch, and every line is
                        ' copied into lineas before the archive and stream are disposed.
                        Using sr = New System.IO.StreamReader(entrada.Open, System.Text.Encoding.UTF8)
                            Dim line As String = Await sr.ReadLineAsync()
                            Do While line IsNot Nothing
                                lineas.Add(line)
                                line = Await sr.ReadLineAsync()
                            Loop
                        End Using
                    End Using
                Else
                    lineas.AddRange(File.ReadAllLines(rutaZip, System.Text.Encoding.UTF8))
                End If

                ' Sent before the header is removed, so this count includes a header line and any
                ' blank lines.
                If progreso IsNot Nothing Then progreso.Report($"Líneas leídas del archivo: {lineas.Count}")

                ' Quitar encabezado si existe
                If lineas.Count > 0 AndAlso lineas(0).StartsWith("RUC", StringComparison.OrdinalIgnoreCase) Then
                    ' Only the first line is checked, case-insensitively, for a leading "RUC"; a
                    ' header anywhere else would be treated as data.
                    lineas.RemoveAt(0)
                End If
                ' With no data left the method returns before connecting, so the table is not
                ' created and the period's existing rows are kept.
                If lineas.Count = 0 Then
                    Return SireImportResult.Fallido("El archivo no contiene filas de datos.")
                End If

                Dim filas As Integer = 0
                ' The synchronous database calls run on a thread-pool thread; filas is written
                ' inside the lambda and read only after the Await has completed.
                Await Task.Run(
                Sub()
                    Using cn = DatabaseHelper.GetConnection()
                        cn.Open()

                        ' 1. Crear tabla si no existe
                        Using cmd0 = cn.CreateCommand()
                            ' MySQL commits implicitly on CREATE TABLE, so this step runs before
                            ' the transaction starts and its commit cannot make the delete
                            ' permanent early.
                            cmd0.CommandText = ObtenerSqlCrearTabla()
                            cmd0.ExecuteNonQuery()
                        End Using

                        ' ══ Transacción ══
                        Using tx = cn.BeginTransaction()
                            ' Delete and inserts share tx, so a re-import of a period either
                            ' replaces all of its rows or changes nothing.
                            Try

                                ' 2. Borrar filas previas del mismo periodo
                                Using cmdDel = cn.CreateCommand()
                                    cmdDel.Transaction = tx
                                    ' Rows are matched on the periodo argument, not on the period
                                    ' stored in each line.
                                    cmdDel.CommandText =
                                    "DELETE FROM tbl_sire_propuesta_ventas WHERE periodo = @p"
                                    cmdDel.Parameters.AddWithValue("@p", periodo)
                                    cmdDel.ExecuteNonQuery()
                                End Using

                                ' 3. Insertar todas las líneas del TXT
                                Dim sqlIns = ObtenerSqlInsert()

                                ' Whitespace-only lines are skipped and are not counted in filas.
                                For Each linea In lineas
                                    If String.IsNullOrWhiteSpace(linea) Then Continue For
                                    ' Split keeps empty fields, so positions stay fixed: "A||C"
                                    ' yields three fields, and the empty middle one is stored as
                                    ' NULL. The indexes below count those positions from 0.
                                    Dim f = linea.Split("|"c)

                                    ' Each line gets a fresh command with its own full set of
                                    ' parameters and is executed on its own.
                                    Using cmd = cn.CreateCommand()
                                        cmd.Transaction = tx
                                        cmd.CommandText = sqlIns
                                        cmd.Parameters.AddWithValue("@ruc_empresa", V(f, 0))
                                        cmd.Parameters.AddWithValue("@razon_social_empresa", V(f, 1))
                                        ' Falls back to the periodo argument when the line's third
                                        ' field is blank, because the periodo column is NOT NULL.
                                        cmd.Parameters.AddWithValue("@periodo", If(V(f, 2) Is DBNull.Value, periodo, V(f, 2)))
                                        cmd.Parameters.AddWithValue("@car_sunat", V(f, 3))
                                        cmd.Parameters.AddWithValue("@fecha_emision", V(f, 4))
                                        cmd.Parameters.AddWithValue("@fecha_vcto_pago", V(f, 5))
                                        cmd.Parameters.AddWithValue("@tipo_cp", V(f, 6))
                                        cmd.Parameters.AddWithValue("@serie_cdp", V(f, 7))
                                        ' No field feeds anio, so it is stored as NULL and the
                                        ' next field read is index 8.
                                        cmd.Parameters.AddWithValue("@anio", DBNull.Value)
                                        cmd.Parameters.AddWithValue("@nro_cp_inicial", V(f, 8))
                                        cmd.Parameters.AddWithValue("@nro_cp_final", V(f, 9))
                                        cmd.Parameters.AddWithValue("@tipo_doc_identidad", V(f, 10))
                                        cmd.Parameters.AddWithValue("@nro_doc_identidad", V(f, 11))
                                        cmd.Parameters.AddWithValue("@razon_social_cliente", V(f, 12))
                                        cmd.Parameters.AddWithValue("@valor_fact_exportacion", D(f, 13))
                                        cmd.Parameters.AddWithValue("@bi_gravada", D(f, 14))
                                        cmd.Parameters.AddWithValue("@dscto_bi", D(f, 15))
                                        cmd.Parameters.AddWithValue("@igv_ipm", D(f, 16))
                                        cmd.Parameters.AddWithValue("@dscto_igv", D(f, 17))
                                        cmd.Parameters.AddWithValue("@mto_exonerado", D(f, 18))
                                        cmd.Parameters.AddWithValue("@mto_inafecto", D(f, 19))
                                        cmd.Parameters.AddWithValue("@isc", D(f, 20))
                                        cmd.Parameters.AddWithValue("@bi_grav_ivap", D(f, 21))
                                        cmd.Parameters.AddWithValue("@ivap", D(f, 22))
                                        cmd.Parameters.AddWithValue("@icbper", D(f, 23))
                                        cmd.Parameters.AddWithValue("@otros_trib_cargos", D(f, 24))
                                        cmd.Parameters.AddWithValue("@total_cp", D(f, 25))
                                        cmd.Parameters.AddWithValue("@moneda", V(f, 26))
                                        cmd.Parameters.AddWithValue("@tipo_cambio", D(f, 27))
                                        cmd.Parameters.AddWithValue("@fec_emision_doc_modificado", V(f, 28))
                                        cmd.Parameters.AddWithValue("@tipo_cp_modificado", V(f, 29))
                                        cmd.Parameters.AddWithValue("@serie_cp_modificado", V(f, 30))
                                        cmd.Parameters.AddWithValue("@nro_cp_modificado", V(f, 31))
                                        cmd.Parameters.AddWithValue("@id_proyecto_operadores", V(f, 32))
                                        cmd.Parameters.AddWithValue("@tipo_nota", V(f, 33))
                                        cmd.Parameters.AddWithValue("@est_comp", V(f, 34))
                                        ' Likewise stored as NULL from no field, leaving the
                                        ' fields after index 34 to the clu columns.
                                        cmd.Parameters.AddWithValue("@car_orig_ind_e_i", DBNull.Value)

                                        ' campos clu 1-20
                                        For i = 1 To 20
                                            ' i = 1 reads field 35 and i = 20 reads field 54, so a
                                            ' line needs 55 fields to fill every clu column;
                                            ' shorter lines leave the rest NULL and fields past 54
                                            ' are ignored.
                                            cmd.Parameters.AddWithValue($"@clu{i}", V(f, 34 + i))
                                        Next

                                        cmd.ExecuteNonQuery()
                                        ' Counted only after the insert succeeds; if a later line
                                        ' fails, the count is discarded with the failed result.
                                        filas += 1
                                    End Using
                                Next

                                ' Commit comes only after every line is inserted, so no row from
                                ' this run is committed earlier.
                                tx.Commit()
                            Catch
                                ' Rolling back also undoes the delete; the exception is then
                                ' rethrown so the Await raises it into the outer Catch.
                                tx.Rollback()
                                Throw
                            End Try
                        End Using
                    End Using
                End Sub)

                ' Reached only after the commit, so this message always reports rows that were
                ' stored.
                If progreso IsNot Nothing Then progreso.Report($"Importación de ventas completada: {filas} filas.")

                Dim res As New SireImportResult
                res.Exitoso = True
                res.FilasImportadas = filas
                res.Periodo = periodo
                Return res

            Catch ex As Exception
                ' Any failure (missing ZIP entry aside, which returns earlier), whether an
                ' unreadable file or archive or a database error, ends here as a failed result
                ' carrying the exception message.
                Return SireImportResult.Fallido($"Error importando ventas: {ex.Message}")
            End Try
        End Function

    End Class

End Namespace
