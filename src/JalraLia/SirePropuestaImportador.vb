' Loads a SIRE purchase proposal export, given either as a ZIP holding a .txt file or as the text
' file itself, into the MySQL table tbl_sire_propuesta_compras. ImportarAsync reads every line
' into memory, drops an optional header and hands the list to a background task. That task makes
' sure the table and its later columns exist, then runs one transaction: it deletes the period's
' rows and inserts each pipe-separated line as one row. V and D turn the split fields into
' parameter values, with DBNull for blanks. The three SQL builders supply the DDL and the INSERT
' text that the parameter names must match.
Imports System.IO
Imports System.IO.Compression
Imports MySql.Data.MySqlClient

Namespace JalraLia
''' <summary>
''' Holds only Shared members and no fields, so calls share no state; each import opens its own
''' connection and transaction.
''' </summary>
Public Class SirePropuestaImportador

    ''' <summary>Campo de texto; campo vacío → DBNull.Value.</summary>
    Private Shared Function V(f As String(), idx As Integer) As Object
        ' An index past the end means the line had fewer fields than expected, so short lines
        ' yield NULL columns instead of throwing IndexOutOfRangeException.
        If idx >= f.Length OrElse
           String.IsNullOrWhiteSpace(f(idx)) Then
            Return DBNull.Value
        End If
        Return f(idx).Trim()
    End Function

    ''' <summary>Campo decimal; campo vacío o no numérico → DBNull.Value.</summary>
    Private Shared Function D(f As String(), idx As Integer) As Object
        ' Same length and blank checks as V, so a missing or empty amount is stored as SQL NULL
        ' and not as zero.
        If idx >= f.Length OrElse
           String.IsNullOrWhiteSpace(f(idx)) Then
            Return DBNull.Value
        End If
        Dim d2 As Decimal
        ' InvariantCulture with NumberStyles.Any takes '.' as the decimal point and ',' as a
        ' thousands separator, so "1,250.75" becomes 1250.75. A value that fails to parse gives
        ' DBNull instead of an exception, so one bad amount does not abort the whole import.
        If Decimal.TryParse(f(idx).Trim(),
                            Globalization.NumberStyles.Any,
                            Globalization.CultureInfo.InvariantCulture,
                            d2) Then
            Return d2
        End If
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Any path whose extension is not .zip is read as plain text. periodo only decides which
    ''' existing rows are deleted and is echoed in the result. Every failure, including database
    ''' errors, comes back as a Fallido result, so callers check Exitoso and need not catch
    ''' exceptions.
    ''' </summary>
    Public Shared Async Function ImportarAsync(rutaZip As String, periodo As String,
                                               Optional progreso As IProgress(Of String) = Nothing) As Task(Of SireImportResult)
        Try
            If Not File.Exists(rutaZip) Then
                Return SireImportResult.Fallido($"Archivo no encontrado: {rutaZip}")
            End If

            ' ── Extraer TXT (soporta ZIP y TXT directamente) ──────────────────
            Dim lineas As New List(Of String)

            ' Lower-casing the extension makes ".ZIP" and ".Zip" take the archive branch too.
            Dim ext = Path.GetExtension(rutaZip).ToLowerInvariant()
            If ext = ".zip" Then
                Using fs As New FileStream(rutaZip, FileMode.Open, FileAccess.Read)
                    Using zip As New ZipArchive(fs, ZipArchiveMode.Read)
                        ' Only the first entry whose name ends in .txt is used, and any other text
                        ' entries are ignored. Name is the file-name part of the entry, so a .txt
                        ' inside a folder of the archive still matches.
                        Dim txtEntry = zip.Entries.FirstOrDefault(
                            Function(e) e.Name.EndsWith(".txt", StringComparison.OrdinalIgnoreCase))
                        If txtEntry Is Nothing Then
                            Return SireImportResult.Fallido("No se encontró archivo .txt dentro del ZIP.")
                        End If
                        Using sr As New StreamReader(txtEntry.Open(), System.Text.Encoding.UTF8)
                            Dim l As String
                            Do
                                ' ReadLineAsync returns Nothing only at end of stream. Empty lines
                                ' are kept here and skipped later at the insert loop.
                                l = Await sr.ReadLineAsync()
                                If l IsNot Nothing Then lineas.Add(l)
                            Loop While l IsNot Nothing
                        End Using
                    End Using
                End Using
            Else
                ' Archivo TXT directo
                lineas.AddRange(File.ReadAllLines(rutaZip, System.Text.Encoding.UTF8))
            End If

            ' The count still includes the header line, if there is one.
            progreso?.Report($"Líneas leídas del archivo: {lineas.Count}")

            ' ── Quitar encabezado si lo hay ───────────────────
            If lineas.Count > 0 AndAlso lineas(0).StartsWith("RUC", StringComparison.OrdinalIgnoreCase) Then
                lineas.RemoveAt(0)
            End If

            ' Running out of lines here means nothing was read, or only the header, so the
            ' database is never touched and existing rows for the period stay in place.
            If lineas.Count = 0 Then
                Return SireImportResult.Fallido("El archivo no contiene filas de datos.")
            End If

            ' ── Insertar en BD ─────────────────────────────────────────────────
            Dim filasInsertadas As Integer = 0
            ' The ADO.NET calls inside are synchronous, so they run on a thread-pool thread.
            ' filasInsertadas is captured by the lambda and is only read after the Await finishes.
            Await Task.Run(
                Sub()
                    ' GetConnection is expected to return a connection that is not yet open, since
                    ' Open is called on it right away.
                    Using cn = DatabaseHelper.GetConnection()
                        cn.Open()
                        ' ── 1. Crear tabla si no existe ───────────────────────────
                        ' DDL commits implicitly in MySQL, so it runs before the transaction opens.
                        Using cmd = cn.CreateCommand()
                            cmd.CommandText = ObtenerSqlCrearTabla()
                            cmd.ExecuteNonQuery()
                        End Using

                        ' ── 1b. Agregar columnas nuevas a tablas ya existentes ────
                        Using cmd = cn.CreateCommand()
                            ' Runs on every import, right after CREATE TABLE, so a table that
                            ' already existed without the newer columns gets them before the
                            ' INSERT names them.
                            cmd.CommandText = ObtenerSqlAlterTabla()
                            cmd.ExecuteNonQuery()
                        End Using

                        ' Wrapping the delete and all inserts in one transaction means a failure
                        ' on any line puts the period back exactly as it was before.
                        Using tx = cn.BeginTransaction()
                            Try

                                ' ── 2. Borrar datos del mismo PERIODO ────────────────────
                                Using cmd = cn.CreateCommand()
                                    ' With MySqlClient, a command on a connection with an open
                                    ' transaction must be given that transaction explicitly, so
                                    ' every command inside this block sets it.
                                    cmd.Transaction = tx
                                    cmd.CommandText =
                                        "DELETE FROM tbl_sire_propuesta_compras WHERE periodo = @periodo"
                                    cmd.Parameters.AddWithValue("@periodo", periodo)
                                    cmd.ExecuteNonQuery()
                                End Using

                                ' ── 3. Insertar fila por fila ────────────────────────────
                                Dim sql As String = ObtenerSqlInsert()

                                For Each linea In lineas
                                    ' Blank or whitespace-only lines are skipped before splitting,
                                    ' so they are neither inserted nor counted.
                                    If String.IsNullOrWhiteSpace(linea) Then Continue For

                                    ' Cada campo en su columna (separado por tubería |)
                                    Dim campos = linea.Split("|"c)

                                    ' Each line gets a new command with its own parameter set, and
                                    ' the same SQL text from ObtenerSqlInsert is reused. Extra
                                    ' fields after index 79 are ignored, and missing ones become
                                    ' NULL through V and D.
                                    Using cmd = cn.CreateCommand()
                                        cmd.Transaction = tx
                                        cmd.CommandText = sql
                                        ' ── Parámetros campos 0-40 ───────────────────────
                                        cmd.Parameters.AddWithValue("@ruc_empresa", V(campos, 0))
                                        cmd.Parameters.AddWithValue("@razon_social_empresa", V(campos, 1))
                                        cmd.Parameters.AddWithValue("@periodo", V(campos, 2))
                                        cmd.Parameters.AddWithValue("@car_sunat", V(campos, 3))
                                        cmd.Parameters.AddWithValue("@fecha_emision", V(campos, 4))
                                        cmd.Parameters.AddWithValue("@fecha_vcto_pago", V(campos, 5))
                                        cmd.Parameters.AddWithValue("@tipo_cp", V(campos, 6))
                                        cmd.Parameters.AddWithValue("@serie_cdp", V(campos, 7))
                                        cmd.Parameters.AddWithValue("@anio", V(campos, 8))
                                        cmd.Parameters.AddWithValue("@nro_cp_inicial", V(campos, 9))
                                        cmd.Parameters.AddWithValue("@nro_cp_final", V(campos, 10))
                                        cmd.Parameters.AddWithValue("@tipo_doc_identidad", V(campos, 11))
                                        cmd.Parameters.AddWithValue("@nro_doc_identidad", V(campos, 12))
                                        cmd.Parameters.AddWithValue("@razon_social_proveedor", V(campos, 13))
                                        ' Indexes 14 to 24 and 26 go through D because their
                                        ' columns are DECIMAL. All other fields are bound as
                                        ' trimmed text, even numeric-looking ones such as
                                        ' porc_part, because their columns are VARCHAR.
                                        cmd.Parameters.AddWithValue("@bi_gravado_dg", D(campos, 14))
                                        cmd.Parameters.AddWithValue("@igv_ipm_dg", D(campos, 15))
                                        cmd.Parameters.AddWithValue("@bi_gravado_dgng", D(campos, 16))
                                        cmd.Parameters.AddWithValue("@igv_ipm_dgng", D(campos, 17))
                                        cmd.Parameters.AddWithValue("@bi_gravado_dng", D(campos, 18))
                                        cmd.Parameters.AddWithValue("@igv_ipm_dng", D(campos, 19))
                                        cmd.Parameters.AddWithValue("@valor_adq_ng", D(campos, 20))
                                        cmd.Parameters.AddWithValue("@isc", D(campos, 21))
                                        cmd.Parameters.AddWithValue("@icbper", D(campos, 22))
                                        cmd.Parameters.AddWithValue("@otros_trib_cargos", D(campos, 23))
                                        cmd.Parameters.AddWithValue("@total_cp", D(campos, 24))
                                        cmd.Parameters.AddWithValue("@moneda", V(campos, 25))
                                        cmd.Parameters.AddWithValue("@tipo_cambio", D(campos, 26))
                                        cmd.Parameters.AddWithValue("@fec_emision_doc_mod", V(campos, 27))
                                        cmd.Parameters.AddWithValue("@tipo_cp_modificado", V(campos, 28))
                                        cmd.Parameters.AddWithValue("@serie_cp_modificado", V(campos, 29))
                                        cmd.Parameters.AddWithValue("@cod_dam_dsi", V(campos, 30))
                                        cmd.Parameters.AddWithValue("@nro_cp_modificado", V(campos, 31))
                                        cmd.Parameters.AddWithValue("@clasif_bss_sss", V(campos, 32))
                                        cmd.Parameters.AddWithValue("@id_proyecto_operadores", V(campos, 33))
                                        cmd.Parameters.AddWithValue("@porc_part", V(campos, 34))
                                        cmd.Parameters.AddWithValue("@imb", V(campos, 35))
                                        cmd.Parameters.AddWithValue("@car_orig_ind_e_i", V(campos, 36))
                                        cmd.Parameters.AddWithValue("@detraccion", V(campos, 37))
                                        cmd.Parameters.AddWithValue("@tipo_nota", V(campos, 38))
                                        cmd.Parameters.AddWithValue("@est_comp", V(campos, 39))
                                        cmd.Parameters.AddWithValue("@incal", V(campos, 40))

                                        ' ── Parámetros campos 41-79 (columnas CLU, índices 41-79) ─
                                        For j As Integer = 1 To 39
                                            ' j runs from 1 to 39, so @clu1 takes campos(41) and
                                            ' @clu39 takes campos(79). This matches the clu1 to
                                            ' clu39 columns in the table and the INSERT.
                                            cmd.Parameters.AddWithValue($"@clu{j}", V(campos, 40 + j))
                                        Next

                                        ' With INSERT IGNORE, a statement that MySQL ignores
                                        ' reports 0 affected rows. The total therefore counts rows
                                        ' actually written, not lines processed.
                                        filasInsertadas += cmd.ExecuteNonQuery()
                                    End Using
                                Next

                                ' Commit happens only after every line has gone in. Until then,
                                ' the deleted rows are still recoverable by rollback.
                                tx.Commit()
                            Catch
                                ' Rollback undoes the delete as well. Throw then passes the
                                ' original exception on to the outer Catch, which turns it into a
                                ' Fallido result, so a partial filasInsertadas is never returned.
                                tx.Rollback()
                                Throw
                            End Try
                        End Using
                    End Using
                End Sub)

            ' This report is only reached after the background task finished and the transaction
            ' was committed.
            progreso?.Report($"Importación completada: {filasInsertadas} filas registradas.")

            ' FilasImportadas is the number of rows actually inserted.
            Return New SireImportResult With {
                .Exitoso = True,
                .FilasImportadas = filasInsertadas,
                .Periodo = periodo
            }

        Catch ex As Exception
            ' Only ex.Message is kept, so the stack trace and inner exceptions are not part of the
            ' returned result.
            Return SireImportResult.Fallido($"Error importando: {ex.Message}")
        End Try
    End Function

    ''' <summary>SQL para crear tbl_sire_propuesta_compras si no existe.</summary>
    Private Shared Function ObtenerSqlCrearTabla() As String
        ' id and fecha_importacion are filled by the database, because the INSERT leaves them out.
        ' ruc_empresa, razon_social_empresa and periodo are NOT NULL. None of the three secondary
        ' indexes is unique: they serve the per-period delete and lookups by supplier document and
        ' by document type, series and number. Because of this, only the primary key can cause a
        ' duplicate-key conflict.
        Return "CREATE TABLE IF NOT EXISTS `tbl_sire_propuesta_compras` (" &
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
            "`razon_social_proveedor` VARCHAR(200) NULL," &
            "`bi_gravado_dg` DECIMAL(18,2) NULL," &
            "`igv_ipm_dg` DECIMAL(18,2) NULL," &
            "`bi_gravado_dgng` DECIMAL(18,2) NULL," &
            "`igv_ipm_dgng` DECIMAL(18,2) NULL," &
            "`bi_gravado_dng` DECIMAL(18,2) NULL," &
            "`igv_ipm_dng` DECIMAL(18,2) NULL," &
            "`valor_adq_ng` DECIMAL(18,2) NULL," &
            "`isc` DECIMAL(18,2) NULL," &
            "`icbper` DECIMAL(18,2) NULL," &
            "`otros_trib_cargos` DECIMAL(18,2) NULL," &
            "`total_cp` DECIMAL(18,2) NULL," &
            "`moneda` VARCHAR(3) NULL," &
            "`tipo_cambio` DECIMAL(10,3) NULL," &
            "`fec_emision_doc_mod` VARCHAR(10) NULL," &
            "`tipo_cp_modificado` VARCHAR(2) NULL," &
            "`serie_cp_modificado` VARCHAR(10) NULL," &
            "`cod_dam_dsi` VARCHAR(20) NULL," &
            "`nro_cp_modificado` VARCHAR(20) NULL," &
            "`clasif_bss_sss` VARCHAR(10) NULL," &
            "`id_proyecto_operadores` VARCHAR(20) NULL," &
            "`porc_part` VARCHAR(10) NULL," &
            "`imb` VARCHAR(10) NULL," &
            "`car_orig_ind_e_i` VARCHAR(50) NULL," &
            "`detraccion` VARCHAR(10) NULL," &
            "`tipo_nota` VARCHAR(2) NULL," &
            "`est_comp` VARCHAR(2) NULL," &
            "`incal` VARCHAR(5) NULL," &
            "`clu1` VARCHAR(100) NULL, `clu2` VARCHAR(100) NULL, `clu3` VARCHAR(100) NULL," &
            "`clu4` VARCHAR(100) NULL, `clu5` VARCHAR(100) NULL, `clu6` VARCHAR(100) NULL," &
            "`clu7` VARCHAR(100) NULL, `clu8` VARCHAR(100) NULL, `clu9` VARCHAR(100) NULL," &
            "`clu10` VARCHAR(100) NULL, `clu11` VARCHAR(100) NULL, `clu12` VARCHAR(100) NULL," &
            "`clu13` VARCHAR(100) NULL, `clu14` VARCHAR(100) NULL, `clu15` VARCHAR(100) NULL," &
            "`clu16` VARCHAR(100) NULL, `clu17` VARCHAR(100) NULL, `clu18` VARCHAR(100) NULL," &
            "`clu19` VARCHAR(100) NULL, `clu20` VARCHAR(100) NULL, `clu21` VARCHAR(100) NULL," &
            "`clu22` VARCHAR(100) NULL, `clu23` VARCHAR(100) NULL, `clu24` VARCHAR(100) NULL," &
            "`clu25` VARCHAR(100) NULL, `clu26` VARCHAR(100) NULL, `clu27` VARCHAR(100) NULL," &
            "`clu28` VARCHAR(100) NULL, `clu29` VARCHAR(100) NULL, `clu30` VARCHAR(100) NULL," &
            "`clu31` VARCHAR(100) NULL, `clu32` VARCHAR(100) NULL, `clu33` VARCHAR(100) NULL," &
            "`clu34` VARCHAR(100) NULL, `clu35` VARCHAR(100) NULL, `clu36` VARCHAR(100) NULL," &
            "`clu37` VARCHAR(100) NULL, `clu38` VARCHAR(100) NULL, `clu39` VARCHAR(100) NULL," &
            "`fecha_importacion` DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP," &
            "PRIMARY KEY (`id`)," &
            "INDEX `idx_periodo` (`periodo`)," &
            "INDEX `idx_ruc_proveedor` (`nro_doc_identidad`)," &
            "INDEX `idx_tipo_serie_nro` (`tipo_cp`,`serie_cdp`,`nro_cp_inicial`)" &
            ") ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;"
    End Function

    ''' <summary>SQL ALTER para agregar columnas nuevas a tablas ya existentes.</summary>
    Private Shared Function ObtenerSqlAlterTabla() As String
        ' Covers exactly the fourteen columns from fec_emision_doc_mod to incal. Each clause does
        ' nothing when its column already exists, so the statement can run on every import. The
        ' clu columns are not included here, so they must already be present in any existing
        ' table.
        Return "ALTER TABLE `tbl_sire_propuesta_compras` " &
            "ADD COLUMN IF NOT EXISTS `fec_emision_doc_mod` VARCHAR(10) NULL, " &
            "ADD COLUMN IF NOT EXISTS `tipo_cp_modificado` VARCHAR(2) NULL, " &
            "ADD COLUMN IF NOT EXISTS `serie_cp_modificado` VARCHAR(10) NULL, " &
            "ADD COLUMN IF NOT EXISTS `cod_dam_dsi` VARCHAR(20) NULL, " &
            "ADD COLUMN IF NOT EXISTS `nro_cp_modificado` VARCHAR(20) NULL, " &
            "ADD COLUMN IF NOT EXISTS `clasif_bss_sss` VARCHAR(10) NULL, " &
            "ADD COLUMN IF NOT EXISTS `id_proyecto_operadores` VARCHAR(20) NULL, " &
            "ADD COLUMN IF NOT EXISTS `porc_part` VARCHAR(10) NULL, " &
            "ADD COLUMN IF NOT EXISTS `imb` VARCHAR(10) NULL, " &
            "ADD COLUMN IF NOT EXISTS `car_orig_ind_e_i` VARCHAR(50) NULL, " &
            "ADD COLUMN IF NOT EXISTS `detraccion` VARCHAR(10) NULL, " &
            "ADD COLUMN IF NOT EXISTS `tipo_nota` VARCHAR(2) NULL, " &
            "ADD COLUMN IF NOT EXISTS `est_comp` VARCHAR(2) NULL, " &
            "ADD COLUMN IF NOT EXISTS `incal` VARCHAR(5) NULL;"
    End Function

    ''' <summary>SQL INSERT parametrizado con 80 columnas (41 fijas + 39 CLU).</summary>
    Private Shared Function ObtenerSqlInsert() As String
        ' Parameters are bound by name, so the AddWithValue calls can come in any order. Still,
        ' every @name listed here must be added exactly once per command, and the column list and
        ' VALUES list must stay in the same order.
        Return "INSERT IGNORE INTO tbl_sire_propuesta_compras " &
               "(ruc_empresa,razon_social_empresa,periodo,car_sunat,fecha_emision," &
               "fecha_vcto_pago,tipo_cp,serie_cdp,anio,nro_cp_inicial,nro_cp_final," &
               "tipo_doc_identidad,nro_doc_identidad,razon_social_proveedor," &
               "bi_gravado_dg,igv_ipm_dg,bi_gravado_dgng,igv_ipm_dgng," &
               "bi_gravado_dng,igv_ipm_dng,valor_adq_ng,isc,icbper," &
               "otros_trib_cargos,total_cp,moneda,tipo_cambio," &
               "fec_emision_doc_mod,tipo_cp_modificado,serie_cp_modificado," &
               "cod_dam_dsi,nro_cp_modificado,clasif_bss_sss," &
               "id_proyecto_operadores,porc_part,imb,car_orig_ind_e_i," &
               "detraccion,tipo_nota,est_comp,incal," &
               "clu1,clu2,clu3,clu4,clu5,clu6,clu7,clu8,clu9,clu10,clu11,clu12,clu13," &
               "clu14,clu15,clu16,clu17,clu18,clu19,clu20,clu21,clu22,clu23,clu24," &
               "clu25,clu26,clu27,clu28,clu29,clu30,clu31,clu32,clu33,clu34,clu35," &
               "clu36,clu37,clu38,clu39) " &
               "VALUES (@ruc_empresa,@razon_social_empresa,@periodo,@car_sunat," &
               "@fecha_emision,@fecha_vcto_pago,@tipo_cp,@serie_cdp,@anio," &
               "@nro_cp_inicial,@nro_cp_final,@tipo_doc_identidad,@nro_doc_identidad," &
               "@razon_social_proveedor,@bi_gravado_dg,@igv_ipm_dg,@bi_gravado_dgng," &
               "@igv_ipm_dgng,@bi_gravado_dng,@igv_ipm_dng,@valor_adq_ng,@isc," &
               "@icbper,@otros_trib_cargos,@total_cp,@moneda,@tipo_cambio," &
               "@fec_emision_doc_mod,@tipo_cp_modificado,@serie_cp_modificado," &
               "@cod_dam_dsi,@nro_cp_modificado,@clasif_bss_sss," &
               "@id_proyecto_operadores,@porc_part,@imb,@car_orig_ind_e_i," &
               "@detraccion,@tipo_nota,@est_comp,@incal," &
               "@clu1,@clu2,@clu3,@clu4,@clu5,@clu6,@clu7,@clu8,@clu9,@clu10,@clu11,@clu12,@clu13," &
               "@clu14,@clu15,@clu16,@clu17,@clu18,@clu19,@clu20,@clu21,@clu22,@clu23,@clu24," &
               "@clu25,@clu26,@clu27,@clu28,@clu29,@clu30,@clu31,@clu32,@clu33,@clu34,@clu35," &
               "@clu36,@clu37,@clu38,@clu39)"
    End Function

End Class
End Namespace
