''' <summary>
''' Decides how a saved document is printed, using the printer configuration stored for its document
''' type, its series and this computer's name. Orders ("PD") get a ticket, then are marked state 2
''' and their lock is released. Other documents get a raw or PDF ticket and the invoice PDF, or only
''' the PDF, depending on the print type. The printer is chosen before any output is built, so a
''' cancelled choice stops the work early.
''' </summary>
Module InvocaImpresiones


    Public Sub MandaImpresionComprobantes(TipDocumento As String, Serie As Integer, Numero As Integer, Rutadoc As String, Print As Boolean)
        Dim Temp As New DataSet
        Dim TipoImpresion As Integer = 0
        Dim IdPapel As Integer = 0
        Dim Impresoratermica As String = ""
        Dim TipoArchivoImpresión As Integer = 0
        ' Columns are read by position: printer name, print type, paper id and driver (used as the
        ' file type).
        Temp = CargaDS("select IMPRESORA,TIPO,PAPEL, Driver from tbl_imprinters where td='" + EscaparSql(TipDocumento) + "' and serie=" + Serie.ToString + " and terminal='" + EscaparSql(My.Computer.Name) + "'")

        ' Only exactly one configuration row is used; no rows or duplicate rows fall to the final
        ' branch, which only builds the PDF.
        If Temp.Tables(0).Rows.Count = 1 Then

            Impresoratermica = Temp.Tables(0).Rows(0).Item(0).ToString()
            TipoImpresion = Temp.Tables(0).Rows(0).Item(1)
            IdPapel = Temp.Tables(0).Rows(0).Item(2)
            TipoArchivoImpresión = Temp.Tables(0).Rows(0).Item(3)

            If TipDocumento = "PD" Then

                ' ── Resolver impresora ANTES de generar el ticket ──
                Dim impDestinoPedido As String = Impresoratermica
                ' With Print false the configured printer is used as is, without asking the user.
                If Print Then
                    impDestinoPedido = ImpresoraHelper.ResolverImpresora(
                        Impresoratermica, "PD", Serie, My.Computer.Name, "Imprimir pedido")
                End If

                ' An empty destination skips the ticket, but the order is still set to state 2 and
                ' its lock released.
                If Not String.IsNullOrWhiteSpace(impDestinoPedido) Then TiketPedido80mm.Pedido80mm(Serie, Numero, impDestinoPedido)

                UpdateRegistrosS("update tbl_pedidoh set estado=2 where id_terminal=" + Serie.ToString + " and id_venta=" + Numero.ToString + ";")
                ' Errors when releasing the lock are ignored, so they cannot undo the state change
                ' already written.
                Try

                    BloqueoPedido.Liberar(Serie, Numero)
                Catch

                End Try

            Else
                ' ── Resolver impresora ANTES de generar PDF/ticket ──
                Dim impDestino As String = Impresoratermica
                ' Only print type 2 asks for a printer; type 3 goes straight to the PDF with the
                ' caller's Print flag.
                If Print AndAlso TipoImpresion = 2 Then
                    impDestino = ImpresoraHelper.ResolverImpresora(
                        Impresoratermica, TipDocumento, Serie, My.Computer.Name, "Imprimir comprobante")
                    If String.IsNullOrWhiteSpace(impDestino) Then
                        ' Usuario canceló la impresión — no actualizar estado
                        Temp.Dispose()
                        Return
                    End If
                End If

                ' ── Copias desde tbl_imppaper.Copias ──
                If TipoImpresion = 2 Then

                    ' A file type of 1 sends a raw ticket with the configured copy count; any
                    ' other value builds a PDF ticket instead.
                    If TipoArchivoImpresión = 1 Then
                        Dim CopiasPapel As Integer = CopiasDelPapel(IdPapel)
                        ' Papeles 1 y 4 usan el ancho estrecho; los demás, el ancho estándar.
                        Dim PageWidth As Integer
                        Select Case IdPapel
                            Case 1, 4 : PageWidth = Eprint.PUNTOS_58MM
                            Case Else : PageWidth = Eprint.PUNTOS_80MM
                        End Select

                        TicketComprobante80mm.Comprobante80mm(
                            Serie, Numero, TipDocumento, impDestino, CopiasPapel, "B",
                            True, False, True, PageWidth)

                    Else
                        PDFTicket80mm.PdfTickets80mm(Serie, Numero, TipDocumento, impDestino, IdPapel, Print)
                    End If
                    ' The invoice PDF is still produced for type 2, with Print false so it is not
                    ' printed a second time.
                    PDFInvocador.PdfFacturas(TipDocumento, Serie, Numero, Rutadoc, False)
                ElseIf TipoImpresion = 3 Then
                    PDFInvocador.PdfFacturas(TipDocumento, Serie, Numero, Rutadoc, Print)
                End If
            End If
        Else
            If Print AndAlso TipDocumento <> "PD" Then
                PDFInvocador.PdfFacturas(TipDocumento, Serie, Numero, Rutadoc, Print)
            End If
        End If

        ' The cancel path disposes Temp itself before returning early.
        Temp.Dispose()
    End Sub

    ' ── Lee tbl_imppaper.Copias para el idPapel dado ─────────────────────────
    ' Devuelve 1 si no existe o si Copias no está informado.
    ' Máximo 5 copias por seguridad (evita accidentes de configuración).
    Private Function CopiasDelPapel(idPapel As Integer) As Integer
        Try
            ' IFNULL turns an empty Copias into 1 before it is parsed.
            Dim sql As String = "SELECT IFNULL(Copias,1) FROM tbl_imppaper WHERE id=" & idPapel.ToString
            Dim raw As String = Conexion.BuscarDato(sql, 0)
            Dim n As Integer
            ' Values are capped at 5: a stored 8 gives 5, a stored 3 gives 3, and 0 or non-numeric
            ' text falls through to 1.
            If Integer.TryParse(raw, n) AndAlso n > 0 Then Return Math.Min(n, 5)
        Catch
        End Try
        ' Any exception while reading also ends here with a single copy.
        Return 1
    End Function

    ' Escapa un valor de texto para incluirlo entre comillas simples en SQL.
    Private Function EscaparSql(valor As String) As String
        If valor Is Nothing Then Return ""
        ' Backslashes are doubled and quotes doubled, so O'Brien becomes O''Brien and a trailing
        ' backslash cannot escape the closing quote.
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

End Module
