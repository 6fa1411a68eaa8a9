' Runs a Windows form that reads a card number or store coupon from TxtCard, looks up its issuing
' bank and holder, finds an active offer, and records or removes the card-promo link for the
' current terminal and order. Load restores any existing link. KeyPress filters input and, after
' an "&" or "^", starts collecting a name. Enter in KeyDown runs validarCard, then local lookups,
' and DownloadFile when the number is unknown. CmdValidar_Click writes the offer fields set by
' validarCard or dtCupon_SelectedIndexChanged and the card fields filled by DownloadFile, so those
' steps must run before it.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Net
Imports System.Xml
Public Class ValidarTarjeta
    ''' <summary>
    ''' The last matched offer; CmdValidar_Click inserts these values, and they stay 0 if no offer
    ''' ever matched.
    ''' </summary>
    Private IdOfertadisponible As Integer = 0
    Private IdTipoOferta As Integer = 0
    Private FactorOferta As Double = 0
    ''' <summary>
    ''' Salta switches KeyPress from digit mode to name mode, and CuentaChar counts separators seen
    ''' in name mode; TextChanged resets both when the box is emptied.
    ''' </summary>
    Private Salta As Boolean = False
    Private CuentaChar As Integer = 0
    ''' <summary>
    ''' Filled only by DownloadFile; otherwise they stay empty strings and CmdValidar_Click stores
    ''' them as such.
    ''' </summary>
    Private Card As String = ""
    Private [Type] As String = ""
    Private Level As String = ""
    Private Country As String = ""
    Private Valid As String = ""

    ''' <summary>
    ''' Doubles backslashes and single quotes for use inside quoted SQL literals, e.g. O'Neil
    ''' becomes O''Neil; Nothing becomes an empty string.
    ''' </summary>
    Private Function EscapeSql(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' In digit mode only numeric keys reach the box, and the first "&amp;" or "^" is swallowed,
    ''' flips to name mode and sends Enter to run the lookup on the digits typed so far. In name
    ''' mode no key reaches the box. After "A^B^C", A is appended, the first ^ counts 1 and is
    ''' appended as a space by CleanInput, B is appended, and the second ^ counts 2 and stops
    ''' appending.
    ''' </summary>
    Private Sub TxtCard_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TxtCard.KeyPress
        If Salta = False Then
            If Not IsNumeric(e.KeyChar) And (e.KeyChar = "&" Or e.KeyChar = "^") Then
                e.Handled = True
                Salta = True
                My.Computer.Keyboard.SendKeys("{ENTER}", True)
            End If
            If Not IsNumeric(e.KeyChar) Then e.Handled = True
        ElseIf Salta = True Then
            If e.KeyChar = "^" Or e.KeyChar = "&" Then
                CuentaChar += 1
            End If

            If Not Char.IsNumber(e.KeyChar) Then
                ' Handled separately because CleanInput keeps both, since ñ and _ are word
                ' characters.
                If e.KeyChar = "ñ" Or e.KeyChar = "_" Then e.KeyChar = " "
                If Not CuentaChar > 1 Then
                    LblNom.Text = LblNom.Text & CleanInput(e.KeyChar)
                End If
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Turns every character that is not a word character, dot, @ or hyphen into a space, e.g. "/"
    ''' becomes " "; a regex timeout gives an empty string.
    ''' </summary>
    Function CleanInput(ByVal strIn As String) As String
        ' Replace invalid characters with spaces.
        Try
            Return Regex.Replace(strIn, "[^\w\.@-]", " ")
        Catch e As TimeoutException
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' On Enter, clears the bank and status labels before validarCard runs. The lookups that follow
    ''' can then refill the bank and the holder.
    ''' </summary>
    Private Sub TxtCard_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TxtCard.KeyDown
        If e.KeyCode = Keys.Enter Then
            Try
                Lblbanco.Text = ""
                Lblestado.Text = ""
                validarCard()

                Dim ds As New DataSet
                ' Looks up the first six characters in tbl_bancobrand; only an exactly-one-row
                ' result sets the bank.
                ds = BDTools.CargaDS("select banco from tbl_bancobrand where id='" & EscapeSql(Strings.Left(TxtCard.Text, 6)) & "'")
                If ds.Tables(0).Rows.Count = 1 Then
                    Lblbanco.Text = ds.Tables(0).Rows(0)(0).ToString
                End If
                ds.Dispose()
                Dim ds1 As New DataSet
                ' Matches the full text as the bin. With one row, the stored bank is used unless
                ' the six-character lookup also gives a single row; with none, details are
                ' downloaded unless Luxury is selected in card mode; more rows change nothing.
                ds1 = BDTools.CargaDS("select tajeta,tipo,nivel,pais,banco,titular from tbl_creditcard where bin='" & EscapeSql(TxtCard.Text) & "'")
                If ds1.Tables(0).Rows.Count = 1 Then
                    Lblbanco.Text = ds1.Tables(0).Rows(0)("banco")
                    'Agarra el banco de la que sirve
                    ds = BDTools.CargaDS("select banco from tbl_bancobrand where id='" & EscapeSql(Strings.Left(TxtCard.Text, 6)) & "'")
                    If ds.Tables(0).Rows.Count = 1 Then
                        Lblbanco.Text = ds.Tables(0).Rows(0)(0).ToString
                    End If
                    ds.Dispose()

                    LblNom.Text = ds1.Tables(0).Rows(0)("titular")
                ElseIf ds1.Tables(0).Rows.Count = 0 Then
                    'verificamos si no esta cargando ya en chip de luxury
                    If dtCupon.Text <> "Luxury" Or optCupon.Checked Then
                        DownloadFile(Declaraciones.myUrl & TxtCard.Text)
                    End If
                End If
                ds1.Dispose()
            Catch ex As Exception
                ' Errors are shown through the combo's text, which later queries read as the
                ' brand.
                dtCupon.Text = ex.Message
            End Try

        End If
    End Sub

    ''' <summary>
    ''' The button caption, set to "Eliminar" by validarCard when a link exists, decides between
    ''' insert and delete. The card row is then always upserted, with only the holder updated on a
    ''' duplicate key, before the order detail and totals are reloaded.
    ''' </summary>
    Private Sub CmdValidar_Click(sender As Object, e As EventArgs) Handles CmdValidar.Click
        ' validamos si debemos eliminar o aceptar la tarjeta

        If CmdValidar.Text = "Aceptar" Then
            ' Invariant culture keeps "." as the decimal mark, so a factor of 12.5 is written 12.5
            ' and not 12,5 in any locale.
            BDTools.UpdateRegistrosC("INSERT ignore INTO tbl_cardpromo (serie,pedido,id_oferta, tipo, factor,Bin,Brand,BANCO) VALUES (" & Conexion.Lblterminal & ", " & Conexion.LblCorrelativo & ", " & IdOfertadisponible & "," & IdTipoOferta & "," & FactorOferta.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", '" & EscapeSql(TxtCard.Text) & "', '" & EscapeSql(dtCupon.Text) & "','" & EscapeSql(Lblbanco.Text) & "')")
        End If
        If CmdValidar.Text = "Eliminar" Then
            BDTools.UpdateRegistrosC("DELETE FROM tbl_cardpromo WHERE  serie=" & Conexion.Lblterminal & " AND pedido=" & Conexion.LblCorrelativo & " and bin='" & EscapeSql(TxtCard.Text) & "'")
        End If
        BDTools.UpdateRegistrosS("INSERT IGNORE INTO tbl_creditcard (BIN,titular,TAJETA,TIPO,NIVEL,PAIS,BANCO,Estado, Fecha) VALUES ('" & EscapeSql(TxtCard.Text) & "','" & EscapeSql(LblNom.Text) & "', '" & EscapeSql(Card) & "','" & EscapeSql([Type]) & "','" & EscapeSql(Level) & "','" & EscapeSql(Country) & "','" & EscapeSql(Lblbanco.Text) & "','" & EscapeSql(Valid) & "',CURRENT_TIMESTAMP)" & " ON DUPLICATE KEY UPDATE Titular='" & EscapeSql(LblNom.Text) & "'")
        ' The order number is left-padded to six digits, e.g. 42 becomes "000042".
        BDTools.cargadetallepedido((Conexion.LblCorrelativo).ToString.PadLeft(6, "0"))
        DocumentoEmis.Totaliza()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Status becomes TRUE for a Luxury brand or coupon mode. An existing link for this terminal
    ''' and order switches the button to delete. Otherwise, with TRUE, offers are searched by brand
    ''' prefix, then by bank prefix, and the offer fields end with whichever matched last.
    ''' </summary>
    Private Sub validarCard()
        ' primero verificamos si la oferta es luxury 
        If dtCupon.Text = "Luxury" Then
            Lblestado.Text = "TRUE"
        End If
        'validamos si es Cupon de tienda
        If optCupon.Checked Then
            Lblestado.Text = "TRUE"
            dtCupon.SelectedValue = 0
        End If

        'Primero verificamos si la tarjeta ya se encuentra 
        If Conexion.VerificarRegistro("select bin from tbl_cardpromo where serie=" & Conexion.Lblterminal & " and pedido=" & Conexion.LblCorrelativo & " and bin='" & EscapeSql(TxtCard.Text) & "'") Then
            LblOferta.Text = "La tarjeta ya tiene una promoción para este pedido"
            CmdValidar.Text = "Eliminar"
            CmdValidar.Enabled = True
        Else
            If Lblestado.Text = "TRUE" Then
                Lblestado.BackColor = Color.Yellow
                Dim ds As New DataSet
                Dim Sql As String = "select * from (tbl_ofertas left join tbl_ofertasd on id=id_padre) where id_articulo like '" & EscapeSql(dtCupon.Text.Trim) & "%' and current_date between desde and hasta and current_time >= Hora and serie=" & Conexion.Lblterminal & " limit 1"
                LblOferta.Text = ""
                ds = BDTools.CargaDS(Sql)
                If ds.Tables(0).Rows.Count >= 1 Then
                    For Each row In ds.Tables(0).Rows
                        IdOfertadisponible = row("id")
                        IdTipoOferta = row("tipo")
                        FactorOferta = row("factor")
                        ' "##,#00.00" keeps at least two integer digits and two decimals, e.g. 5
                        ' gives "05.00" and 1234.5 gives "1,234.50".
                        LblOferta.Text = LblOferta.Text & " " & row("DESCRIPCION").ToString & " de " & Format(CDbl(row("factor")), "##,#00.00").Trim & "%" & vbCrLf
                        CmdValidar.Enabled = True
                    Next
                End If
                ds.Dispose()
                ' Buscamos si la promo es por banco emisor
                If Lblbanco.Text.Trim.Length > 0 Then
                Sql = "select * from (tbl_ofertas left join tbl_ofertasd on id=id_padre) where id_articulo like '" & EscapeSql(Lblbanco.Text.Trim) & "%' and current_date between desde and hasta and current_time >= Hora and serie=" & Conexion.Lblterminal & " limit 1"
                ' Clearing the label here means it shows only the bank offer, or nothing, while
                ' the offer fields keep any brand-offer values.
                LblOferta.Text = ""
                ds = BDTools.CargaDS(Sql)
                If ds.Tables(0).Rows.Count >= 1 Then
                    For Each row In ds.Tables(0).Rows
                        IdOfertadisponible = row("id")
                        IdTipoOferta = row("tipo")
                        FactorOferta = row("factor")
                        LblOferta.Text = LblOferta.Text & " " & row("DESCRIPCION").ToString & " de " & Format(CDbl(row("factor")), "##,#00.00").Trim & "%" & vbCrLf
                        CmdValidar.Enabled = True
                    Next
                End If
                ds.Dispose()
                End If

            ElseIf Lblestado.Text = "FALSE" Then
                Lblestado.BackColor = Color.Red
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disposes the form once it has closed.
    ''' </summary>
    Private Sub ValidarTarjeta_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills the combo with type 1 brands, then restores the link only when exactly one row
    ''' matches. Type 99 means a coupon and below 99 means a card; if both exist, the card wins
    ''' because it is checked second. The combo is locked either way.
    ''' </summary>
    Private Sub ValidarTarjeta_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Conexion.Cargar_Combo(dtCupon, "select id,brand from tbl_brands where tipo=1")
        ' buscamos si ya hay una tarjeta o cupon en esta venta
        Dim ds As New DataSet
        ds = BDTools.CargaDS("select * from tbl_cardpromo where serie=" & Conexion.Lblterminal & " and pedido=" & Conexion.LblCorrelativo & " and tipo=99")
        If ds.Tables(0).Rows.Count = 1 Then
            optCupon.Checked = True
            optCard.Checked = False
            TxtCard.Text = ds.Tables(0).Rows(0)("bin")
            Lblbanco.Text = ds.Tables(0).Rows(0)("Banco")
            dtCupon.Enabled = False
            Lblestado.Text = "TRUE"

        End If
        ds.Dispose()
        ds = BDTools.CargaDS("select * from tbl_cardpromo where serie=" & Conexion.Lblterminal & " and pedido=" & Conexion.LblCorrelativo & " and tipo<99")
        If ds.Tables(0).Rows.Count = 1 Then
            optCupon.Checked = False
            optCard.Checked = True
            TxtCard.Text = ds.Tables(0).Rows(0)("bin")
            Lblbanco.Text = ds.Tables(0).Rows(0)("Banco")
            dtCupon.Enabled = False
        End If
        ds.Dispose()

    End Sub
    ''' <summary>
    ''' Returns at once if the lookup host is unreachable. Otherwise it reads the first bank, card,
    ''' type, level, country and valid nodes under /result, upper-cased. A missing node fails on
    ''' Item(0); the failure is logged to tbl_eventos, and fields already read keep their values.
    ''' </summary>
    Private Sub DownloadFile(ByVal url As String)
        'El URL es myUrl & TxtCard.Text
        If Not BDTools.IsDestinationReachable("www.bincheck.example") Then Exit Sub
        Try
            ' Create a new request to the mentioned URL.

            System.Net.ServicePointManager.Expect100Continue = True
            ' Lets the operating system choose the TLS version.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.SystemDefault
            Dim myWebRequest As WebRequest = WebRequest.Create(url)
            Using myWebResponse As WebResponse = myWebRequest.GetResponse()
            Using ReceiveStream As Stream = myWebResponse.GetResponseStream()
            Dim reader As New XmlDocument
            ' With no resolver, external resources referenced by the XML are not fetched.
            reader.XmlResolver = Nothing
            reader.Load(ReceiveStream)
            Dim bank As String = reader.SelectNodes("/result/bank").Item(0).InnerText.ToUpper
            Lblbanco.Text = bank
            Card = reader.SelectNodes("/result/card").Item(0).InnerText.ToUpper
            [Type] = reader.SelectNodes("/result/type").Item(0).InnerText.ToUpper
            Level = reader.SelectNodes("/result/level").Item(0).InnerText.ToUpper
            Country = reader.SelectNodes("/result/country").Item(0).InnerText.ToUpper
            Valid = reader.SelectNodes("/result/valid").Item(0).InnerText.ToUpper
            End Using
            End Using

        Catch ex As Exception
            BDTools.UpdateRegistrosS("insert into tbl_eventos (Evento) values('Valida tarjeta: " & EscapeSql(ex.Message) & "')")

        End Try

    End Sub

    ''' <summary>
    ''' Acts as a one-shot timer: if the box already holds text, such as a bin restored by Load, it
    ''' sends Enter to run the lookup and locks the box.
    ''' </summary>
    Private Sub Tm_Tick(sender As Object, e As EventArgs) Handles Tm.Tick
        Tm.Enabled = False
        If TxtCard.Text.Trim.Length > 0 Then
            My.Computer.Keyboard.SendKeys("{ENTER}", True)
            TxtCard.Enabled = False
        Else
            TxtCard.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Card mode lists type 1 brands; coupon mode lists type 2.
    ''' </summary>
    Private Sub optCard_CheckedChanged(sender As Object, e As EventArgs) Handles optCard.CheckedChanged
        Conexion.Cargar_Combo(dtCupon, "select id,brand from tbl_brands where tipo=1")
        Label1.Text = optCard.Text
    End Sub

    Private Sub optCupon_CheckedChanged(sender As Object, e As EventArgs) Handles optCupon.CheckedChanged
        Conexion.Cargar_Combo(dtCupon, "select id,brand from tbl_brands where tipo=2")
        Label1.Text = optCupon.Text
    End Sub

    ''' <summary>
    ''' Emptying the box resets name-mode state and the holder label; in coupon mode the button
    ''' needs some text.
    ''' </summary>
    Private Sub TxtCard_TextChanged(sender As Object, e As EventArgs) Handles TxtCard.TextChanged
        If TxtCard.Text.Trim.Length = 0 Then Salta = False : CuentaChar = 0 : LblNom.Text = ""
        'Si es cupon necesita que haya algo digitado en los campos
        If optCupon.Checked Then
            If TxtCard.Text.Trim.Length > 0 Then
                CmdValidar.Enabled = True
            Else
                CmdValidar.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike validarCard, this matches the brand exactly with no row limit and uses the first row;
    ''' with no match the previous offer fields and the button state remain.
    ''' </summary>
    Private Sub dtCupon_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dtCupon.SelectedIndexChanged
        Dim ds As New DataSet
        Dim Sql As String = "select * from (tbl_ofertas left join tbl_ofertasd on id=id_padre) where id_articulo ='" & EscapeSql(dtCupon.Text.Trim) & "' and current_date between desde and hasta and current_time >= Hora and serie=" & Conexion.Lblterminal & ""
        LblOferta.Text = ""
        ds = BDTools.CargaDS(Sql)
        If ds.Tables(0).Rows.Count >= 1 Then
            IdOfertadisponible = ds.Tables(0).Rows(0)("id")
            IdTipoOferta = ds.Tables(0).Rows(0)("tipo")
            FactorOferta = ds.Tables(0).Rows(0)("factor")
            LblOferta.Text = LblOferta.Text & " " & ds.Tables(0).Rows(0)("DESCRIPCION").ToString & " de " & Format(CDbl(ds.Tables(0).Rows(0)("factor")), "##,#00.00").Trim & "%" & vbCrLf
            CmdValidar.Enabled = True

        End If
        ds.Dispose()
    End Sub
End Class
