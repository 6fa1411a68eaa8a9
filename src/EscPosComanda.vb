' Prints an order ticket for one preparation area on a raw printer, using data read from MySQL.
' Imprimir gathers the area name, the header fields (table, waiter, sender, terminal, number) and
' the item rows. These come either from a stored order chosen by id, or from the newest order for
' a terminal, sale and area together with the sale lines routed to that area. For each copy it
' clears the instance byte buffer, lets Armar fill it through the command helpers and AddLine, and
' hands it to EnviarBuffer. HayColumnasEnvio decides whether the sender columns can be selected,
' and remembers a positive answer per connection string for all instances.
Imports System.Text
Imports MySql.Data.MySqlClient

Public Class EscPosComanda
    ''' <summary>
    ''' Holds the bytes of a single copy. Imprimir clears it before each Armar, and EnviarBuffer
    ''' reads it, so one instance cannot print two tickets at the same time.
    ''' </summary>
    Private ReadOnly buffer As New List(Of Byte)

    Private Const ESC As Byte = 27
    Private Const GS As Byte = 29
    Private Const LF As Byte = 10
    Private ReadOnly printerName As String
    Private ReadOnly _cs As String ' cadena de conexión
    Private ReadOnly rawPrinter As New RawPrinterHelper()

    Public Sub New(printerName As String, cs As String)
        Me.printerName = printerName
        _cs = cs
    End Sub

    ''' <summary>
    ''' Returns False without printing when no item rows exist for the area, and True after every
    ''' copy was sent. With idComanda &gt; 0, the header and items come from that stored order. When
    ''' referencia is not blank, it replaces the table stored in the header.
    ''' </summary>
    Public Function Imprimir(idTerminal As Integer, idVenta As Integer, idArea As Integer, referencia As String, copias As Integer, Optional idComanda As Integer = 0) As Boolean
        Dim areaNom As String = Convert.ToString(HubEmpresas.Escalar(_cs,
            "SELECT Descripcion FROM tbl_areas WHERE id = @a", New MySqlParameter("@a", idArea)))
        ' An unknown area id or an empty description falls back to COCINA as the ticket title.
        If String.IsNullOrEmpty(areaNom) Then areaNom = "COCINA"

        ' Las columnas de envío se agregaron de forma aditiva; conviviendo con
        ' bases que todavía no las tienen, armo el SELECT con columnas
        ' condicionales.
        Dim tieneEnvio As Boolean = HayColumnasEnvio()
        ' Both branches produce the same column names, so the row reads below work whether or not
        ' the database has the sender columns.
        Dim selEnvio As String = If(tieneEnvio,
            "IFNULL(enviada_por,'') enviada_por, IFNULL(terminal_envio,'') terminal_envio, ",
            "'' enviada_por, '' terminal_envio, ")

        Dim dtCab As DataTable
        If idComanda > 0 Then
            dtCab = HubEmpresas.Consultar(_cs, "SELECT IFNULL(mesa,'') mesa, IFNULL(mozo,'') mozo, " & selEnvio & "IFNULL(numero,0) numero " &
                                              "FROM tbl_comandas WHERE id=@c LIMIT 1",
                New MySqlParameter("@c", idComanda))
        Else
            ' ORDER BY id DESC LIMIT 1 picks the most recent order when the same sale was sent to
            ' this area more than once.
            dtCab = HubEmpresas.Consultar(_cs, "SELECT IFNULL(mesa,'') mesa, IFNULL(mozo,'') mozo, " & selEnvio & "IFNULL(numero,0) numero " &
                                              "FROM tbl_comandas WHERE id_terminal=@t AND id_venta=@v AND id_area=@a " &
                                              "ORDER BY id DESC LIMIT 1",
                New MySqlParameter("@t", idTerminal),
                New MySqlParameter("@v", idVenta),
                New MySqlParameter("@a", idArea))
        End If
        Dim mesaRef As String = If(String.IsNullOrWhiteSpace(referencia), "", referencia)
        Dim mozoTxt As String = ""
        Dim enviadaPor As String = ""
        Dim terminalEnvio As String = ""
        Dim numero As Integer = 0

        ' With no header row the defaults stay: blank waiter and sender, number 0 (which hides the
        ' order-number line), and referencia as the table.
        If dtCab IsNot Nothing AndAlso dtCab.Rows.Count > 0 Then
            If mesaRef.Length = 0 Then mesaRef = Convert.ToString(dtCab.Rows(0)("mesa"))
            mozoTxt = Convert.ToString(dtCab.Rows(0)("mozo"))
            enviadaPor = Convert.ToString(dtCab.Rows(0)("enviada_por"))
            terminalEnvio = Convert.ToString(dtCab.Rows(0)("terminal_envio"))
            ' A non-numeric value leaves numero at 0.
            Integer.TryParse(Convert.ToString(dtCab.Rows(0)("numero")), numero)
        End If

        ' Si el mozo no vino seteado en la cabecera, toma el vendedor de la venta
        If String.IsNullOrWhiteSpace(mozoTxt) OrElse mozoTxt.Trim() = "0" Then
            Try
                ' COALESCE tries the user's name, then the vendor's name, then the raw id_vendedor
                ' unless it is '0', and otherwise gives an empty string. COLLATE on both sides of
                ' each join compares the id columns under one collation.
                mozoTxt = Convert.ToString(HubEmpresas.Escalar(_cs,
                    "SELECT COALESCE(NULLIF(TRIM(u.Nombres COLLATE utf8mb4_uca1400_ai_ci),''),                 " &
                    "NULLIF(TRIM(v.Nombres COLLATE utf8mb4_uca1400_ai_ci),''),                 " &
                    "NULLIF(p.id_vendedor COLLATE utf8mb4_uca1400_ai_ci,'0'), '') " &
                    "FROM tbl_pedidoh p " &
                    "LEFT JOIN tbl_usuarios  u ON u.id COLLATE utf8mb4_uca1400_ai_ci = p.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
                    "LEFT JOIN tbl_vendedores v ON v.id COLLATE utf8mb4_uca1400_ai_ci = p.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
                    "WHERE p.id_terminal=@t AND p.id_venta=@v LIMIT 1",
                    New MySqlParameter("@t", idTerminal),
                    New MySqlParameter("@v", idVenta)))
            Catch ex As Exception
                ' A failing query only omits the waiter line; it does not abort the print.
                mozoTxt = ""
            End Try
        End If

        Dim dtItems As DataTable
        If idComanda > 0 Then
            dtItems = HubEmpresas.Consultar(_cs,
                "SELECT cantidad AS Cantidad, descripcion AS Descripcion, IFNULL(nota,'') AS nota " &
                "FROM tbl_comanda_items WHERE id_comanda=@c ORDER BY secuencia",
                New MySqlParameter("@c", idComanda))
        Else
            ' A null Estado counts as 0, so only lines with Estado 99 are left out. EXISTS keeps
            ' articles mapped to this area and adds each line once, even when an article has
            ' several mapping rows.
            dtItems = HubEmpresas.Consultar(_cs,
                "SELECT d.Cantidad, a.Descripcion, IFNULL(d.Comentarios,'') nota " &
                "FROM tbl_pedidod d JOIN tbl_articulos a ON a.id = d.id_articulo " &
                "WHERE d.id_terminal=@t AND d.id_venta=@v AND IFNULL(d.Estado,0)<>99 " &
                "  AND EXISTS (SELECT 1 FROM tbl_articulo_areas_atencion aa " &
                "               WHERE aa.id_articulo = d.id_articulo AND aa.id_area = @a) " &
                "ORDER BY d.Secuencia",
                New MySqlParameter("@t", idTerminal),
                New MySqlParameter("@v", idVenta),
                New MySqlParameter("@a", idArea))
        End If
        ' This check runs before any copy, so an area with nothing to prepare prints nothing.
        If dtItems Is Nothing OrElse dtItems.Rows.Count = 0 Then Return False

        ' Zero or negative copies still print one ticket. Each copy rebuilds the whole buffer, so
        ' its time is read again. If EnviarBuffer throws, the remaining copies are not sent and
        ' the exception leaves Imprimir.
        Dim copiasRestantes As Integer = If(copias > 0, copias, 1)
        For i = 1 To copiasRestantes
            buffer.Clear()
            Armar(areaNom, mesaRef, mozoTxt, enviadaPor, terminalEnvio, numero, dtItems)
            EnviarBuffer()
        Next
        Return True
    End Function

    ''' <summary>
    ''' Shared by all instances and keyed by connection string, ignoring case. Only databases where
    ''' the column was found are stored, so one without it is probed on every print and is picked up
    ''' as soon as the column exists.
    ''' </summary>
    Private Shared ReadOnly _conColumnasEnvio As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The lock is released during the query, so two threads may probe the same database; adding
    ''' the key twice is harmless. Only enviada_por is checked, yet the caller then selects
    ''' terminal_envio as well. Any error counts as absent.
    ''' </summary>
    Private Function HayColumnasEnvio() As Boolean
        SyncLock _conColumnasEnvio
            If _conColumnasEnvio.Contains(_cs) Then Return True
        End SyncLock
        Try
            Dim res = HubEmpresas.Escalar(_cs,
                "SELECT COUNT(*) FROM information_schema.columns " &
                "WHERE table_schema = DATABASE() AND table_name = 'tbl_comandas' " &
                "AND column_name = 'enviada_por'")
            If res IsNot Nothing AndAlso Not IsDBNull(res) AndAlso Convert.ToInt32(res) > 0 Then
                SyncLock _conColumnasEnvio
                    _conColumnasEnvio.Add(_cs)
                End SyncLock
                Return True
            End If
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Layout order: area title, optional order number, separator, bold table, time, optional
    ''' waiter and sender, separator, items with notes, separator, two feeds, then the cut. A style
    ''' stays active until changed, which is why each Bold is followed by Normal.
    ''' </summary>
    Private Sub Armar(area As String, mesa As String, mozo As String, enviadaPor As String, terminalEnvio As String, numero As Integer, dt As DataTable)
        Init() : Center() : BoldDouble()
        AddLine(area.ToUpper)
        Normal()
        If numero > 0 Then
            AddLine("Comanda N " & numero)
        End If
        Separator()
        Left() : Bold()
        If Not String.IsNullOrWhiteSpace(mesa) Then
            AddLine(mesa)
        End If
        Normal()
        AddLine("Hora : " & Now.ToString("dd/MM/yyyy HH:mm"))
        If Not String.IsNullOrWhiteSpace(mozo) Then
            AddLine("Mozo : " & mozo)
        End If
        ' "Envió: <enviada_por> @ <terminal_envio>": quién cargó la comanda
        ' y desde qué terminal. Si uno de los dos faltara (envío anterior al
        ' registro de terminal), se arma solo con lo que haya
        Dim eEnvio As String = If(enviadaPor, "").Trim()
        Dim eTerm As String = If(terminalEnvio, "").Trim()
        ' Example: enviadaPor 'caja1' and terminal 'T2' give 'Envio: caja1 @ T2'; with only the
        ' terminal the line is 'Envio: T2'.
        If eEnvio.Length > 0 OrElse eTerm.Length > 0 Then
            Dim ln As String
            If eEnvio.Length > 0 AndAlso eTerm.Length > 0 Then
                ln = "Envio: " & eEnvio & " @ " & eTerm
            ElseIf eEnvio.Length > 0 Then
                ln = "Envio: " & eEnvio
            Else
                ln = "Envio: " & eTerm
            End If
            AddLine(ln)
        End If
        Separator()
        For Each r As DataRow In dt.Rows
            Dim cant As Decimal = 0
            ' A non-numeric quantity prints as 0x.
            Decimal.TryParse(Convert.ToString(r("Cantidad")), cant)
            Dim desc As String = Convert.ToString(r("Descripcion"))

            Bold()
            AddLine(FormatearCantidad(cant) & "  " & desc)
            Normal()

            ' The note goes on its own indented line, and only when it is not blank after
            ' trimming.
            Dim nota As String = Convert.ToString(r("nota")).Trim()
            If nota.Length > 0 Then
                AddLine("   * " & nota)
            End If
        Next
        Separator()
        Feed()
        Feed()

        Cut()
    End Sub

    ''' <summary>
    ''' Whole values drop the decimals, so 2.0 prints '2x'. Other values keep up to two decimals in
    ''' the current culture's format: 1.5 gives '1.5x' and 0.333 gives '0.33x'.
    ''' </summary>
    Private Function FormatearCantidad(c As Decimal) As String
        If c = System.Math.Truncate(c) Then Return Convert.ToInt32(c).ToString() & "x"
        Return c.ToString("0.##") & "x"
    End Function

    Private Sub Init()
        buffer.AddRange(New Byte() {ESC, 64})
        buffer.AddRange(New Byte() {ESC, 116, 19}) ' ESC t 19: PC858, the code page of the text
    End Sub
    Private Sub Center()
        buffer.AddRange(New Byte() {ESC, 97, 1})
    End Sub
    Private Sub Left()
        buffer.AddRange(New Byte() {ESC, 97, 0})
    End Sub
    Private Sub Bold()
        buffer.AddRange(New Byte() {ESC, 33, 8})
    End Sub
    Private Sub BoldDouble()
        buffer.AddRange(New Byte() {ESC, 33, 48})
    End Sub
    Private Sub Normal()
        buffer.AddRange(New Byte() {ESC, 33, 0})
    End Sub
    Private Sub Feed()
        buffer.Add(LF)
    End Sub
    Private Sub Cut()
        buffer.AddRange(New Byte() {GS, 86, 66, 0})
    End Sub
    Private Sub Separator()
        AddLine("------------------------------")
    End Sub
    ''' <summary>
    ''' Text is encoded as code page 858 to match the code page chosen in Init, and each call ends
    ''' with one line feed.
    ''' </summary>
    Private Sub AddLine(text As String)
        buffer.AddRange(System.Text.Encoding.GetEncoding(858).GetBytes(If(text, "")))
        buffer.Add(LF)
    End Sub

    Private Sub EnviarBuffer()
        Dim raw = buffer.ToArray()
        Dim len = raw.Length
        ' SendBytesToPrinter takes a pointer and a length, so the bytes are copied into CoTaskMem
        ' memory. Finally frees that memory even when the send fails or throws.
        Dim handle = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(len)
        Try
            System.Runtime.InteropServices.Marshal.Copy(raw, 0, handle, len)
            Dim ok = rawPrinter.SendBytesToPrinter(printerName, handle, len)
            If Not ok Then
                ' A rejected send surfaces to Imprimir's caller as an exception.
                Throw New System.Exception("La impresora rechazó la comanda (SendBytesToPrinter=falso).")
            End If
        Finally
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(handle)
        End Try
    End Sub

End Class
