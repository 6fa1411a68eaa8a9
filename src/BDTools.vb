''' <summary>
''' Shares one MySQL connection, cnMySQL, across the program. Conectar opens it and records the
''' login, and the query helpers CargaDS, the UpdateRegistros functions, FunctionSelect and
''' InsertarYObtenerId all run on it; CargaDS, FunctionSelect and InsertarYObtenerId reopen it and
''' reapply the session identity when it is closed. OrdenesLoad reads the terminal's pending orders,
''' and CrearPanelOrden turns each row into a card of three nested panels inside
''' DocumentoEmis.FLPOrdenes; the hover, click and button handlers find the card again through
''' ObtenerPanelPrincipal and recolor it through that fixed nesting. Clicking a card passes its Tag
''' to cargadetallepedido, which fills the DocumentoEmis editor with the order's lines behind a
''' re-entrancy flag. The rest sends mail with a file attachment to recipients read from tbl_email,
''' sends WhatsApp pickup notices through the AvisoWhatsApp service or a prefilled web link, and
''' writes numbered petty-cash movements to tbl_c_chica.
''' </summary>
Module BDTools
    Private WithEvents o As Button
    Private WithEvents m As Button
    ''' <summary>
    ''' Set only by a successful Conectar. It holds the same server, database, port and credentials
    ''' as DBconnSTR, but only the SSL and charset options, without the timeout, zero-date and
    ''' user-variable settings.
    ''' </summary>
    Public cnString As String
    Public conn As System.Data.Odbc.OdbcConnection
    Public cnMySQL As MySql.Data.MySqlClient.MySqlConnection
    Public ImpresoraBoleta As String = ""
    Public ImpresoraTicket As Boolean = False
    Public ImpresoraPersonal As Boolean = False
    ''' <summary>
    ''' Conectar assigns this before it calls Open, so after a failed attempt it still holds the
    ''' settings of that attempt, not those of the last working connection.
    ''' </summary>
    Public DBconnSTR As String = ""
    ''' <summary>
    ''' Changes only after a successful Open in Conectar. The WhatsApp consent dialog records this
    ''' name as the one who registered the customer's acceptance.
    ''' </summary>
    Public _usuarioLogueado As String = ""   ' Usuario autenticado
    Public SesionAutenticada As Boolean = False  ' True cuando el login fue exitoso
    Public Forma As String = "P"
    ' ModoTrabajo: 0 = normal (caja)
    Public ModoTrabajo As Integer = 0
    Public EstacionCocina As Integer = 0
    ''' <summary>
    ''' Computed once, when the module is first used, as the folder that contains the running
    ''' executable.
    ''' </summary>
    Public App_Path As String = New IO.FileInfo(System.Windows.Forms.Application.ExecutablePath).DirectoryName
    ''' <summary>
    ''' Conectar resets this and the message on every call. It stays 0 on success, holds the MySQL
    ''' error number for connector failures (for example 1045 for a rejected password), and is -1
    ''' for any other exception.
    ''' </summary>
    Public LastConnectErrorCode As Integer = 0
    Public LastConnectErrorMsg As String = ""
    ' Diagnostico estructural de la conexion: capturamos el codigo de error MySQL (1045 = credenciales,
    ' 2003 / 0 = servidor caido o no existe, 1042 = no resuelve host) para que la UI pueda mostrar un
    ' mensaje accionable en lugar de un error crudo.
    Function Conectar(ByVal Servidor As String, ByVal Usuario As String, ByVal Password As String, ByVal BD As String, Optional ByVal Puerto As Integer = 3306, Optional ByVal mostrarErrores As Boolean = True) As Boolean
        ' The result becomes True only when the new connection reports Open. Both Catch branches
        ' force False, and Finally restores the cursor on every path.
        Dim bConected As Boolean = False
        LastConnectErrorCode = 0
        LastConnectErrorMsg = ""
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Allow User Variables lets SQL that uses @variables run without the connector
            ' treating them as missing parameters. Convert Zero Datetime maps zero dates to
            ' DateTime.MinValue instead of throwing, and default command timeout=10 limits every
            ' command run on this connection to ten seconds.
            DBconnSTR = String.Format("Server={0};Database={1};Port={2};UserID={3};Password={4};SslMode=None;Convert Zero Datetime=True;Allow User Variables=True;default command timeout=10;Charset=utf8mb4;", Servidor, BD, Puerto, Usuario, Password)
            ' cnMySQL is replaced before Open. After a failed attempt it therefore points at the
            ' new unopened connection, while the previous one is left undisposed for any caller
            ' that kept its own reference.
            Dim cnAnterior As MySql.Data.MySqlClient.MySqlConnection = cnMySQL
            cnMySQL = New MySql.Data.MySqlClient.MySqlConnection(DBconnSTR)

            ' --- Diagnóstico ping ---
            Dim sw As New Stopwatch()
            sw.Start()
            cnMySQL.Open()
            sw.Stop()
            ' --- Fin ---

            If cnMySQL.State = ConnectionState.Open Then
                bConected = True
                ' The previous session's connection is released only once the new one is open: a
                ' caller whose attempt fails (CambiarPassword) goes back to it.
                If cnAnterior IsNot Nothing Then cnAnterior.Dispose()
                _usuarioLogueado = Usuario
                MenuSecurityHelper.LimpiarCache()   ' Permisos del usuario anterior ya no aplican
                PermisosHelper.LimpiarCache()       ' Privilegios específicos del usuario anterior, tampoco
                ' Clearing these after the user change makes the permission and schema data load
                ' again through the new connection the next time it is needed.
                ComandasService.InvalidarCacheEsquema()
                ' This second string is built only after a successful login, so it never holds
                ' credentials the server rejected.
                cnString = String.Format("Server={0};Database={1};Port={2};User ID={3};Password={4};SslMode=None;Charset=utf8mb4;", Servidor, BD, Puerto, Usuario, Password)
            End If
        Catch ex As MySql.Data.MySqlClient.MySqlException
            Dim errorTexto As String
            ' Storing the number lets callers that pass mostrarErrores=False choose their own
            ' message. For example, a wrong password leaves 1045 here with no dialog shown.
            LastConnectErrorCode = ex.Number
            LastConnectErrorMsg = ex.Message
            If mostrarErrores = True Then
                ' Texto común al inicio
                errorTexto = "❌ Error al conectar a MySQL" & vbCrLf & vbCrLf &
                     "Mensaje: " & ex.Message & vbCrLf &
                     "Código: " & ex.Number & vbCrLf &
                     "Origen: " & ex.Source & vbCrLf &
                     "Servidor: " & Servidor & ":" & Puerto & vbCrLf &
                     "Base de Datos: " & BD & vbCrLf & vbCrLf

                ' Only the listed numbers get a specific hint line. Any other MySQL error number
                ' gets the generic line, but the raw message and code are still printed above it.
                Select Case ex.Number
                    Case 0
                        errorTexto &= "👉 No se pudo conectar al servidor. (Servidor caído o IP incorrecta)"
                    Case 1042
                        errorTexto &= "👉 No se puede resolver el host (DNS/IP incorrecto)"
                    Case 1045
                        errorTexto &= "👉 Usuario o contraseña incorrectos"
                    Case 1049
                        errorTexto &= "👉 La base de datos no existe"
                    Case 2003
                        errorTexto &= "👉 No se puede conectar al servidor MySQL (puerto cerrado o firewall)"
                    Case 2005
                        errorTexto &= "👉 Nombre del servidor inválido"
                    Case Else
                        errorTexto &= "👉 Error no categorizado, revisar configuración"
                End Select

                ' The splash is closed first so that it cannot cover the error dialog. Any error
                ' from closing it is swallowed, because no splash may be open at this point.
                Try : LoginCentral.CerrarCargando() : Catch : End Try  ' cerrar splash si está activo
                ' An invisible 1x1 topmost form placed off-screen serves as the dialog owner, so
                ' the message box appears in front even when no main window is visible. Using
                ' disposes the form once the box is closed.
                Using dialogoOwner As New Form() With {.TopMost = True, .ShowInTaskbar = False, .FormBorderStyle = FormBorderStyle.None, .Size = New Size(1, 1), .StartPosition = FormStartPosition.Manual, .Location = New Point(-3000, -3000)}
                    dialogoOwner.Show()
                    MessageBox.Show(dialogoOwner, errorTexto, "Error de Conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Using

            End If
            bConected = False
        Catch ex As Exception
            ' Non-connector failures land here. They include exceptions thrown after a successful
            ' Open, such as from the cache resets, so in that case the method returns False even
            ' though cnMySQL is open.
            LastConnectErrorCode = -1
            LastConnectErrorMsg = ex.Message
            If mostrarErrores Then
                Dim msg As String = "❌ Error general" & vbCrLf & vbCrLf &
                   "Mensaje: " & ex.Message & vbCrLf &
                   "Tipo: " & ex.GetType.ToString
                ' Unlike the MySQL branch, this dialog has no topmost owner and does not close the
                ' splash first.
                MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            bConected = False
        Finally
            Cursor.Current = Cursors.Default
        End Try
        Return bConected
    End Function
    ''' <summary>
    ''' An empty string returns False, and so does Nothing, because VB's = operator treats Nothing
    ''' as equal to String.Empty.
    ''' </summary>
    Function IsValidEmail(ByVal email As String) As Boolean
        If (email = String.Empty) Then
            Return False
        Else
            Dim matchEmailPattern As String = "^[\w._%-]+@[\w.-]+\.[a-zA-Z]{2,4}$"
            Dim rx As New System.Text.RegularExpressions.Regex(matchEmailPattern)
            Dim m As System.Text.RegularExpressions.Match = rx.Match(email)
            ' A Match has a capture only when the whole pattern matched, so this test gives the
            ' same result as m.Success.
            Return (m.Captures.Count <> 0)
        End If
    End Function
    ''' <summary>
    ''' Returns True only when at least one row was affected. A statement that touches no rows
    ''' returns False, just like a failure, but with no log entry and no message. Unlike CargaDS, it
    ''' does not reopen a closed cnMySQL.
    ''' </summary>
    Function UpdateRegistrosS(ByVal mySQL As String) As Boolean
        Try
            Cursor.Current = Cursors.WaitCursor
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(mySQL, cnMySQL)
                Dim rows As Integer = cmd.ExecuteNonQuery()
                Return rows > 0
            End Using
        Catch ex As Exception
            ' El fallo DML queda trazado (fecha + ruta + SQL + mensaje) para diagnosticar
            ' saves silenciosamente caidos.
            EventLogHelper.LogError("SQL", ex, RecortarSql(mySQL))
            ' Besides being logged, the error text is shown on the main window's status label. The
            ' caller only sees False.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
            Return False
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Function

    ' Acota el SQL para el log: evita registros gigantes.
    Private Function RecortarSql(ByVal sql As String) As String
        ' Line breaks are replaced by spaces so that a multi-line statement stays on one log line.
        ' For example, a 1500-character statement is cut to its first 1200 characters plus a note
        ' that 300 characters are left.
        If sql Is Nothing Then Return ""
        Dim s As String = sql.Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        If s.Length > 1200 Then Return s.Substring(0, 1200) & " …(" & (s.Length - 1200) & " caracteres más)"
        Return s
    End Function

    ''' <summary>
    ''' Behaves like UpdateRegistrosS, except that a failure is only shown on the status label and
    ''' not logged. After the Catch, the function reaches its end without a Return, so VB gives the
    ''' default False.
    ''' </summary>
    Function UpdateRegistrosE(ByVal mySQL As String) As Boolean
        Try
            Cursor.Current = Cursors.WaitCursor
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(mySQL, cnMySQL)
                Dim rows As Integer = cmd.ExecuteNonQuery()
                Return rows > 0
            End Using
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' Identical in behavior to UpdateRegistrosE: False on zero rows or on error, with the error
    ''' shown on the status label only.
    ''' </summary>
    Function UpdateRegistrosC(ByVal mySQL As String) As Boolean
        Try
            Cursor.Current = Cursors.WaitCursor
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(mySQL, cnMySQL)
                Dim rows As Integer = cmd.ExecuteNonQuery()
                Return rows > 0
            End Using
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' Returns an SQL fragment, not a query. Wrapping the MAX in the derived table s lets the
    ''' fragment appear inside a statement that modifies the same table, which MySQL rejects for a
    ''' direct subquery. When no row matches the filter, ifnull gives 0.
    ''' </summary>
    Function SqlMaxSecuencia(ByVal tabla As String, ByVal filtro As String) As String
        Return "ifnull((select mx from (select max(secuencia) mx from " & tabla & " where " & filtro & ") s),0)"
    End Function

    ''' <summary>
    ''' Only valor is escaped; campoDescripcion, tabla and campo go into the SQL as given. The first
    ''' column is returned only when exactly one row matches. Zero or several matches fall through
    ''' to the end, which returns Nothing.
    ''' </summary>
    Function ExisteEnTabla(ByVal tabla As String, ByVal campo As String, ByVal valor As String, ByVal campoDescripcion As String) As String
        Try
            ' Escaping doubles special characters, so a value such as O'Neil stays inside the
            ' quoted literal. A Nothing valor is searched as an empty string.
            Dim consulta As String = String.Format("Select {0} FROM {1} WHERE {2} ='{3}'", campoDescripcion, tabla, campo, MySql.Data.MySqlClient.MySqlHelper.EscapeString(If(valor, "")))
            Dim ds As New DataSet
            ds = CargaDS(consulta)
            ' When CargaDS fails and returns Nothing, accessing Tables throws here, and the Catch
            ' below reports it and returns Nothing.
            If ds.Tables(0).Rows.Count = 1 Then
                Return ds.Tables(0).Rows(0).Item(0)
            End If
            ds.Dispose()
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Error al verificar el dato en la tabla {0}: {1}", tabla, ex.Message), MessageBoxEffects.MessageType.ErrorType)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The table list is read first. The two updates then release this order's rows, and the
    ''' per-table counts run only after them, so this order's own rows no longer count as active
    ''' when deciding whether to free a table.
    ''' </summary>
    Public Sub LiberarMesaDePedido(ByVal terminal As String, ByVal venta As String, Optional ByVal estadoPedidoMesa As Integer = 0)
        ' Val turns the terminal and sale texts into numbers, and a non-numeric text becomes 0.
        ' The id_mesa>0 condition leaves out orders that are not tied to a table.
        Dim mysql As String = "select distinct id_mesa from tbl_pedidomesa where id_terminal=" & Val(terminal) & " and id_venta=" & Val(venta) & " and id_mesa>0"
        Dim rt As DataSet = CargaDS(mysql)
        UpdateRegistrosS("update tbl_pedidomesa set estado=" & estadoPedidoMesa & " where id_terminal=" & Val(terminal) & " and id_venta=" & Val(venta))
        UpdateRegistrosS("update tbl_particiones set estado=0 where id_terminal=" & Val(terminal) & " and id_venta=" & Val(venta))
        If Not rt Is Nothing Then
            For Each miRow As DataRow In rt.Tables(0).Rows
                ' A second guard inside the loop skips any non-positive table number that still
                ' comes back.
                Dim nromesa As Integer = Val(Convert.ToString(miRow(0)))
                If nromesa <= 0 Then
                    Continue For
                End If
                Dim nroparticiones As String = Conexion.BuscarDato("select count(*) from tbl_particiones where id_mesa=" & nromesa & " and estado=1", 0)
                Dim nropedidomesa As String = Conexion.BuscarDato("select count(*) from tbl_pedidomesa where id_mesa=" & nromesa & " and estado=1", 0)
                ' A table is set to estado 0 only when no partition and no table-order row with
                ' estado 1 still refer to it. Val of an empty lookup result is 0, so an empty
                ' result also counts as free.
                If Val(nroparticiones) = 0 AndAlso Val(nropedidomesa) = 0 Then
                    UpdateRegistrosS("update tbl_mesas set estado=0 where id=" & nromesa)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing on any failure, not an empty DataSet, after showing the error on the status
    ''' label. Callers that index Tables(0) directly then throw.
    ''' </summary>
    Function CargaDS(ByVal MySQL As String) As DataSet
        Dim res As DataSet = Nothing
        Dim anSet As New DataSet()
        Try
            Cursor.Current = Cursors.WaitCursor
            If cnMySQL.State <> ConnectionState.Open Then
                ' A connection reopened here starts a new server session. The identity set by
                ' IdentidadSesion must therefore be applied again before the query runs, and this
                ' happens only on the reopen path.
                cnMySQL.Open()
                ' Reaplica la identidad del usuario y la terminal en la sesión.
                IdentidadSesion.Aplicar(cnMySQL)
            End If
            Dim dataAdapter As New MySql.Data.MySqlClient.MySqlDataAdapter(MySQL, cnMySQL)
            ' Fill creates one DataTable per result set. Callers read Tables(0), so only the first
            ' result set of a multi-statement query is used.
            dataAdapter.Fill(anSet)
            res = anSet
            Dim cantFilas As Integer = 0
            If anSet.Tables.Count > 0 Then cantFilas = anSet.Tables(0).Rows.Count
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Error al ejecutar la consulta: {0}", ex.Message), MessageBoxEffects.MessageType.ErrorType)
        Finally
            Cursor.Current = Cursors.Default
        End Try
        Return res
    End Function
    ''' <summary>
    ''' The two SQL texts differ only in the customer filter. A change to the columns must be made
    ''' in both, because CrearPanelOrden reads tdoc, tipdoc, id_moneda, cant_items, id_cliente,
    ''' estado, fechahora, Venta, anticipo, total and Cliente by name.
    ''' </summary>
    Public Sub OrdenesLoad(Optional ByVal Cliente As String = "")
        Try
            Dim _filtro As String

            ' La grilla lista los pedidos en estado 0, 1, 2 y 7 (7 = listo para recoger).
            Dim _sql As String = "SELECT h.id_terminal, h.Id_venta, (SELECT imgpedido FROM tbldefa) AS Imagen, h.estado," & _
                                 " CASE " & _
                                 "    WHEN h.tipdoc in('01','19') THEN 'FACTURA ELECTRÓNICA' " & _
                                 "    WHEN h.tipdoc in('03') THEN 'BOLETA DE VENTA ELECTRÓNICA' " & _
                                 "    ELSE 'DOCUMENTO' END AS tipdoc," & _
                                 " h.tipdoc AS tdoc, h.Cliente, h.fechahora, h.total, h.Venta," & _
                                 " COALESCE((SELECT SUM(pa.monto) FROM tbl_pagoacuenta pa WHERE pa.id_terminal = h.id_terminal AND pa.pedido = h.Id_venta), 0) AS anticipo," & _
                                 " COALESCE(h.id_moneda, 1) AS id_moneda," & _
                                 " COALESCE(h.id_cliente, '') AS id_cliente," & _
                                 " (SELECT COUNT(*) FROM tbl_pedidod d WHERE d.id_terminal = h.id_terminal AND d.Id_venta = h.Id_venta) AS cant_items" & _
                                 " FROM tbl_pedidoh h" & _
                                 " WHERE h.id_terminal = " & Conexion.Lblterminal & " AND h.estado IN (0,1,2,7)" & _
                                 " ORDER BY h.id_venta DESC"

            ' A customer text made only of spaces counts as no filter and loads all pending orders
            ' of the terminal.
            If Cliente.Trim.Length > 0 Then
                _filtro = ""
                ' _filtro is always empty when the IIf runs, so no leading AND is ever added. For
                ' example, Cliente "Ana" produces cliente LIKE '%Ana%', with quotes in the text
                ' escaped.
                _filtro = _filtro & IIf(Len(_filtro.Trim) > 0, " AND", "") & " cliente LIKE '%" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Cliente) & "%'"
                _sql = "SELECT h.id_terminal, h.Id_venta, (SELECT imgpedido FROM tbldefa) AS Imagen, h.estado," & _
                       " CASE " & _
                       "    WHEN h.tipdoc in('01','19') THEN 'FACTURA ELECTRÓNICA' " & _
                       "    WHEN h.tipdoc in('03') THEN 'BOLETA DE VENTA ELECTRÓNICA' " & _
                       "    ELSE 'DOCUMENTO' END AS tipdoc," & _
                       " h.tipdoc AS tdoc, h.Cliente, h.fechahora, h.total, h.Venta," & _
                       " COALESCE((SELECT SUM(pa.monto) FROM tbl_pagoacuenta pa WHERE pa.id_terminal = h.id_terminal AND pa.pedido = h.Id_venta), 0) AS anticipo," & _
                       " COALESCE(h.id_moneda, 1) AS id_moneda," & _
                       " COALESCE(h.id_cliente, '') AS id_cliente," & _
                       " (SELECT COUNT(*) FROM tbl_pedidod d WHERE d.id_terminal = h.id_terminal AND d.Id_venta = h.Id_venta) AS cant_items" & _
                       " FROM tbl_pedidoh h" & _
                       " WHERE h.id_terminal = " & Conexion.Lblterminal & " AND h." & _filtro & " AND h.estado IN (0,1,2,7)" & _
                       " ORDER BY h.id_venta DESC"
            End If

            Dim _anSet As DataSet
            ' When the query fails, CargaDS returns Nothing. The Tables access below then throws
            ' and ends up in the Catch, which shows a second message box.
            _anSet = CargaDS(_sql)
            ' The list is emptied before the cards are added, so every call rebuilds the whole
            ' list instead of adding to it.
            DocumentoEmis.LimpiarFLPOrdenes()
            DocumentoEmis.FLPOrdenes.AutoScroll = True

            If _anSet.Tables(0).Rows.Count > 0 Then
                For Each _irow As DataRow In _anSet.Tables(0).Rows
                    CrearPanelOrden(_irow)
                Next
            Else
                CrearPanelSinOrdenes()
            End If
            _anSet.Dispose()
            ' The hidden button named Cmdz is appended after the cards on every load. The deselect
            ' loop in PanelOrden_Click leaves out controls with that name.
            AgregarBotonOculto()

        Catch ex As Exception
            MessageBox.Show("Error al cargar órdenes: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Each card is panelOrden, which carries the order key in its Tag. Inside it, panelBorde fills
    ''' it and is painted in the border color, and panelInterior sits 1px inside with all labels and
    ''' buttons. ActualizarAparienciaTarjetaDesdeControl, RestablecerAparienciaOrden,
    ''' ResaltarOrdenSeleccionada and the hover handlers depend on this exact nesting: Controls(0)
    ''' of the card is the border panel, and Controls(0) of the border panel is the interior.
    ''' </summary>
    Private Sub CrearPanelOrden(ByVal orden As DataRow)
        Dim tdoc = orden("tdoc").ToString()   ' codigo comprobante (01/03/...)
        Dim tbase = orden("tipdoc").ToString()     ' etiqueta base segun codigo
        ' Moneda del pedido: 1 = Soles, 2 = Dólares. Se usa para prefijo y total.
        Dim _monedaId As Integer = 1
        If Not IsDBNull(orden("id_moneda")) Then
            ' When TryParse fails, it sets _monedaId to 0, which still maps to the S/ prefix. Only
            ' the value 2 selects the dollar prefix.
            Integer.TryParse(orden("id_moneda").ToString(), _monedaId)
        End If
        Dim _prefijoMoneda As String = If(_monedaId = 2, "$ ", "S/ ")

        ' Cantidad de items: sirve para el contador "X ítems".
        Dim _cantItems As Integer = 0
        ' A non-numeric count also leaves 0 here, which is displayed as "0 ítems".
        If Not IsDBNull(orden("cant_items")) Then Integer.TryParse(orden("cant_items").ToString(), _cantItems)

        Dim _idCliente As String = ""
        If Not IsDBNull(orden("id_cliente")) Then _idCliente = orden("id_cliente").ToString().Trim()

        ' A null estado makes Convert.ToInt32 throw. The exception ends the whole loop in
        ' OrdenesLoad's Catch, and the cards after this row are not built.
        Dim estado As Integer = Convert.ToInt32(orden("estado"))
        Dim terminal = orden("id_terminal").ToString()
        Dim venta = orden("Id_venta").ToString()

        ' -- Color/texto de PERMANENCIA (tiempo desde fechahora) -------
        Dim colorPermanencia As Color = Color.FromArgb(39, 174, 96)
        Dim textoPermanencia As String = ""
        If Not IsDBNull(orden("fechahora")) Then
            Dim tFecha As DateTime = Convert.ToDateTime(orden("fechahora"))
            ' DateDiff counts whole minute boundaries. Examples: 45 minutes gives "0h 45m" in the
            ' second band, 130 gives "2h", and 1500 gives "1d". A fechahora in the future gives a
            ' negative count, which falls in the first band as, for example, "-5m".
            Dim minutosTranscurridos As Double = DateDiff(DateInterval.Minute, tFecha, Now)
            If minutosTranscurridos < 30 Then
                colorPermanencia = Color.FromArgb(39, 174, 96)
                textoPermanencia = CInt(Math.Round(minutosTranscurridos)).ToString() & "m"
            ElseIf minutosTranscurridos < 120 Then
                colorPermanencia = Color.FromArgb(243, 156, 18)
                textoPermanencia = (CInt(Math.Round(minutosTranscurridos)) \ 60).ToString() & "h " & CInt(Math.Round(minutosTranscurridos Mod 60)).ToString() & "m"
            ElseIf minutosTranscurridos < 1440 Then
                colorPermanencia = Color.FromArgb(192, 57, 43)
                textoPermanencia = (CInt(Math.Round(minutosTranscurridos)) \ 60).ToString() & "h"
            Else
                colorPermanencia = Color.FromArgb(127, 0, 0)
                textoPermanencia = (CInt(Math.Round(minutosTranscurridos)) \ 1440).ToString() & "d"
            End If
        End If

        ' Estado 7 = Listo para recoger → borde verde
        Dim colorRecoger As Color = If(estado = Enu_EstadoPedido.ListoParaRecoger,
                                       Color.FromArgb(39, 174, 96),
                                       Color.FromArgb(224, 224, 224))

        ' -- Color de fondo por situacion de pago ----------------------------------
        Dim _total As Double = 0
        Dim _anticipo As Double = 0
        ' The payment state is compared against the Venta column, while the amount printed on the
        ' card comes from the total column.
        If Not IsDBNull(orden("Venta")) Then Double.TryParse(orden("Venta").ToString(), _total)
        If Not IsDBNull(orden("anticipo")) Then Double.TryParse(orden("anticipo").ToString(), _anticipo)
        ' Seleccion del color de fondo de la tarjeta segun situacion de pago:
        '
        '   1. PAGADO      -> verde  #E8FAED
        '   2. PARCIAL     -> ambar  #FFF3E0
        '   3. SIN PAGO    -> blanco (Color.White)
        Dim colorTarjeta As Color
        ' Example: with Venta 100, an anticipo of 100 or more marks the card as paid, 40 marks it
        ' as partial, and 0 leaves it white. An anticipo above zero is required even when Venta is
        ' 0.
        If _anticipo > 0 AndAlso _anticipo >= _total Then
            colorTarjeta = Color.FromArgb(232, 250, 237)
        ElseIf _anticipo > 0 Then
            colorTarjeta = Color.FromArgb(255, 243, 224)
        Else
            colorTarjeta = Color.White
        End If

        ' Panel principal
        Dim panelOrden As New Panel()
        With panelOrden
            .Width = 300
            .Height = 160
            .Margin = New Padding(5)
            .BackColor = colorTarjeta
            .Cursor = Cursors.Hand
            ' The key pads the terminal to 3 digits and the sale to 6. For example, tdoc "03",
            ' terminal "2" and venta "145" give "03 002-000145". The Tag is overwritten further
            ' down with the normalized document code.
            .Tag = tdoc & " " & terminal.PadLeft(3, "0"c) & "-" & venta.PadLeft(6, "0"c)
        End With

        ' Panel borde: Dock=Fill.
        Dim panelBorde As New Panel()
        With panelBorde
            .BackColor = colorRecoger    ' borde: verde si listo, sino gris
            .Dock = DockStyle.Fill
        End With

        ' Panel interior: 1px menor por todos lados -> crea el borde visible.
        Dim panelInterior As New Panel()
        With panelInterior
            ' The interior is 298x158 at (1,1), so a 1px strip of panelBorde's color shows around
            ' it. The width is also the base for the separator lines.
            .Width = panelOrden.Width - 2
            .Height = panelOrden.Height - 2
            .Left = 1
            .Top = 1
            .BackColor = If(estado = Enu_EstadoPedido.ListoParaRecoger,
                            Color.FromArgb(240, 255, 240), Color.White)
        End With

        ' -- Normalizar etiqueta por DESTINATARIO (evita "BOLETA ... cliente con RUC") --
        ' El tipo de comprobante se infiere según el documento del destinatario:
        '   • RUC (11 dígitos) → Facturación Electrónica (01/19)
        '   • DNI (≤8 dígitos) → Boleta Electrónica     (03)
        Dim tdocEfectivo As String = tdoc
        Dim tipEfectivo As String = tbase
        Dim _docId As String = If(_idCliente, "").Trim()
        ' Example: an 11-digit id such as 12345678901 on a "03" order is shown as a factura with
        ' code 01, and "12345678" on an "01" order is shown as a boleta. The shorter branch does
        ' not check for digits, and 9 or 10 character ids keep the order's own type.
        If _docId.Length = 11 AndAlso _docId.All(AddressOf Char.IsDigit) Then
            ' RUC → factura
            If tdoc <> "01" AndAlso tdoc <> "19" Then
                tdocEfectivo = "01"
                tipEfectivo = "FACTURA ELECTRÓNICA"
            End If
        ElseIf _docId.Length > 0 AndAlso _docId.Length <= 8 Then
            ' DNI → boleta
            If tdoc <> "03" Then
                tdocEfectivo = "03"
                tipEfectivo = "BOLETA DE VENTA ELECTRÓNICA"
            End If
        End If
        ' (Longitudes fuera de 8/11 o sin id_cliente se mantienen según el pedido.)

        ' Tipo / Serie / Número: usa el tipo de destino (normalizado).
        panelOrden.Tag = tdocEfectivo & " " & terminal.PadLeft(3, "0"c) & "-" & venta.PadLeft(6, "0"c)

        ' === HEADER (strip de color) ===
        Dim lblHeader As New Label()
        With lblHeader
            .Text = tipEfectivo.ToUpper()
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold)
            .ForeColor = Color.White
            ' The header color follows the normalized code, so a relabelled order is colored like
            ' its new type. Codes other than 01, 19 and 03 get the neutral strip.
            Select Case tdocEfectivo
                Case "01", "19" : .BackColor = Color.FromArgb(41, 128, 185)   ' Factura
                Case "03"      : .BackColor = Color.FromArgb(39, 174, 96)     ' Boleta
                Case Else      : .BackColor = Color.FromArgb(149, 165, 166)
            End Select
            .TextAlign = ContentAlignment.MiddleCenter
            .Dock = DockStyle.Top
            .Height = 25
            .Padding = New Padding(5, 0, 5, 0)
        End With

        ' === N° PEDIDO ===
        Dim lblPedido As New Label()
        With lblPedido
            .Text = "#" & terminal.PadLeft(3, "0"c) & "-" & venta.PadLeft(6, "0"c)
            .Font = New Font("Segoe UI", 10, FontStyle.Bold)
            .ForeColor = Color.FromArgb(52, 73, 94)
            .Location = New Point(10, 30)
            .Size = New Size(155, 20)
        End With

        ' === BADGE DE PERMANENCIA ===
        Dim lblBadge As New Label()
        With lblBadge
            .Text = textoPermanencia
            .Font = New Font("Segoe UI", 7.5F, FontStyle.Bold)
            .ForeColor = Color.White
            .BackColor = colorPermanencia
            .TextAlign = ContentAlignment.MiddleCenter
            .Size = New Size(45, 16)
            .Location = New Point(243, 32)
        End With

        ' === FECHA HORA ===
        Dim lblFecha As New Label()
        With lblFecha
            If Not IsDBNull(orden("fechahora")) Then
                Dim _fecha As DateTime = Convert.ToDateTime(orden("fechahora"))
                ' Dates are compared with today's date, so anything from yesterday shows "Ayer"
                ' with the time, and older dates show the full date.
                If _fecha.Date = Today.Date Then
                    .Text = "Hoy " & _fecha.ToString("HH:mm")
                    .ForeColor = Color.FromArgb(41, 128, 185)
                ElseIf _fecha.Date = Today.Date.AddDays(-1) Then
                    .Text = "Ayer " & _fecha.ToString("HH:mm")
                    .ForeColor = Color.FromArgb(127, 140, 141)
                Else
                    .Text = _fecha.ToString("dd/MM/yy HH:mm")
                    .ForeColor = Color.Gray
                End If
            Else
                .Text = "--/--/-- --:--"
                .ForeColor = Color.Gray
            End If
            .Font = New Font("Segoe UI", 8, FontStyle.Regular)
            .Location = New Point(160, 50)
            .Size = New Size(128, 15)
            .TextAlign = ContentAlignment.TopRight
        End With

        ' === CLIENTE (trunca si es largo) ===
        Dim lblCliente As New Label()
        With lblCliente
            Dim _cliente As String = orden("Cliente").ToString()
            If String.IsNullOrWhiteSpace(_cliente) Then
                _cliente = "[SIN CLIENTE]"
                .ForeColor = Color.FromArgb(192, 57, 43)
                .Font = New Font("Segoe UI", 9, FontStyle.Italic)
            Else
                ' Names longer than 32 characters are cut to 29 characters plus "...", for 32 in
                ' total. A 40-character name therefore loses its last 11 characters.
                If _cliente.Length > 32 Then _cliente = _cliente.Substring(0, 29) & "..."
                .ForeColor = Color.FromArgb(44, 62, 80)
                .Font = New Font("Segoe UI", 9, FontStyle.Bold)
            End If
            .Text = _cliente
            .Location = New Point(10, 50)
            .Size = New Size(145, 20)
        End With

        ' === SEPARADOR fino superior (bajo el bloque de info) ===
        Dim lblSep As New Label()
        With lblSep
            .BackColor = Color.FromArgb(230, 230, 230)
            .Height = 1
            .Width = panelInterior.Width - 20
            .Left = 10
            .Top = 74
        End With

        ' === TOTAL ===
        Dim lblTotal As New Label()
        With lblTotal
            Dim _totalMonto As Decimal = 0
            If Not IsDBNull(orden("total")) Then Decimal.TryParse(orden("total").ToString(), _totalMonto)
            ' The color thresholds use the total column: 1000 or more, 500 to 999.99, and
            ' everything below. The balance labels use Venta instead.
            If _totalMonto >= 1000 Then
                .ForeColor = Color.FromArgb(192, 57, 43)
            ElseIf _totalMonto >= 500 Then
                .ForeColor = Color.FromArgb(243, 156, 18)
            Else
                .ForeColor = Color.FromArgb(46, 125, 50)
            End If
            ' N2 formatting follows the current culture, so separators depend on the machine's
            ' regional settings.
            .Text = _prefijoMoneda & Format(_totalMonto, "N2")
            .Font = New Font("Segoe UI", 11, FontStyle.Bold)
            .Location = New Point(10, 83)
            .Size = New Size(95, 22)
        End With

        ' === BALANCE A CUENTA (solo cuando hay anticipo) ===
        ' Anticipo y saldo a la derecha del total. Si no hay anticipo, no se añade nada.
        Dim lblAnticipo As New Label()
        Dim lblSaldo As New Label()
        Dim _tieneAnticipoParaBalance As Boolean = _anticipo > 0
        If _tieneAnticipoParaBalance Then
            ' An overpayment is clamped to a zero balance. Example: Venta 100 with anticipo 30
            ' shows a balance of 70 in amber, and an anticipo of 120 shows 0 in green.
            Dim _saldoBalance As Double = Math.Max(0, _total - _anticipo)

            ' Anticipo (alineado a la derecha)
            With lblAnticipo
                .Text = "Ant: " & _prefijoMoneda & Format(_anticipo, "N2")
                .Font = New Font("Segoe UI", 7.5, FontStyle.Regular)
                .ForeColor = Color.FromArgb(39, 119, 39)
                .Location = New Point(108, 83)
                .Size = New Size(115, 14)
                .TextAlign = ContentAlignment.TopRight
            End With

            ' Saldo a cuenta. Negrita. Si llegó a 0 se pinta verde, en cualquier
            ' otro caso ámbar para llamar la atención sobre el saldo pendiente.
            With lblSaldo
                .Text = "Saldo: " & _prefijoMoneda & Format(_saldoBalance, "N2")
                .Font = New Font("Segoe UI", 7.5, FontStyle.Bold)
                .ForeColor = If(_saldoBalance <= 0,
                                Color.FromArgb(39, 119, 39),
                                Color.FromArgb(180, 90, 0))
                .Location = New Point(108, 97)
                .Size = New Size(115, 14)
                .TextAlign = ContentAlignment.TopRight
            End With
        End If

        ' === CONTADOR DE ITEMS ===
        Dim lblItems As New Label()
        With lblItems
            ' Only exactly 1 takes the singular form; 0 and every other count use "ítems".
            .Text = _cantItems & If(_cantItems = 1, " ítem", " ítems")
            .Font = New Font("Segoe UI", 8, FontStyle.Regular)
            .ForeColor = Color.FromArgb(120, 120, 120)
            .Location = New Point(10, 108)
            .Size = New Size(90, 15)
        End With

        ' === SEPARADOR fino inferior (encima de los botones de acción) ===
        Dim lblSepInf As New Label()
        With lblSepInf
            .BackColor = Color.FromArgb(220, 220, 220)
            .Height = 1
            .Width = panelInterior.Width - 20   ' alineado al lblSep superior
            .Left = 10
            .Top = 128
        End With

        ' === BOTON LISTO PARA RECOGER ===
        Dim btnListo As New Button()
        Dim colorBtnLR As Color
        Dim colorTextoLR As Color
        Dim textoBtnLR As String
        ' BtnListoRecoger_Click and RestablecerAparienciaOrden read the ready state back from this
        ' button's text and BackColor. The texts and colors set here must therefore match the ones
        ' those methods test and set.
        If estado = Enu_EstadoPedido.ListoParaRecoger Then
            colorBtnLR = Color.FromArgb(39, 174, 96)
            colorTextoLR = Color.White
            textoBtnLR = "✅ Listo para Recoger"
        Else
            colorBtnLR = Color.FromArgb(240, 240, 240)
            colorTextoLR = Color.FromArgb(80, 80, 80)
            textoBtnLR = "🏷️ Marcar Listo"
        End If
        With btnListo
            .Text = textoBtnLR
            .Font = New Font("Segoe UI", 7.5F, FontStyle.Bold)
            .FlatStyle = FlatStyle.Flat
            .Size = New Size(148, 22)
            .Location = New Point(10, 133)
            .Cursor = Cursors.Hand
            .BackColor = colorBtnLR
            .ForeColor = colorTextoLR
            .FlatAppearance.BorderColor = If(estado = Enu_EstadoPedido.ListoParaRecoger,
                                             Color.FromArgb(20, 140, 60), Color.FromArgb(200, 200, 200))
            ' The Tag holds the raw terminal and sale values without padding, because they go
            ' straight into the UPDATE's WHERE clause.
            .Tag = terminal & "|" & venta

        End With
        AddHandler btnListo.Click, AddressOf BtnListoRecoger_Click

        ' === BOTON WHATSAPP ===
        ' Verde si el cliente tiene teléfono; gris si no tiene — el botón no se bloquea nunca:
        ' al hacer clic se muestra la instrucción de cómo registrar el teléfono en el cliente.
        Dim btnWa As New Button()
        Dim _colorWa As Color
        Dim _colorTextoWa As Color
        Dim _textoWa As String
        Dim _borderWa As Color
        ' The check is only the length of id_cliente: any document longer than five characters
        ' turns on the green style, whether it is a phone number, a DNI or a RUC.
        Dim _tieneCelular As Boolean = _idCliente.Length > 5
        If _tieneCelular Then
            _colorWa = Color.FromArgb(37, 211, 102)
            _colorTextoWa = Color.White
            _textoWa = "💬 WA"
            _borderWa = Color.FromArgb(20, 170, 80)
        Else
            ' Sin celular: gris tenue, sigue activo.
            _colorWa = Color.FromArgb(236, 236, 236)
            _colorTextoWa = Color.FromArgb(130, 130, 130)
            _textoWa = "💬 Sin tel."
            _borderWa = Color.FromArgb(200, 200, 200)
        End If
        With btnWa
            .Text = _textoWa
            .Font = New Font("Segoe UI", 7.5F, FontStyle.Bold)
            .FlatStyle = FlatStyle.Flat
            .Size = New Size(124, 22)
            .Location = New Point(164, 133)
            .Cursor = Cursors.Hand
            .BackColor = _colorWa
            .ForeColor = _colorTextoWa
            .FlatAppearance.BorderColor = _borderWa
            ' Se conservan idCliente, nombre corto y N° de pedido para el aviso por
            ' WhatsApp (BtnWhatsApp_Click los lee a través de Tag).
            Dim _nombreCortoWa As String = orden("Cliente").ToString().Trim()
            If _nombreCortoWa.Length > 0 Then
                ' Only the first word of the customer name goes into the greeting. For example,
                ' "Ana Pérez" becomes "Ana".
                Dim _piezas As String() = _nombreCortoWa.Split(" "c)
                _nombreCortoWa = _piezas(0)
            End If
            ' Example Tag: "12345678|Ana|002-000145". BtnWhatsApp_Click splits it on "|" and reads
            ' the three parts by position.
            .Tag = _idCliente & "|" & _nombreCortoWa & "|" _
                 & terminal.PadLeft(3, "0"c) & "-" & venta.PadLeft(6, "0"c)
        End With
        AddHandler btnWa.Click, AddressOf BtnWhatsApp_Click

        ' 1. Añadir los controles al panelInterior.
        Dim lblControls As New List(Of Control) From {
            lblHeader, lblPedido, lblBadge, lblFecha, lblCliente, lblSep,
            lblTotal, lblItems, lblSepInf, btnListo, btnWa
        }
        If _tieneAnticipoParaBalance Then
            ' Inserción post-Total para mantener el orden de los labels financieros del card.
            lblControls.InsertRange(7, {lblAnticipo, lblSaldo})
        End If
        panelInterior.Controls.AddRange(lblControls.ToArray())

        ' 2. Añadir el panelInterior al panelBorde
        panelBorde.Controls.Add(panelInterior)

        ' 3. Añadir el panelBorde al panelPrincipal
        panelOrden.Controls.Add(panelBorde)

        ' 4. Conectar eventos y ahora si añadir el panel padre principal
        ConectarTarjeta(panelOrden)
        DocumentoEmis.FLPOrdenes.Controls.Add(panelOrden)
    End Sub

    ''' <summary>
    ''' The loop visits only the children of the given container, so panelOrden itself gets no
    ''' handlers. Because panelBorde fills it, clicks still reach a descendant. Buttons get the
    ''' hover handlers but no card click and no recursion, so clicking them runs only their own
    ''' handler.
    ''' </summary>
    Private Sub ConectarTarjeta(ByVal contenedor As Control)
        For Each ctrl As Control In contenedor.Controls
            ' Siempre conectar eventos de hover, incluso en los botones
            AddHandler ctrl.MouseEnter, AddressOf PanelOrden_MouseEnter
            AddHandler ctrl.MouseLeave, AddressOf PanelOrden_MouseLeave

            ' Pero solo los que no sean botones reciben el click normal y cursor de mano
            If TypeOf ctrl Is Button Then
                ctrl.Enabled = True
            Else
                ctrl.Cursor = Cursors.Hand
                AddHandler ctrl.Click, AddressOf PanelOrden_Click
                ConectarTarjeta(ctrl)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Toggles the order between ListoParaRecoger and Impreso. An order that was in estado 0, 1 or
    ''' 2 therefore becomes Impreso after it is marked ready and unmarked again. The button and the
    ''' card are repainted only after the database confirms the change.
    ''' </summary>
    Private Sub BtnListoRecoger_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim btn As Button = DirectCast(sender, Button)
            Dim tag As String = btn.Tag.ToString()
            Dim parts As String() = tag.Split("|"c)

            If parts.Length < 2 Then Return

            Dim newEstado As Integer

            ' Toggle usando el BackColor como indicador (verde = listo)
            If btn.Text.Contains("Listo") AndAlso btn.BackColor = Color.FromArgb(39, 174, 96) Then
                newEstado = Enu_EstadoPedido.Impreso ' Vuelve a normal
            Else
                newEstado = Enu_EstadoPedido.ListoParaRecoger ' Cambia a listo para recoger
            End If

            ' Actualizar base de datos
            Dim mySQL As String = "UPDATE tbl_pedidoh SET estado=" & newEstado & " WHERE id_terminal=" & parts(0) & " AND id_venta=" & parts(1)
            ' When no row was updated or the statement failed, the button keeps its old
            ' appearance. The UI then still matches the database.
            If Not UpdateRegistrosS(mySQL) Then Return

            ' Cambiar apariencia del botón
            If newEstado = Enu_EstadoPedido.ListoParaRecoger Then
                btn.Text = "✅ Listo para Recoger"
                btn.BackColor = Color.FromArgb(39, 174, 96)
                btn.ForeColor = Color.White
                btn.FlatAppearance.BorderColor = Color.FromArgb(20, 140, 60)
            Else
                btn.Text = "🏷️ Marcar Listo"
                btn.BackColor = Color.FromArgb(240, 240, 240)
                btn.ForeColor = Color.FromArgb(80, 80, 80)
                btn.FlatAppearance.BorderColor = Color.FromArgb(200, 200, 200)
            End If

            ' Actualizar el fondo de la tarjeta completa
            ActualizarAparienciaTarjetaDesdeControl(btn, newEstado)

        Catch ex As Exception
            MessageBox.Show("Error al actualizar estado: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Busca el panel principal de la tarjeta y refleja el nuevo estado (7 = listo, lo demás = no listo)
    ' en los colores de fondo. Trabaja sobre los controles ya existentes sin recargar la lista.
    Private Sub ActualizarAparienciaTarjetaDesdeControl(ByVal ctrl As Control, ByVal nuevoEstado As Integer)
        ' This overwrites whatever is currently painted, including the selection highlight, so a
        ' selected card shows its ready or not-ready colors right after the toggle.
        Dim panelPrincipal As Panel = ObtenerPanelPrincipal(ctrl)
        If panelPrincipal Is Nothing Then Return

        Dim colorBorde As Color = If(nuevoEstado = Enu_EstadoPedido.ListoParaRecoger,
                                     System.Drawing.Color.FromArgb(39, 174, 96), System.Drawing.Color.FromArgb(224, 224, 224))
        Dim colorInterior As Color = If(nuevoEstado = Enu_EstadoPedido.ListoParaRecoger,
                                        System.Drawing.Color.FromArgb(240, 255, 240), System.Drawing.Color.White)

        ' The type checks stop quietly if the nesting differs, for example on the placeholder
        ' panel, instead of failing the cast.
        If panelPrincipal.Controls.Count > 0 AndAlso TypeOf panelPrincipal.Controls(0) Is Panel Then
            Dim panelBorde As Panel = DirectCast(panelPrincipal.Controls(0), Panel)
            panelBorde.BackColor = colorBorde
            If panelBorde.Controls.Count > 0 AndAlso TypeOf panelBorde.Controls(0) Is Panel Then
                DirectCast(panelBorde.Controls(0), Panel).BackColor = colorInterior
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shown in place of the cards when the query returns no rows. It is sized to the list's
    ''' current width rather than the fixed card width.
    ''' </summary>
    Private Sub CrearPanelSinOrdenes()
        Dim _clientW As Integer = DocumentoEmis.FLPOrdenes.ClientSize.Width
        ' Before layout the client width can be tiny or 0, so anything under 100 falls back to
        ' 300. The panel is then 10 pixels narrower to leave room for its margin.
        If _clientW < 100 Then _clientW = 300

        Dim panel As New Panel()
        With panel
            .Width = _clientW - 10
            .Height = 140
            .Margin = New Padding(5)
            .BackColor = Color.FromArgb(248, 249, 250)
        End With

        Dim tablePanel As New TableLayoutPanel()
        With tablePanel
            .Dock = DockStyle.Fill
            .RowCount = 2
            .ColumnCount = 1
            ' The icon gets 60% and the text 40% of the 140-pixel height. The icon is aligned to
            ' the bottom and the text to the top, so the two sit together near the middle.
            .RowStyles.Add(New RowStyle(SizeType.Percent, 60))
            .RowStyles.Add(New RowStyle(SizeType.Percent, 40))
            .BackColor = Color.Transparent
        End With

        Dim iconLabel As New Label()
        With iconLabel
            .Text = "📋"
            .Font = New Font("Segoe UI", 32)
            .ForeColor = Color.FromArgb(200, 200, 200)
            .TextAlign = ContentAlignment.BottomCenter
            .Dock = DockStyle.Fill
            .Padding = New Padding(0, 10, 0, 0)
        End With

        Dim textLabel As New Label()
        With textLabel
            .Text = "No hay órdenes pendientes"
            .Font = New Font("Segoe UI", 10, FontStyle.Regular)
            .ForeColor = Color.FromArgb(150, 150, 150)
            .TextAlign = ContentAlignment.TopCenter
            .Dock = DockStyle.Fill
            .Padding = New Padding(0, 5, 0, 0)
        End With

        tablePanel.Controls.Add(iconLabel, 0, 0)
        tablePanel.Controls.Add(textLabel, 0, 1)
        panel.Controls.Add(tablePanel)
        DocumentoEmis.FLPOrdenes.Controls.Add(panel)
    End Sub

    ''' <summary>
    ''' Adds an invisible Button named Cmdz to the end of the list after every load.
    ''' PanelOrden_Click leaves controls with that name out of its reset loop.
    ''' </summary>
    Private Sub AgregarBotonOculto()
        Dim cmdOculto As New Button()
        With cmdOculto
            .Name = "Cmdz"
            .Visible = False
        End With
        DocumentoEmis.FLPOrdenes.Controls.Add(cmdOculto)
    End Sub

    ''' <summary>
    ''' The sender can be any descendant of a card, so the card is found by walking up through the
    ''' parents. The hover colors replace the ready and selected colors until MouseLeave restores
    ''' them.
    ''' </summary>
    Private Sub PanelOrden_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' Efecto hover simple para el panel principal
        Dim panelTemp As Panel = ObtenerPanelPrincipal(sender)
        If panelTemp Is Nothing Then Return

        ' Resaltar el panel interior si existe (estructura anidada)
        If panelTemp.Controls.Count > 0 AndAlso TypeOf panelTemp.Controls(0) Is Panel Then
            Dim panelExterior As Panel = DirectCast(panelTemp.Controls(0), Panel)

            ' Cambiar el color del borde a azul
            panelExterior.BackColor = Color.FromArgb(0, 122, 204)

            ' Cambiar el fondo del panel interior a gris muy claro
            If panelExterior.Controls.Count > 0 AndAlso TypeOf panelExterior.Controls(0) Is Panel Then
                Dim panelInterior As Panel = DirectCast(panelExterior.Controls(0), Panel)
                panelInterior.BackColor = Color.FromArgb(245, 245, 245)
            End If
        End If
    End Sub

    ' Restablece la apariencia del panel cuando el mouse sale usando los helpers
    Private Sub PanelOrden_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        ' Moving the pointer between child controls raises MouseLeave on one and MouseEnter on the
        ' next. The bounds check skips the restore while the pointer is still inside the card, so
        ' the hover color does not flicker.
        Dim panelTemp As Panel = ObtenerPanelPrincipal(sender)
        If panelTemp Is Nothing Then Return

        ' Verificar si realmente salió completamente del contenedor
        Dim mousePos As Point = panelTemp.PointToClient(Cursor.Position)
        If panelTemp.ClientRectangle.Contains(mousePos) Then Return

        ' The restore recomputes only the ready or not-ready colors, so a selected card loses its
        ' selection highlight after the pointer leaves it.
        RestablecerAparienciaOrden(panelTemp)
    End Sub

    ' Manejador de clic para seleccionar panel y cargar detalle del pedido
    Private Sub PanelOrden_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Every card is reset before the clicked one is highlighted, which keeps a single card
            ' selected. The order detail then loads from the card's Tag.
            Dim ctrl As Control = DirectCast(sender, Control)
            Dim panelPrincipal As Panel = ObtenerPanelPrincipal(ctrl)

            If panelPrincipal Is Nothing Then
                Return
            End If

            ' Deseleccionar todos los paneles primero
            For Each c As Control In DocumentoEmis.FLPOrdenes.Controls
                If TypeOf c Is Panel AndAlso c.Name <> "Cmdz" Then
                    Dim pt As Panel = CType(c, Panel)
                    RestablecerAparienciaOrden(pt)
                End If
            Next

            ' Resaltar el panel seleccionado para indicar estado activo
            ResaltarOrdenSeleccionada(panelPrincipal)

            ' Cargar el detalle del pedido si tenemos el tag con los datos
            If panelPrincipal.Tag IsNot Nothing Then
                ' Example: the Tag "03 002-000145" reaches cargadetallepedido, which loads sale
                ' 000145 of the current terminal.
                cargadetallepedido(panelPrincipal.Tag.ToString())
            End If

        Catch ex As Exception
            ' Silenciar errores para evitar interrupciones en la UI
        End Try
    End Sub

    ' Función para obtener el panel principal padre
    Private Function ObtenerPanelPrincipal(ByVal control As Control) As Panel
        ' The given control is checked first, then each parent in turn. Example: from lblTotal the
        ' walk passes panelInterior and panelBorde and returns panelOrden, whose parent is
        ' FLPOrdenes. A control outside a card returns Nothing.
        Dim parent As Control = control

        While parent IsNot Nothing
            If TypeOf parent Is Panel AndAlso parent.Parent Is DocumentoEmis.FLPOrdenes Then
                Return CType(parent, Panel)
            End If
            parent = parent.Parent
        End While

        Return Nothing
    End Function

    ' Función auxiliar para restablecer la apariencia del panel principal
    Private Sub RestablecerAparienciaOrden(ByVal panelPrincipal As Panel)
        ' The ready state is read back from the card's "Listo" button, not from the database. Any
        ' button that shows "Listo" in the ready color marks the card as ready.
        If panelPrincipal.Controls.Count > 0 AndAlso TypeOf panelPrincipal.Controls(0) Is Panel Then
            Dim panelBorde As Panel = DirectCast(panelPrincipal.Controls(0), Panel)
            Dim listo As Boolean = False
            If panelBorde.Controls.Count > 0 Then
                For Each c As Control In panelBorde.Controls(0).Controls
                    If TypeOf c Is Button AndAlso c.Text.Contains("Listo") AndAlso c.BackColor = Color.FromArgb(39, 174, 96) Then listo = True
                Next
            End If
            panelBorde.BackColor = If(listo, Color.FromArgb(39, 174, 96), Color.FromArgb(224, 224, 224))

            If panelBorde.Controls.Count > 0 AndAlso TypeOf panelBorde.Controls(0) Is Panel Then
                Dim panelInterior As Panel = DirectCast(panelBorde.Controls(0), Panel)
                panelInterior.BackColor = If(listo, Color.FromArgb(240, 255, 240), Color.White)
            End If
        End If
    End Sub

    ' Resaltar la orden seleccionada (para indicarla visualmente como activa)
    Private Sub ResaltarOrdenSeleccionada(ByVal panelPrincipal As Panel)
        ' The selection colors replace both the ready and the not-ready colors until the next
        ' reset or hover.
        If panelPrincipal.Controls.Count > 0 AndAlso TypeOf panelPrincipal.Controls(0) Is Panel Then
            Dim panelBorde As Panel = DirectCast(panelPrincipal.Controls(0), Panel)
            panelBorde.BackColor = Color.FromArgb(255, 193, 7)

            If panelBorde.Controls.Count > 0 AndAlso TypeOf panelBorde.Controls(0) Is Panel Then
                Dim panelInterior As Panel = DirectCast(panelBorde.Controls(0), Panel)
                panelInterior.BackColor = Color.FromArgb(255, 248, 225)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False at once when no network is available. A True result can come from the fallback
    ''' ping, so it can mean that general connectivity works even though the given host did not
    ''' answer.
    ''' </summary>
    Public Function IsDestinationReachable(hostnameOrAddress As String) As Boolean

        ' Verificar primero si hay conexión de red disponible
        Try
            If Not My.Computer.Network.IsAvailable Then
                Return False
            End If

            ' Intentar hacer ping con un timeout razonable
            If Not String.IsNullOrWhiteSpace(hostnameOrAddress) Then
                Try
                    ' Ping exceptions, for example for a name that does not resolve, are swallowed
                    ' so that the fallback ping still runs. The timeout is 1500 ms.
                    If My.Computer.Network.Ping(hostnameOrAddress, 1500) Then Return True
                Catch
                End Try
            End If

            ' Si falla el ping al host específico, intentar hacer ping a google como test general de conectividad
            If hostnameOrAddress <> "www.google.com" Then
                Try
                    Return My.Computer.Network.Ping("www.google.com", 1500)
                Catch
                End Try
            End If
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The whole file is read into memory. Because the bytes are written through GetBuffer, the
    ''' stream's Position stays at 0 and it can be read from the start. The caller owns the returned
    ''' stream.
    ''' </summary>
    Public Function GetStreamFile(ByVal filePath As String) As IO.Stream
        Using fs As IO.FileStream = IO.File.OpenRead(filePath)
            Dim ms As New IO.MemoryStream()
            ms.SetLength(fs.Length)
            fs.Read(ms.GetBuffer(), 0, CType(fs.Length, Integer))
            Return ms
        End Using
    End Function

    ''' <summary>
    ''' Needs an open cnMySQL and reads the recipients from tbl_email using Filtro, a WHERE
    ''' condition that goes into the SQL as given. Every failure, including send errors, returns
    ''' False with no message.
    ''' </summary>
    Public Function EmailSend(ByVal Ruta As String, ByVal Filtro As String, ByVal Titulo As String, ByVal Cuerpo As String) As Boolean
        Dim resultado As Boolean
        Dim correo As System.Net.Mail.MailMessage = Nothing
        Dim smtp As System.Net.Mail.SmtpClient = Nothing

        Try
            ' Sin conexión a la base de datos no se pueden leer los destinatarios
            If cnMySQL.State <> ConnectionState.Open Then
                Return False
            End If
            correo = New System.Net.Mail.MailMessage()
            Dim correoemisor As String = ""

            correo.Subject = Titulo

            Dim _ds As New DataSet
            _ds = CargaDS("select email,tipo from tbl_email where " & Filtro & "")
            If _ds.Tables(0).Rows.Count > 0 Then
                For Each _rw In _ds.Tables(0).Rows
                    ' Every matching row is added as a recipient, including the EMISOR row. When
                    ' several rows have the tipo EMISOR, the last one read becomes the sender.
                    correo.To.Add(_rw("email").ToString)
                    If _rw("tipo").ToString = "EMISOR" Then
                        correoemisor = _rw("email").ToString
                    End If
                Next
            End If
            ' Without an EMISOR row the sender address stays empty, MailAddress throws, and the
            ' method returns False.
            correo.From = New System.Net.Mail.MailAddress(correoemisor, Conexion.NombreSucursal, System.Text.Encoding.UTF8)
            _ds.Dispose()
            ' The attachment is always typed application/pdf and keeps the file's own name,
            ' whatever its extension.
            Dim fileD As Net.Mail.Attachment = New Net.Mail.Attachment(GetStreamFile(Ruta), System.IO.Path.GetFileName(Ruta), "application/pdf")
            correo.Attachments.Add(fileD)

            correo.Body = Cuerpo
            ' Si el cuerpo empieza con un tag HTML, activar modo HTML + UTF-8 para renderizado correcto del template
            Dim _cuerpoTrim As String = If(Cuerpo, "").TrimStart()
            ' Only a body that starts with a DOCTYPE or an html tag, after leading whitespace,
            ' switches to HTML. A fragment such as "<p>hola</p>" is sent as plain text.
            If _cuerpoTrim.StartsWith("<!DOCTYPE", StringComparison.OrdinalIgnoreCase) _
               OrElse _cuerpoTrim.StartsWith("<html", StringComparison.OrdinalIgnoreCase) Then
                correo.IsBodyHtml = True
                correo.BodyEncoding = System.Text.Encoding.UTF8
            End If
            smtp = New System.Net.Mail.SmtpClient
            ' Host, SSL flag and credentials come from HostEmail, SslEmail, UserEmail and
            ' PassEmail, and the port is fixed at 587.
            smtp.Host = HostEmail
            smtp.Port = 587
            smtp.EnableSsl = SslEmail
            smtp.Credentials = New System.Net.NetworkCredential(UserEmail, PassEmail)

            ' Enviar el correo de forma sincrónica
            smtp.Send(correo)
            resultado = True
        Catch ex As Exception
            resultado = False
        Finally
            ' Disposing the message also disposes its attachments and, with them, the memory
            ' stream from GetStreamFile.
            If smtp IsNot Nothing Then smtp.Dispose()
            If correo IsNot Nothing Then correo.Dispose()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Same recipient and sender rules as EmailSend. It has no open-connection check, the body is
    ''' always HTML, the attachment is typed application/html, and any error returns False.
    ''' </summary>
    Public Function EmailSimple(ByVal Ruta As String, ByVal Filtro As String, ByVal Titulo As String, ByVal Cuerpo As String) As Boolean
        Try
            Dim correo As New System.Net.Mail.MailMessage()
            Dim correoemisor As String = ""

            correo.Subject = Titulo

            Dim _ds As New DataSet
            ' Without the open-connection check, a closed cnMySQL is reopened by CargaDS. A failed
            ' query returns Nothing, the Tables access throws, and the method returns False.
            _ds = CargaDS("select email,tipo from tbl_email where " & Filtro & "")
            If _ds.Tables(0).Rows.Count > 0 Then
                For Each _rw In _ds.Tables(0).Rows
                    correo.To.Add(_rw("email").ToString)
                    If _rw("tipo").ToString = "EMISOR" Then
                        correoemisor = _rw("email").ToString
                    End If
                Next
            End If
            correo.From = New System.Net.Mail.MailAddress(correoemisor, Conexion.NombreSucursal, System.Text.Encoding.UTF8)
            _ds.Dispose()
            Dim fileD As Net.Mail.Attachment = New Net.Mail.Attachment(GetStreamFile(Ruta), System.IO.Path.GetFileName(Ruta), "application/html")
            correo.Attachments.Add(fileD)
            correo.Body = Cuerpo
            correo.IsBodyHtml = True
            Dim smtp As New System.Net.Mail.SmtpClient
            smtp.Host = HostEmail
            smtp.Port = 587
            smtp.EnableSsl = SslEmail
            smtp.Credentials = New System.Net.NetworkCredential(UserEmail, PassEmail)
            smtp.Send(correo)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ' Flag de re-entrancia para la carga de detalle
    Private _cargandoDetalle As Boolean = False

    ''' <summary>
    ''' A blank key does nothing. The flag is reset in Finally, so an exception from the inner load
    ''' clears it and then reaches the caller. PanelOrden_Click swallows that exception.
    ''' </summary>
    Public Sub cargadetallepedido(ByVal dato As String)
        If dato.Trim.Length = 0 Then Exit Sub
        ' Re-entrancia: evita que doble click rapido re-cargue el detalle dos veces
        If _cargandoDetalle Then Exit Sub
        _cargandoDetalle = True
        Try
            CargarDetallePedidoInterno(dato)
            ' Sincroniza el estado de bloqueo del pedido cargado
            Try
                ' A failure to refresh the lock state is swallowed on its own, so it does not undo
                ' the detail that was just loaded.
                BloqueoPedido.Refrescar()
            Catch
                ' silencioso
            End Try
        Finally
            _cargandoDetalle = False
        End Try
    End Sub

    ' Avisa por WhatsApp que el pedido de la tarjeta ya está listo para recoger.
    ' Lee del Tag del botón el idCliente, nombre corto y el N° de pedido.
    '
    ' El envio por la API, el consentimiento y la resolucion del celular viven en el
    ' servicio `AvisoWhatsApp`. Aqui queda la UI (dialogo de consentimiento, aviso de
    ' exito, mensaje de falla) y el camino manual por WhatsApp Web si la API no esta
    ' activa o no se pudo enviar.
    Private Async Sub BtnWhatsApp_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim _b As Button = CType(sender, Button)
        ' The original text is kept to restore the button after a failed send and to detect an
        ' earlier successful notice, which is marked with "✔".
        Dim _textoOriginal As String = _b.Text

        Try
            ' ----- Identificacion (idCliente|nombreCorto|numeroPedido) -----
            Dim _p As String() = _b.Tag.ToString().Split("|"c)
            Dim _idCliente As String = _p(0).Trim()
            Dim _nombre As String = If(_p.Length > 1, _p(1).Trim(), "")
            Dim _numPedido As String = If(_p.Length > 2, _p(2).Trim(), "")

            ' This is the same length rule that grayed the button on the card, so the message
            ' appears for the same orders.
            If _idCliente.Length <= 5 Then
                ' Sin celular registrado no hay aviso posible.
                MessageBox.Show("Este pedido no tiene un teléfono registrado, por eso no se puede avisar por WhatsApp." & vbCrLf & vbCrLf &
                                "Registre el número en el maestro de clientes y vuelva a intentarlo.",
                                "Sin teléfono", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Numero saneado con prefijo de pais.
            Dim _numero As String = System.Text.RegularExpressions.Regex.Replace(_idCliente, "[^0-9+]", "")
            If _numero.StartsWith("0") Then
                _numero = "51" & _numero.Substring(1)
            ElseIf Not _numero.StartsWith("+") AndAlso Not _numero.StartsWith("51") Then
                _numero = "51" & _numero
            End If
            _numero = _numero.Replace("+", "")

            ' ----- Camino API automatica -----
            If AvisoWhatsApp.ModoApiActivo() Then
                ' Si ya se aviso (boton con ✔), confirmar antes de mandar el duplicado.
                If _textoOriginal.StartsWith("✔") Then
                    ' The default button is No, so pressing Enter does not send a second notice.
                    If MessageBox.Show("Ya se envió el aviso de este pedido por WhatsApp." & vbCrLf & vbCrLf &
                                       "¿Enviarlo otra vez?",
                                       "Aviso por WhatsApp", MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                        Exit Sub
                    End If
                End If
                ' El celular de destino se resuelve a partir del documento del cliente.
                Dim docClienteFiltro As String = _idCliente    ' documento original del pedido
                ' The API path sends to the cellphone resolved from the customer document, not to
                ' _numero. _numero is used only by the manual link below.
                Dim _celularDestino As String = AvisoWhatsApp.ResolverCelular(docClienteFiltro)
                If _celularDestino.Length = 0 Then
                    MessageBox.Show("No se encontró un celular válido para este cliente (9 dígitos que empiece en 9)." & vbCrLf & vbCrLf &
                                    "Regístrelo en la ficha del cliente y vuelva a intentarlo.",
                                    "Sin celular", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' Consentimiento WhatsApp: el cliente debe quedar registrado como que acepta
                ' ANTES del envio; si no lo esta, se pregunta si lo acaba de aceptar.
                Dim _aceptaCliente As Boolean = False
                Dim _consent As AvisoWhatsApp.EstadoConsentimiento =
                    AvisoWhatsApp.ObtenerConsentimiento(docClienteFiltro)
                ' Three outcomes: without the consent record the schema must be updated first,
                ' registered acceptance sends directly, and any other state asks the operator.
                Select Case _consent
                    Case AvisoWhatsApp.EstadoConsentimiento.NoDisponible
                        ' Esquema sin el registro de consentimiento: hay que actualizar la BD.
                        MessageBox.Show("Esta base de datos todavía no tiene el registro de consentimiento de WhatsApp." & vbCrLf & vbCrLf &
                                        "Pida a un administrador que use «Actualizar esquema» (menú admin ▾) y vuelva a intentarlo.",
                                        "Falta actualizar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    Case AvisoWhatsApp.EstadoConsentimiento.Acepta
                        _aceptaCliente = True
                    Case Else
                        ' Sin aceptacion registrada: preguntar si lo acaba de aceptar ahora.
                        Dim resp = MessageBox.Show(
                            "Este cliente no tiene registrado que acepta avisos por WhatsApp." & vbCrLf & vbCrLf &
                            "SÍ  → el cliente acaba de aceptarlo: se registra y se envía el aviso." & vbCrLf &
                            "NO  → abrir WhatsApp Web y avisar manualmente." & vbCrLf &
                            "CANCELAR → no hacer nada.",
                            "Aviso por WhatsApp", MessageBoxButtons.YesNoCancel,
                            MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                        If resp = DialogResult.Yes Then
                            ' Consent is saved with the logged-in user before anything is sent.
                            ' When the save fails, nothing is sent.
                            If AvisoWhatsApp.GuardarConsentimiento(docClienteFiltro, True, _usuarioLogueado) Then
                                _aceptaCliente = True
                            Else
                                MessageBox.Show("No se pudo registrar el consentimiento del cliente. No se envió el aviso.",
                                                "Aviso por WhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit Sub
                            End If
                        ElseIf resp = DialogResult.No Then
                            ' The jump skips the send and leaves the API block, so the manual
                            ' WhatsApp Web link is opened with no consent recorded.
                            GoTo AbrirWaWebManual     ' se salta el envio por la API
                        Else
                            Exit Sub                  ' CANCELAR
                        End If
                End Select

                If _aceptaCliente Then
                    ' Boton bloqueado durante el envio, sin reentradas.
                    _b.Enabled = False
                    _b.Text = "Enviando…"
                    Dim _r As ResultadoAvisoApi
                    Try
                        _r = Await AvisoWhatsApp.EnviarAvisoAsync(_celularDestino, _nombre, _numPedido)
                    Finally
                        ' Finally re-enables the button even when the send throws. The exception
                        ' then reaches the outer Catch and its message box.
                        _b.Enabled = True
                    End Try

                    If _r.Ok Then
                        ' The "✔" prefix makes the next click ask for confirmation before sending
                        ' again. For a duplicate, the service's own message is shown.
                        _b.Text = "✔ Avisado"
                        _b.BackColor = Color.FromArgb(20, 140, 60)
                        _b.ForeColor = Color.White
                        ' Aviso positivo en la barra de mensajes.
                        Try
                            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                                If(_r.Duplicado, _r.Mensaje,
                                    "Aviso enviado por WhatsApp (pedido " & _numPedido & ")"),
                                MessageBoxEffects.MessageType.Success)
                        Catch
                        End Try
                        Exit Sub
                    End If

                    ' Fallo: restaurar el boton para reintentar
                    _b.Text = _textoOriginal
                    ' When the outcome cannot be confirmed, only the warning is shown, and no
                    ' manual fallback is offered.
                    If _r.Incierto Then
                        MessageBox.Show(_r.Mensaje, "Aviso por WhatsApp sin confirmar",
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    If MessageBox.Show(_r.Mensaje & vbCrLf & vbCrLf &
                                       "¿Quiere abrir WhatsApp Web para avisar manualmente?",
                                       "No se pudo enviar el aviso",
                                       MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                        Exit Sub
                    End If
                    ' Si pide WhatsApp Web, cae al camino manual de abajo.
                End If
' Two paths reach this label: the operator's No, and accepting the manual fallback after a failed
' send. Successful, cancelled and uncertain cases exit before it.
AbrirWaWebManual:
            End If

            ' ----- Camino manual: texto con plantilla local (nombre comercial + horario) -----
            ' El horario se toma del campo "Contacto" de tbl_empresa.
            Dim _emp As System.Data.DataSet = CargaDS(
                "SELECT COALESCE(NULLIF(TRIM(NomComercial),''), Nombre) AS nomcom, " &
                "COALESCE(NULLIF(TRIM(Contacto),''), '') AS horario " &
                "FROM tbl_empresa WHERE estado=1 LIMIT 1")
            ' These defaults apply when there is no active tbl_empresa row or its name or Contacto
            ' field is blank. When the query fails, CargaDS returns Nothing and the Tables access
            ' below reaches the Catch.
            Dim _nomcom As String = "nuestra lavandería"
            Dim _horario As String = "lunes a sábado de 9:00 am a 7:00 pm"
            If _emp.Tables(0).Rows.Count > 0 Then
                Dim er As DataRow = _emp.Tables(0).Rows(0)
                If Not IsDBNull(er("nomcom")) AndAlso er("nomcom").ToString().Trim().Length > 0 Then
                    _nomcom = er("nomcom").ToString().Trim()
                End If
                If Not IsDBNull(er("horario")) AndAlso er("horario").ToString().Trim().Length > 0 Then
                    _horario = er("horario").ToString().Trim()
                End If
            End If
            _emp.Dispose()

            ' Saludo segun hora del dia
            Dim _hora As Integer = Now.Hour
            Dim _saludo As String
            ' Hours 5–11 get the morning greeting, 12–18 the afternoon one, and everything else
            ' the night one. For example, 19:30 gives "Buenas noches".
            If _hora >= 5 AndAlso _hora < 12 Then
                _saludo = "Buenos días"
            ElseIf _hora >= 12 AndAlso _hora < 19 Then
                _saludo = "Buenas tardes"
            Else
                _saludo = "Buenas noches"
            End If

            ' Nombre del cliente tras el saludo, si lo hay
            Dim _nombreFrag As String = If(String.IsNullOrWhiteSpace(_nombre), "", " " & _nombre)
            ' Si el horario configurado ya empieza con "horario" se usa tal cual; si no,
            ' se antepone "Horario de atención: " para armar la frase correcta.
            Dim _frag As String = If(_horario.ToLower().StartsWith("horario"), _horario, "Horario de atención: " & _horario)
            ' Example: "Buenas tardes Ana, le informamos que su ropa ya está lista para recoger
            ' en" followed by the business name, the hours sentence and the thanks.
            Dim _texto As String = _saludo & _nombreFrag & ", " &
                "le informamos que su ropa ya está lista para recoger en " & _nomcom & ". " &
                _frag & ". " & "¡Gracias por su preferencia! 🙏"
            ' Link que abre una conversación hacia el cliente con el mensaje ya escrito
            Dim _url As String = "https://wa.me/" & _numero & "?text=" & Uri.EscapeDataString(_texto)
            ' UseShellExecute must be True for a URL to open in the default browser. On .NET Core
            ' and later its default is False, and starting a URL without it fails.
            Dim _psi As New System.Diagnostics.ProcessStartInfo(_url)
            _psi.UseShellExecute = True
            Process.Start(_psi)
        Catch ex As Exception
            MessageBox.Show("No se pudo abrir WhatsApp: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ' Implementación de la carga del detalle (sin el guard de concurrencia)
    Private Sub CargarDetallePedidoInterno(ByVal dato As String)
        ' Only the last six characters of the key are used, so "03 002-000145" gives "000145". The
        ' terminal always comes from Conexion.Lblterminal, not from the key.
        DocumentoEmis.LblCor.Text = Right(dato, 6)
        ' Ocultar las ordenes de pedido
        If ModoTrabajo = 0 Then
            ' In ModoTrabajo 0 the card list is cleared while an order is open in the editor.
            DocumentoEmis.LimpiarFLPOrdenes()
        End If
        'Cargar Pedido
        DocumentoEmis.LblVendedor.Tag = "Cargando"
        Dim _DSpedido As New DataSet
        ' The rows come newest sequence first. Several reads below use column positions: 0 tipdoc,
        ' 1 serie, 2 documento, 3 cantidad, 4 id_articulo, 5 Descripcion, 7 Descuentod, 8 Importe,
        ' 11 ruc, 12 diferido and 14 Estado. Reordering this column list breaks those reads.
        _DSpedido = CargaDS("select tipdoc,serie,documento, " &
                             " cantidad, id_articulo,Descripcion,precio,ifnull(Descuentod,0) Descuentod,Importe,secuencia, " &
                             "id_cliente, ifnull(ruc,'') ruc, diferido, almacen,Estado, icono, flag, id_vendedor,id_listaprecios,porc_descuento,precioO, observaciones,Fecha " &
                             "from vw_detallepedido where serie=" & Conexion.Lblterminal & " and documento=" & Right(dato, 6) & " order by secuencia desc ")

        If _DSpedido.Tables(0).Rows.Count > 0 Then
            Dim _DSautorizaciones As New DataSet
            _DSautorizaciones = CargaDS("Select estado from tbl_autorizaciones where estado='Pendiente' and serie=" & Conexion.Lblterminal & " and pedido=" & Right(dato, 6) & "")
            ' A pending authorization for this order starts DocumentoEmis's timer and shows a tray
            ' balloon. The value passed to ShowBalloonTip is its timeout in milliseconds.
            If _DSautorizaciones.Tables(0).Rows.Count > 0 Then
                DocumentoEmis.tm.Enabled = True
                DocumentoEmis.Nicon.Visible = True
                DocumentoEmis.Nicon.BalloonTipText = "Hay documentos pendientes de autorizar"
                DocumentoEmis.Nicon.Text = "NANO Invoice [Mensaje]"
                DocumentoEmis.Nicon.ShowBalloonTip(50000)
            End If
            _DSautorizaciones.Dispose()
            ' Only code "01" selects the factura option; "19" and every other code select boleta.
            ' The card view, by contrast, treats 19 as a factura.
            If _DSpedido.Tables(0).Rows(0).Item(0).ToString = "01" Then
                DocumentoEmis.optFac.Checked = True
                DocumentoEmis.optBol.Checked = False
            Else
                DocumentoEmis.optBol.Checked = True
                DocumentoEmis.optFac.Checked = False
            End If
            DocumentoEmis.LblNro.Text = _DSpedido.Tables(0).Rows(0).Item(1)
            DocumentoEmis.LblCor.Text = _DSpedido.Tables(0).Rows(0).Item(2)
            ' These two values are taken from the loaded row. The later estado and authorization
            ' checks build their queries from Conexion.LblCorrelativo.
            Lblterminal = _DSpedido.Tables(0).Rows(0).Item(1)
            LblCorrelativo = _DSpedido.Tables(0).Rows(0).Item(2)
            ListaPrecios = _DSpedido.Tables(0).Rows(0).Item("id_listaprecios").ToString
            ' diferido is converted implicitly to Boolean, so it must be a value that converts,
            ' such as 0 or 1.
            DocumentoEmis.ChkDiferido.Checked = _DSpedido.Tables(0).Rows(0).Item(12)
            DocumentoEmis.TxtAlm.Text = _DSpedido.Tables(0).Rows(0).Item("Almacen").ToString
            DocumentoEmis.TxtRuc.Text = _DSpedido.Tables(0).Rows(0).Item(11).ToString
            DocumentoEmis.TxtIdVen.Text = _DSpedido.Tables(0).Rows(0).Item("id_vendedor").ToString
            Dim _DSdirecciones As New DataSet
            _DSdirecciones = CargaDS("Select tramo2, fechadespacho from tbl_pedidoh where id_terminal=" & Conexion.Lblterminal & " and id_venta=" & Right(dato, 6) & " ")
            If _DSdirecciones.Tables(0).Rows.Count = 1 Then
                Dim _lista() As String = Nothing
                ' tramo2 holds the address and the district separated by "|". For example, "Calle
                ' 1|Centro" fills both boxes, and a value without "|" leaves them unchanged.
                _lista = _DSdirecciones.Tables(0).Rows(0).Item(0).ToString.Split("|")
                If _lista.Count > 1 Then
                    DocumentoEmis.TxtDir.Text = _lista(0)
                    DocumentoEmis.TxtDis.Text = _lista(1)
                End If
                DocumentoEmis.TxtDesde.Checked = True
                ' On Error Resume Next covers only the date assignment below; On Error GoTo 0
                ' right after it restores normal error raising for the rest of the procedure.
                On Error Resume Next
                ' A blank fechadespacho uses today. Otherwise the stored value is parsed, and the
                ' dd/MM/yyyy text is converted back to a Date when it is assigned to Value.
                DocumentoEmis.TxtDesde.Value = Format(IIf(_DSdirecciones.Tables(0).Rows(0).Item(1).ToString = "", Now, CType(_DSdirecciones.Tables(0).Rows(0).Item(1).ToString, Date)), "dd/MM/yyyy")
                On Error GoTo 0
            Else
                DocumentoEmis.TxtDesde.Checked = False
            End If
            _DSdirecciones.Dispose()
            TipDoc = _DSpedido.Tables(0).Rows(0).Item(0)
            DocumentoEmis.TxtRuc.Text = _DSpedido.Tables(0).Rows(0).Item(11)
            DocumentoEmis.Lstorden.Rows.Clear()
            For i As Integer = 0 To _DSpedido.Tables(0).Rows.Count() - 1
                Dim ItemP As DataRow = _DSpedido.Tables(0).Rows(i)
                ' Rows without an article and rows flagged "S" are not listed. Rows flagged "P"
                ' are shown in bold further down.
                If ItemP(4).ToString.Trim.Length = 0 Then Continue For
                If ItemP.Item("flag").ToString.Trim.ToUpperInvariant = "S" Then Continue For
                Dim intRow As New Integer
                ' The format "##,#00.00" always shows at least two integer digits and groups
                ' thousands. For example, 5 becomes "05.00" and 1234.5 becomes "1,234.50".
                intRow = DocumentoEmis.Lstorden.Rows.Add(Format((CDbl(ItemP(3))), "##,#00.00"), ItemP(5).ToString(),
                                                         Format((CDbl(ItemP.Item("precioO"))), "##,#00.00"),
                                                         Format((CDbl(ItemP.Item("porc_descuento"))), "##,#00.00"),
                                                         Format((CDbl(ItemP(7))), "##,#00.00"),
                                                         Format((CDbl(ItemP(8))), "##,#00.00"), If(IsDBNull(ItemP("icono")), Nothing, ItemP("icono")))
                ' The row Tag carries the line's sequence number, which links the grid row back to
                ' its database line.
                DocumentoEmis.Lstorden.Rows(intRow).Tag = ItemP.Item("secuencia").ToString
                ' Estado values 1 to 4 each get their own text and selection color. Any other
                ' value keeps the grid's default style.
                Select Case Val(ItemP(14).ToString)
                    Case 1
                        DocumentoEmis.Lstorden.Rows(intRow).DefaultCellStyle.ForeColor = Color.Orange
                        DocumentoEmis.Lstorden.Rows(intRow).DefaultCellStyle.SelectionBackColor = Color.Orange
                    Case 2
                        DocumentoEmis.Lstorden.Rows(intRow).DefaultCellStyle.ForeColor = Color.Green
                        DocumentoEmis.Lstorden.Rows(intRow).DefaultCellStyle.SelectionBackColor = Color.Green
                    Case 3
                        DocumentoEmis.Lstorden.Rows(intRow).DefaultCellStyle.ForeColor = Color.Red
                        DocumentoEmis.Lstorden.Rows(intRow).DefaultCellStyle.SelectionBackColor = Color.Red
                    Case 4
                        DocumentoEmis.Lstorden.Rows(intRow).DefaultCellStyle.ForeColor = Color.Chocolate
                        DocumentoEmis.Lstorden.Rows(intRow).DefaultCellStyle.SelectionBackColor = Color.Chocolate
                End Select
                Select Case ItemP.Item("flag").ToString.Trim.ToUpperInvariant
                    Case "P"
                        DocumentoEmis.Lstorden.Rows(intRow).DefaultCellStyle.Font = New Font(DocumentoEmis.Lstorden.DefaultCellStyle.Font, FontStyle.Bold)
                End Select
            Next
            DocumentoEmis.Lstorden.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DocumentoEmis.Lstorden.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            DocumentoEmis.Lstorden.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DocumentoEmis.Lstorden.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DocumentoEmis.Lstorden.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DocumentoEmis.Lstorden.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            If DocumentoEmis.Lstorden.CurrentRow IsNot Nothing Then
                DocumentoEmis.Lstorden.CurrentRow.Selected = True
            End If
            DocumentoEmis.HabilitaEdicion(True)
            DocumentoEmis.LblVendedor.Tag = "Editar"
            DocumentoEmis.HabilitaEditar(True)
            DocumentoEmis.Totaliza()
            ' Pintar el destinatario (cliente + dirección)
            DocumentoEmis.RefrescarDestinatario()
            ' A missing order header reads as 1 through ifnull. Only the Impreso state turns
            ' editing off after it was turned on above.
            If CDbl(Conexion.BuscarDato("select ifnull((select estado from tbl_pedidoh  where id_terminal=" & Conexion.Lblterminal & " and id_venta=" & Conexion.LblCorrelativo & "),1)", 0)) = Enu_EstadoPedido.Impreso Then
                DocumentoEmis.HabilitaEditar(False)
            End If
            Dim _DSvalidar As New DataSet
            _DSvalidar = CargaDS("Select * from tbl_autorizaciones where serie=" & Conexion.Lblterminal & " and pedido=" & Conexion.LblCorrelativo & " and estado='Pendiente'")
            If _DSvalidar.Tables(0).Rows.Count > 0 Then
                DocumentoEmis.tm.Enabled = True
            End If
            _DSvalidar.Dispose()
            DocumentoEmis.Lstorden.Enabled = True
            ' Edits are loaded only when the first row, the highest sequence, has a non-blank
            ' description and ModoTrabajo is 0.
            Dim _inicarEdicion As Boolean = _DSpedido.Tables(0).Rows.Count >= 1 AndAlso _DSpedido.Tables(0).Rows(0).Item(5).ToString.Trim <> ""
            _DSpedido.Dispose()
            If _inicarEdicion = True Then
                If ModoTrabajo = 0 Then CargaEdiciones()
            End If
        Else
            _DSpedido.Dispose()
            ' When no lines are found, the editor is cleared, the warehouse falls back to
            ' id_almacen, and editing is turned off.
            DocumentoEmis.Lstorden.Rows.Clear()
            DocumentoEmis.TxtRuc.Text = ""
            DocumentoEmis.TxtAlm.Text = id_almacen
            DocumentoEmis.ChkDiferido.Checked = False
            DocumentoEmis.HabilitaEdicion(False)
        End If
    End Sub

    ''' <summary>Primera tabla del resultado; Nothing si la consulta falla (CargaDS ya avisa).</summary>
    Function CargaDT(ByVal MySQL As String) As DataTable
        ' The table returned still belongs to its DataSet, which stays undisposed.
        Dim ds As DataSet = CargaDS(MySQL)
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return Nothing
        Return ds.Tables(0)
    End Function

    ''' <summary>Primer valor de la primera fila en cnMySQL; Nothing si no hay filas.</summary>
    Function FunctionSelect(ByVal MySQL As String) As Object
        ' Errors are not caught here and reach the caller with no message. ExecuteScalar returns
        ' Nothing when there are no rows and DBNull.Value when the first column is NULL.
        AbrirCnMySQL()
        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(MySQL, cnMySQL)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Ejecuta el INSERT en cnMySQL y devuelve el id generado (LAST_INSERT_ID de esa misma conexión).</summary>
    Function InsertarYObtenerId(ByVal MySQL As String) As Integer
        ' LastInsertedId belongs to this command on this connection, so inserts on other
        ' connections cannot change it. It is 0 when the statement generated no auto-increment
        ' value. CInt throws for ids outside the Integer range.
        AbrirCnMySQL()
        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(MySQL, cnMySQL)
            cmd.ExecuteNonQuery()
            Return CInt(cmd.LastInsertedId)
        End Using
    End Function

    ''' <summary>Siguiente número de movimiento del tipo en la fecha (de la caja si idCajah &gt; 0; si no, de todas).</summary>
    Function SiguienteNumero(ByVal idCajah As Integer, ByVal tipo As String, ByVal fecha As Date) As Integer
        ' Counts the movements of the same tipo on the same calendar day and adds one. Passing
        ' idCajah 0 makes @c=0 true and counts all cash boxes. Example: three "G" rows today in
        ' box 5 give 4.
        Return CInt(DatabaseHelper.ExecuteScalar("SELECT COUNT(*) + 1 FROM tbl_c_chica WHERE tipo=@t AND DATE(fecha)=@f AND (@c=0 OR idcajah=@c)",
            New MySql.Data.MySqlClient.MySqlParameter("@t", tipo), New MySql.Data.MySqlClient.MySqlParameter("@f", fecha.Date),
            New MySql.Data.MySqlClient.MySqlParameter("@c", idCajah)))
    End Function

    ''' <summary>Registra un movimiento (G ingreso / E egreso, importe en céntimos) en tbl_c_chica; sec 0 toma el siguiente de la caja.</summary>
    Sub TransaccionCajas(ByVal idCajah As Integer, Optional ByVal sec As Integer = 0, Optional ByVal tipo As String = "G", Optional ByVal concepto As String = "",
                         Optional ByVal codigoC As String = "", Optional ByVal importe As Decimal = 0, Optional ByVal serie As String = "",
                         Optional ByVal idDocumento As Integer = 0, Optional ByVal idAsignacion As Integer = 0)
        ' The SELECT with MAX and no GROUP BY always returns exactly one row, even for a cash box
        ' with no rows yet, so the INSERT always adds one row. Example: sec 0 with a highest sec
        ' of 12 gives 13, an empty box gives 1, and sec 5 is stored as 5.
        DatabaseHelper.ExecuteNonQuery("INSERT INTO tbl_c_chica (idcajah, sec, tipo, concepto, codigo, importe, serie, iddocumento, idasignacion, fecha, usuario, entregado) " &
            "SELECT @c, IF(@s>0, @s, IFNULL(MAX(sec),0)+1), @t, @con, @cod, @imp, @ser, @doc, @asig, NOW(), @u, 0 FROM tbl_c_chica WHERE idcajah=@c",
            New MySql.Data.MySqlClient.MySqlParameter("@c", idCajah), New MySql.Data.MySqlClient.MySqlParameter("@s", sec),
            New MySql.Data.MySqlClient.MySqlParameter("@t", tipo), New MySql.Data.MySqlClient.MySqlParameter("@con", concepto),
            New MySql.Data.MySqlClient.MySqlParameter("@cod", codigoC), New MySql.Data.MySqlClient.MySqlParameter("@imp", importe),
            New MySql.Data.MySqlClient.MySqlParameter("@ser", serie), New MySql.Data.MySqlClient.MySqlParameter("@doc", idDocumento),
            New MySql.Data.MySqlClient.MySqlParameter("@asig", idAsignacion), New MySql.Data.MySqlClient.MySqlParameter("@u", Conexion.Usuario))
    End Sub

    ''' <summary>
    ''' Same reopen rule as CargaDS. A reopened connection is a new session, so the identity is
    ''' applied again before any command runs.
    ''' </summary>
    Private Sub AbrirCnMySQL()
        If cnMySQL.State <> ConnectionState.Open Then
            cnMySQL.Open()
            IdentidadSesion.Aplicar(cnMySQL)
        End If
    End Sub
End Module
