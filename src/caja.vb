' Opens and closes cash-register sessions for the terminal assigned to the logged-in user, and
' builds a multi-section PDF report for one session. On load the form finds the user's terminal
' series and looks for an open session row for it. If one exists, the form switches to close mode;
' otherwise it prepares an opening amount and a responsible user. CmdAceptar_Click then takes one
' of two paths, chosen by whether Lblid holds a session id. To close, it checks pending orders,
' runs the confirmation steps, marks the row closed, prints and emails a report. To open, it
' inserts the header, reads back its id and records the opening amount. HacerPDFreportCaja reads
' the same session tables to assemble the PDF, using the session date to pick week, month and
' six-month windows.
Imports System.Data.OleDb
Imports SourceGrid
Imports MetroFramework
Imports Qios.DevSuite.Components
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Menu
Imports Google
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions
Imports Ghostscript.NET
Imports Ghostscript.NET.Rasterizer
Imports System.Net.Mail
Imports System.Data.Odbc
Imports System.Net
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports UblLarsen.Ubl2.IsoCodes
Imports UblLarsen.Ubl2.PaymentTerms
Imports UblLarsen.Ubl2.Udt
Imports UblLarsen.Ubl2
Imports UblLarsen.Ubl2.CommonComponents
Imports UblLarsen.Ubl2.CommonAggregates
Imports System.Xml
Imports System.Xml.Linq
Imports System.Web
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' The form keeps no fields of its own; its state lives in controls. Lblid holds the open session
''' id or is blank, LblSerie holds the terminal series, and TxtMonto holds the opening amount.
''' caja_Load must run before CmdAceptar_Click, because a blank Lblid is what sends the click into
''' the opening path.
''' </summary>
Public Class caja
    Private Sub caja_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Disposes the form as soon as it closes, so this instance cannot be shown again and a new
        ' one must be created to reopen the screen.
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Decides between close mode and open mode. It does this by first resolving the user's
    ''' terminal series and then counting open session rows for that series.
    ''' </summary>
    Private Sub caja_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Lblid must start blank: CmdAceptar_Click treats any non-blank value as the id of a
        ' session to close, so it may only be filled when an open row is actually found below.
        Lblid.Text = ""
        Dim DS As New DataSet
        ' Joins the user, the user-to-terminal assignment and the terminal, restricted to the
        ' logged user and tipdoc '03'. Only the first column, id_terminal, is used from the
        ' result.
        DS = BDTools.CargaDS("select id_terminal,correlativo,id_almacen,t.direccion, listprecios, DESCRIPCION " &
                             "from ((tbl_usuarios u inner join tbl_usuterminal s on u.id=s.id_usuario )inner join tbl_terminales t on t.id=s.id_terminal and t.tipdoc=s.tipdoc) where u.id='" & BDTools._usuarioLogueado & "' and s.tipdoc='03'")
        ' The series is filled only when the user has exactly one matching assignment. With zero
        ' or several, LblSerie stays blank, the session lookup below matches nothing, and the
        ' opening path later shows the missing-series message.
        If DS.Tables(0).Rows.Count = 1 Then

            ' The id passes through CDbl before going back into the label, so a value such as
            ' "005" is shown as "5". A non-numeric id would throw here.
            LblSerie.Text = CDbl(DS.Tables(0).Rows(0)(0).ToString)
        End If
        DS.Dispose()
        ' Default date and time shown for a new session; both are overwritten with the stored
        ' values when an open session is found.
        Lblfecha.Text = Now.Date.ToString
        lblHora.Text = Now.TimeOfDay.ToString

        Dim strUserAbreCaja As String = ""
        Dim blnCajaAbierta As Boolean = False

        Dim ds5 As New DataSet
        ' A blank series is turned into "serie=NULL". In SQL, a comparison with NULL matches no
        ' row, so the form falls into opening mode instead of failing on a malformed query.
        ds5 = BDTools.CargaDS("select * from tbl_cajah where estado=0 AND serie=" & If(LblSerie.Text.Trim.Length = 0, "NULL", LblSerie.Text))

        ' Exactly one open row means close mode. If the series had more than one open row, neither
        ' branch runs: Lblid stays blank and the status and amount controls keep their designer
        ' values.
        If ds5.Tables(0).Rows.Count = 1 Then
            blnCajaAbierta = True
            ' From here on, the non-blank Lblid makes the accept button close this session.
            Lblid.Text = ds5.Tables(0).Rows(0)("id").ToString
            Lblfecha.Text = Format(CDate(ds5.Tables(0).Rows(0)("Fecha").ToString), "dd/MM/yyyy")
            lblHora.Text = ds5.Tables(0).Rows(0)("Horaa").ToString
            ' The query already filtered on estado=0, so this expression picks "Caja aperturada"
            ' for any row that reaches it.
            LblEstado.Text = IIf(ds5.Tables(0).Rows(0)("Estado") = 0, "Caja aperturada", "Caja Cerrada")
            ' Shows the stored opening total and locks it, since the amount of a running session
            ' is not edited from this form.
            TxtMonto.Text = ds5.Tables(0).Rows(0)("Total")
            TxtMonto.Enabled = False
            CmdAceptar.Text = "Cerrar Caja".ToUpper

            ' Reading the stored user is guarded; if the column is missing or fails to convert,
            ' strUserAbreCaja stays empty. CargarResponsables then skips preselection.
            Try
                strUserAbreCaja = Convert.ToString(ds5.Tables(0).Rows(0)("Usuario"))
            Catch
            End Try

        ElseIf ds5.Tables(0).Rows.Count = 0 Then
            ' Opening mode: the amount box starts at "0", is enabled, and gets focus so the
            ' cashier can type immediately.
            LblEstado.Text = "Aperture caja".ToUpper
            TxtMonto.Text = "0"
            TxtMonto.Enabled = True
            TxtMonto.Select()
        End If
        ds5.Dispose()

        ' For an open session the combo shows who opened it; for a new session it defaults to the
        ' logged-in user. The second argument decides whether the combo can be changed.
        CargarResponsables(If(blnCajaAbierta, strUserAbreCaja, BDTools._usuarioLogueado), blnCajaAbierta)
    End Sub

    ''' <summary>
    ''' Grants responsible-user selection by trying three checks in order. The first is the global
    ''' Rol, compared after trimming and upper-casing, so " administrador " counts; a null Rol is
    ''' treated as empty. Next comes the super-user check, then the "caja.responsable" permission.
    ''' Any exception along the way yields False.
    ''' </summary>
    Private Function EsAdminCaja() As Boolean
        Try
            Dim cRol As String = UCase(Trim(If(Rol, "")))
            If cRol = "ADMINISTRADOR" OrElse cRol = "SUPERADMIN" Then Return True
            If PermisosHelper.EsSuperUsuario() Then Return True

            Return PermisosHelper.PuedeVer("caja.responsable")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Binds cboResponsable to the active users and preselects usuarioDefecto. The combo is enabled
    ''' only when a new session is being opened and the current user passes EsAdminCaja. If anything
    ''' fails, it falls back to a single disabled entry.
    ''' </summary>
    Private Sub CargarResponsables(usuarioDefecto As String, cajaAbierta As Boolean)
        Try
            ' IFNULL plus TRIM turn missing names into empty strings, so the display step below
            ' can test length without null checks.
            Dim dsUsu As DataSet = BDTools.CargaDS(
                "SELECT id, TRIM(IFNULL(Nombres,'')) nombre " &
                "  FROM tbl_usuarios WHERE Estado=1 ORDER BY nombre, id")
            Dim dt As DataTable = dsUsu.Tables(0)

            ' The display column is added only in memory after loading; it is never written back
            ' to the database.
            dt.Columns.Add(New DataColumn("display", GetType(String)))

            For Each fila As DataRow In dt.Rows
                Dim nombre As String = Convert.ToString(fila("nombre")).Trim()
                ' For example, name "VENTAS" and id "12" produce "VENTAS  (12)" with two spaces.
                ' An empty name shows just "12", so every row has visible text.
                fila("display") = If(nombre.Length > 0, nombre & "  (" & Convert.ToString(fila("id")) & ")", Convert.ToString(fila("id")))
            Next

            ' The default user may be absent from the active list, for example when an inactive
            ' user opened the current session. Such a user is added so the combo can still show
            ' and select them.
            If Not String.IsNullOrWhiteSpace(usuarioDefecto) Then
                Dim yaExiste As Boolean = False
                For Each fila As DataRow In dt.Rows
                    ' The match ignores case, so "admin" and "ADMIN" count as the same user and no
                    ' duplicate row is inserted.
                    If String.Equals(Convert.ToString(fila("id")), usuarioDefecto, StringComparison.OrdinalIgnoreCase) Then
                        yaExiste = True
                        Exit For
                    End If
                Next
                If Not yaExiste Then
                    Dim nuevaFila As DataRow = dt.NewRow()
                    nuevaFila("id") = usuarioDefecto
                    nuevaFila("nombre") = usuarioDefecto
                    nuevaFila("display") = usuarioDefecto
                    ' The added user goes to the top of the list rather than the end, so it is the
                    ' first entry the operator sees.
                    dt.Rows.InsertAt(nuevaFila, 0)
                End If
            End If

            ' DisplayMember and ValueMember are set before DataSource, so the binding uses the
            ' display text and id from the start. ResponsableSeleccionado reads that id back
            ' through SelectedValue.
            cboResponsable.DisplayMember = "display"
            cboResponsable.ValueMember = "id"
            cboResponsable.DataSource = dt

            If Not String.IsNullOrWhiteSpace(usuarioDefecto) Then
                ' Preselects the default by id; the insertion step above makes sure such a row
                ' exists in the bound table.
                cboResponsable.SelectedValue = usuarioDefecto
            End If

            ' While a session is open, the responsible user is fixed to whoever opened it. When
            ' opening, only users passing EsAdminCaja may assign the session to someone else.
            cboResponsable.Enabled = (Not cajaAbierta) AndAlso EsAdminCaja()

        Catch ex As Exception
            ' Fallback after a failure. The data source is removed first because the Items
            ' collection of a bound combo cannot be edited. The list is then reduced to the
            ' default user, or to an empty entry when it is Nothing, and locked. The inner Try
            ' keeps a second failure from escaping Load.
            Try
                cboResponsable.DataSource = Nothing
                cboResponsable.Items.Clear()
                cboResponsable.Items.Add(If(usuarioDefecto, ""))
                cboResponsable.SelectedIndex = 0
                cboResponsable.Enabled = False
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Returns the user to record as responsible. It prefers the bound id (SelectedValue), then the
    ''' visible combo text, which covers the unbound fallback list. If both are empty, or any step
    ''' throws, it returns the logged-in user, so callers get a non-empty user whenever one is
    ''' logged in.
    ''' </summary>
    Private Function ResponsableSeleccionado() As String
        Try
            If cboResponsable.SelectedValue IsNot Nothing Then
                Dim v = Convert.ToString(cboResponsable.SelectedValue)
                If Not String.IsNullOrWhiteSpace(v) Then Return v
            End If
            If cboResponsable.Text.Trim().Length > 0 Then Return cboResponsable.Text.Trim()
        Catch
        End Try
        Return BDTools._usuarioLogueado
    End Function

    Public Function GenerateGUID()
        ' Guid.ToString with no format gives the 36-character form of 32 hex digits in hyphenated
        ' groups.
        Return Guid.NewGuid.ToString
    End Function
    ''' <summary>
    ''' Requests url, parses the XML reply, and updates the tbl_creditcard row whose Bin equals Id
    ''' with card, type, level, country, bank and validity. Any failure inside the Try is written to
    ''' tbl_eventos instead of being raised to the caller.
    ''' </summary>
    Private Sub DownloadFile(url As String, Id As String)
        ' If the reachability check fails, the method returns without a request and without
        ' logging anything.
        If IsDestinationReachable("www.consulta-bin.example") = False Then Exit Sub
        Try

            ' Both settings are process-wide: they apply to every later ServicePointManager-based
            ' request in the application, not just this one. Assigning Tls12 replaces whatever
            ' protocol set was enabled before.
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'creamos el request
            Dim request As WebRequest = WebRequest.Create(url)

            'creamos la respuesta
            Using response As WebResponse = request.GetResponse()

            'definimos una corriente a partir de la respuesta
            Using stream As Stream = response.GetResponseStream()

            'creamos el docuemnto XML
            Dim doc As New XmlDocument
            ' With no resolver, loading the reply does not fetch external DTDs or entities
            ' referenced by the document.
            doc.XmlResolver = Nothing
            doc.Load(stream)

            ' Each value comes from the first node at its path. If an element is missing, Item(0)
            ' is Nothing, and the resulting exception lands in the Catch and is logged. Text
            ' values are upper-cased except valid, and single quotes are doubled so they stay
            ' inside the SQL literals.
            UpdateRegistrosE("UPDATE tbl_creditcard  SET TAJETA='" & doc.SelectNodes("/result/card").Item(0).InnerText.ToUpper.Replace("'", "''") & "', TIPO='" & doc.SelectNodes("/result/type").Item(0).InnerText.ToUpper.Replace("'", "''") &
                            "', NIVEL='" & doc.SelectNodes("/result/level").Item(0).InnerText.ToUpper.Replace("'", "''") &
                            "',PAIS='" & doc.SelectNodes("/result/country").Item(0).InnerText.ToUpper.Replace("'", "''") & "', BANCO='" & doc.SelectNodes("/result/bank").Item(0).InnerText.ToUpper.Replace("'", "''") &
                            "', estado='" & doc.SelectNodes("/result/valid").Item(0).InnerText.Replace("'", "''") & "' WHERE Bin='" & If(Id, "").Replace("'", "''") & "'")
            End Using
            End Using
        Catch ex As Exception
            ' The logged message is prefixed with "Card Caja: " and has its quotes doubled, so an
            ' exception text containing an apostrophe still forms a valid insert.
            UpdateRegistrosS("insert into tbl_eventos (Evento) values('Card Caja: " & ex.Message.Replace("'", "''") & "')")
        End Try
    End Sub

    Private Sub TxtMonto_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtMonto.KeyPress
        ' Every key press in the opening-amount box is handed to SoloNumeros together with the box
        ' and the event args.
        SoloNumeros(TxtMonto, sender, e)
    End Sub
    ''' <summary>
    ''' Writes the report for session id as an A4 PDF and returns the full path of the file.
    ''' Sections are added in a fixed order: company header, session data and per-method totals,
    ''' monthly summary, expense detail, six-month chart, issued and annulled documents, pending
    ''' orders, top ten items, stock movements, stock on hand, and per-document detail. Date windows
    ''' all derive from the session's stored date.
    ''' </summary>
    Function HacerPDFreportCaja(id As Integer) As String
        Dim pSpace As Double = 0.2
        Dim myEmail As String = Email
        ' The session date is read once and reused in every query below as "yyyy-MM-dd", so week,
        ' month and six-month windows follow the session and not the current day.
        Dim [cDate] As Date = BuscarDato("SELECT FECHA FROM tbl_cajah WHERE ID=" & id & "", 0)
        Dim Doc As New Document(PageSize.A4)
        ' "HHmmss" is hour, minutes and seconds: at 14:07:09 the suffix is 140709. Each
        ' report gets its own folder named after the file.
        Dim txtFile As String = RucdeEmpresa & "-DI" & "-" & Format([cDate], "dd-MM-yyyy") & "-" & Format(Now, "HHmmss")
        ' The folder and file share the same name, so each run writes its report into a new folder
        ' under RutaEnviadosSunat.
        Dim txtDirIn As String = RutaEnviadosSunat & txtFile & "\"
        Dim txtFi As String = txtDirIn & txtFile & ".pdf"

        Dim bDirExiste As Boolean = System.IO.Directory.Exists(txtDirIn)
        ' Created only when missing; CreateDirectory also creates any missing parent folders.
        If Not bDirExiste Then
            My.Computer.FileSystem.CreateDirectory(txtDirIn)
        End If
        ' FileMode.Create replaces an existing file of the same name. The file is complete once Doc.Close
        ' at the end has run; the stream is disposed after it (the writer leaves it open).
        Dim fs As System.IO.FileStream = New System.IO.FileStream(txtFi, System.IO.FileMode.Create)
        ' The writer must be attached before Doc.Open, so everything added later is written to fs.
        PdfWriter.GetInstance(Doc, fs)
        Doc.Open()

        'Obtener datos de la empresa
        Dim ds0 = New DataSet
        ds0 = CargaDS("SELECT * FROM TBL_EMPRESA")
        ' The company block is printed only when tbl_empresa has exactly one row. Columns are read
        ' by position in the order 1, 0 (prefixed "RUC:"), 4, 2, 3, 6, so changing the table's
        ' column order changes what is printed.
        If ds0.Tables(0).Rows.Count = 1 Then
            Dim miP As Paragraph

            miP = New Paragraph(ds0.Tables(0).Rows(0)(1).ToString)
            ' In iTextSharp, alignment 1 means centred and font style 1 means bold; the same two
            ' values repeat for each header line.
            miP.Alignment = 1
            miP.Font = FontFactory.GetFont("Times", 8, 1)
            Doc.Add(miP)
            miP = New Paragraph("RUC:" & ds0.Tables(0).Rows(0)(0).ToString)
            miP.Alignment = 1
            miP.Font = FontFactory.GetFont("Times", 8, 1)
            Doc.Add(miP)
            miP = New Paragraph(ds0.Tables(0).Rows(0)(4).ToString)
            miP.Alignment = 1
            miP.Font = FontFactory.GetFont("Times", 8, 1)
            Doc.Add(miP)

            miP = New Paragraph(ds0.Tables(0).Rows(0)(2).ToString)
            miP.Alignment = 1
            miP.Font = FontFactory.GetFont("Times", 8, 1)
            Doc.Add(miP)

            miP = New Paragraph(ds0.Tables(0).Rows(0)(3).ToString)
            miP.Alignment = 1
            miP.Font = FontFactory.GetFont("Times", 8, 1)
            Doc.Add(miP)

            miP = New Paragraph(ds0.Tables(0).Rows(0)(6).ToString)
            miP.Alignment = 1
            miP.Font = FontFactory.GetFont("Times", 8, 1)
            Doc.Add(miP)

            ' An empty paragraph acts as a spacer before the session section.
            miP = New Paragraph("")
            Doc.Add(miP)
        End If
        ds0.Dispose()

        Dim pTitle As Boolean = False
        Dim cTitle, cTitle2 As String

        ' Left joins keep the session header even when it has no detail rows, so this query
        ' returns at least one row for an existing id. Only the first row's header columns are
        ' used below.
        cTitle = "select h.Serie,Fecha, Horaa,FechaHorac, count(m.id) id, CONCAT(m.descripcion, SPACE(40)) descripcion,sum(ifnull(monto,0)) Monto, ifnull(total,0) total,ifnull(referencia,'Vacio') Referencia " &
            "from ((tbl_cajah h left join tbl_cajad d on h.id=d.id) left join tbl_metodos m on m.id=id_medio) " &
            "where h.id=" & id & " group by m.id"

        Dim ds2 = New DataSet
        ds2 = CargaDS(cTitle)

        If ds2.Tables(0).Rows.Count > 0 Then
            ' The branch name is looked up from tbl_terminales by the session's series, with
            ' tipdoc '03' as in the load query.
            Doc.Add(New Paragraph("SUCURSAL: " & BuscarDato("select descripcion from tbl_terminales where id=" & ds2.Tables(0).Rows(0).Item("serie").ToString & " and tipdoc='03'", 0), FontFactory.GetFont("Times", 7, 0)))
            Doc.Add(New Paragraph("FECHA HORA APERTURA: " & Format(CDate(ds2.Tables(0).Rows(0).Item("Fecha").ToString), "dd/MM/yyyy") & " " & Format(CDate(ds2.Tables(0).Rows(0).Item("Horaa").ToString), "HH:mm"), FontFactory.GetFont("Times", 7, 0)))
            ' An empty closing time means the session is still open, and the current time is
            ' printed instead.
            Doc.Add(New Paragraph("FECHA HORA CIERRE: " & Format(CDate(IIf(ds2.Tables(0).Rows(0).Item("FechaHorac").ToString = "", Now, ds2.Tables(0).Rows(0).Item("FechaHorac").ToString)), "dd/MM/yyyy HH:mm"), FontFactory.GetFont("Times", 7, 0)))
            ' The printed user is whoever is logged in when the report is built, not the user
            ' stored on the session.
            Doc.Add(New Paragraph("USUARIO:" & _usuarioLogueado.ToUpper, FontFactory.GetFont("Times", 7, 0)))
        End If
        ds2.Dispose()

        Dim tbl3 As New PdfPTable(3)
        tbl3.WidthPercentage = 50

        Dim CellWidths3(2) As Single
        CellWidths3(0) = 30
        CellWidths3(1) = 150
        CellWidths3(2) = 50
        ' Widths are relative: 30:150:50 gives the description column 150/230, about 65% of a
        ' table that itself takes half the page width.
        tbl3.SetWidths(CellWidths3)

        Dim Font8 As Font = New Font(iTextSharp.text.Font.HELVETICA, 7, iTextSharp.text.Font.BOLD, BaseColor.BLACK)
        Dim Font6 As Font = New Font(iTextSharp.text.Font.COURIER, 6, iTextSharp.text.Font.NORMAL, BaseColor.BLACK)
        ' The red variant is used later for negative amounts in the per-method rows.
        Dim Font6Neg As Font = New Font(iTextSharp.text.Font.COURIER, 6, iTextSharp.text.Font.NORMAL, BaseColor.RED)

        Dim cellp7 = New PdfPCell(New Phrase("INFORME DIARIO DE CAJA", Font8))
        cellp7.BorderWidth = pSpace
        cellp7.HorizontalAlignment = 1
        cellp7.BackgroundColor = BaseColor.GREEN
        ' The title spans all three columns, so it fills a row of its own before the column
        ' headings.
        cellp7.Colspan = 3

        tbl3.AddCell(cellp7)

        Dim cellOp = New PdfPCell(New Phrase("Nro. Op.", Font8))
        cellOp.BorderWidth = pSpace
        cellOp.HorizontalAlignment = 1
        cellOp.BackgroundColor = BaseColor.LightGray

        Dim cellpdesc = New PdfPCell(New Phrase("Descripcion", Font8))
        cellpdesc.BorderWidth = pSpace
        cellpdesc.BackgroundColor = BaseColor.LightGray

        Dim cellmonto = New PdfPCell(New Phrase("Monto", Font8))
        ' Horizontal alignment 2 is right-aligned, used for every amount column in the report.
        cellmonto.HorizontalAlignment = 2
        cellmonto.BackgroundColor = BaseColor.LightGray
        cellmonto.BorderWidth = pSpace

        tbl3.AddCell(cellOp)
        tbl3.AddCell(cellpdesc)
        tbl3.AddCell(cellmonto)

        ' Picks the week number of a closed session (estado=1) in the same week as this session
        ' with id up to this one. It uses MySQL WEEKOFYEAR, and ifnull turns "no such session"
        ' into 0. A session is counted only once it has been closed, so the close must run before
        ' the report.
        Dim numsem As Integer = BuscarDato("Select ifnull((SELECT WEEKOFYEAR(Fecha) NumSem from tbl_cajah where WEEKOFYEAR(Fecha)=WEEKOFYEAR('" & Format([cDate], "yyyy-MM-dd") & "') and id<=" & id & " and estado=1 limit 1),0) a", 0)

        Dim Cellsem = New PdfPCell(New Phrase("TOTAL ACUMULADO SEMANA " & numsem, Font8))
        Cellsem.BorderWidth = pSpace
        Cellsem.BackgroundColor = BaseColor.WHITE
        Cellsem.Colspan = 2

        ' The weekly total matches the ISO year and week of the register date. It adds only
        ' closed registers with id up to this one.
        Dim TotSemana As Double = BuscarDato("select ifnull((SELECT sum(total) TotSemana from tbl_cajah where YEARWEEK(Fecha,3)=YEARWEEK('" & Format([cDate], "yyyy-MM-dd") & "',3) and id<=" & id & " and estado=1),0) b", 0)

        Dim CellTotSem = New PdfPCell(New Phrase(Format(TotSemana, "###,##0.00"), Font8))
        CellTotSem.BorderWidth = pSpace
        CellTotSem.HorizontalAlignment = 2
        CellTotSem.BackgroundColor = BaseColor.WHITE

        Dim Cellacu = New PdfPCell(New Phrase("TOTAL ACUMULADO DEL MES ", Font8))
        Cellacu.BorderWidth = pSpace
        Cellacu.BackgroundColor = BaseColor.WHITE
        Cellacu.Colspan = 2

        ' Monthly total: sum of tbl_cajah.total over closed sessions in the same calendar year and
        ' month, with id up to this session. It is 0 when none match.
        Dim TotAcum As Double = BuscarDato("select ifnull((SELECT sum(total) TotSemana from tbl_cajah where year(Fecha)=year('" & Format([cDate], "yyyy-MM-dd") & "') and month(Fecha)=month('" & Format([cDate], "yyyy-MM-dd") & "') and id<=" & id & " and estado=1),0) a", 0)

        Dim CellTotAcu = New PdfPCell(New Phrase(Format(TotAcum, "###,##0.00"), Font8))
        CellTotAcu.BorderWidth = pSpace
        CellTotAcu.HorizontalAlignment = 2
        CellTotAcu.BackgroundColor = BaseColor.WHITE

        ' MontoConSigno and EsEgreso return SQL text for alias m that is spliced verbatim into the
        ' query below; the signed-amount and expense rules live in that text.
        Dim cMontoSigno As String = MontoConSigno("monto", "m")
        Dim isEgreso As String = EsEgreso("m")
        ' Four parts form the session breakdown. The first is the cash method (id_medio=1, grupo
        ' 0). Next come grupo 1 movements that pass the expense filter, with signed amounts and
        ' indented five spaces. Then a TOTAL EFECTIVO row counting detail lines with id_tipmov=1
        ' or id_medio=1, and finally the other grupo 0 methods. UNION drops identical rows, and
        ' the outer select has no ORDER BY.
        cTitle = "select descripcion,Op, ifnull(Total,0) Total from (" &
        "Select Concat(Space(0), Descripcion) Descripcion,COUNT(m.id) OP,sum(monto) Total From tbl_cajad d inner Join tbl_metodos m on d.id_medio=m.id " &
        "Where d.id = " & id & " And grupo = 0 And id_medio = 1 Group By m.descripcion " &
        " union " &
        "Select Concat(Space(5), Descripcion) Descripcion,COUNT(m.id) OP,sum(" & cMontoSigno & ") Total From tbl_cajad d inner Join tbl_metodos m On d.id_medio=m.id " &
        "Where d.id = " & id & " and " & isEgreso & " And grupo = 1 Group By m.descripcion" &
        " union Select 'TOTAL EFECTIVO' Descripcion,count(d.id) OP, ifnull(sum(d.Monto),0) Total From tbl_cajad d Where d.id = " & id & " And (d.id_tipmov = 1 Or d.id_medio = 1) " &
        " union " &
        " Select  Concat(Space(0), Descripcion) Descripcion,COUNT(m.id) OP,sum(monto) Total From tbl_cajad d inner Join tbl_metodos m on d.id_medio=m.id " &
        "Where d.id = " & id & " And grupo = 0 And id_medio > 1 Group By m.descripcion) t "
        ds2 = CargaDS(cTitle)

        If ds2.Tables(0).Rows.Count > 0 Then
            For Each Row As Object In ds2.Tables(0).Rows
                Dim pOp As New PdfPCell(New Phrase(Row("OP").ToString, Font6))
                pOp.BorderWidth = pSpace
                Dim phDesc = New Phrase
                phDesc.Add(New Chunk(Row("DESCRIPCION").ToString, Font6))

                Dim cellp5 = New PdfPCell(phDesc)
                cellp5.BorderWidth = pSpace

                ' Total is never null here because of the outer ifnull. A negative value, for
                ' example -35.00 from a signed expense, is drawn in red.
                Dim cellpTot = New PdfPCell(New Phrase(Format(CDbl(Row("Total")), "###,##0.00"), IIf(Row("Total") < 0, Font6Neg, Font6)))
                cellpTot.BorderWidth = pSpace
                cellpTot.HorizontalAlignment = 2

                tbl3.AddCell(pOp)
                tbl3.AddCell(cellp5)
                tbl3.AddCell(cellpTot)
            Next
            If Not pTitle Then
                ' After the method rows come the session's own stored total, the average ticket,
                ' and the week and month accumulations computed above.
                Dim cellnotifica = New PdfPCell(New Phrase("TOTAL CIERRE CAJA DE TURNO [" & id & "]", Font8))
                cellnotifica.BorderWidth = pSpace
                cellnotifica.BackgroundColor = BaseColor.WHITE
                cellnotifica.Colspan = 2

                ' Wrapping the subquery in ifnull returns 0 instead of no row when the id does not
                ' exist.
                Dim totcaja As Double = BuscarDato("select ifnull((select total from tbl_cajah d where d.id=" & id & "),0) Total", 0)
                Dim cellvaltotcaja = New PdfPCell(New Phrase(Format(totcaja, "###,##0.00"), Font8))
                cellvaltotcaja.BorderWidth = pSpace
                cellvaltotcaja.HorizontalAlignment = 2
                cellvaltotcaja.BackgroundColor = BaseColor.WHITE

                tbl3.AddCell(cellnotifica)
                tbl3.AddCell(cellvaltotcaja)

                Dim cellnotifta = New PdfPCell(New Phrase("TICKET PROMEDIO (Sum(VV)/Num.Doc.)", Font8))
                cellnotifta.BorderWidth = pSpace
                cellnotifta.BackgroundColor = BaseColor.WHITE
                cellnotifta.Colspan = 2

                ' Average ticket: the rounded sum of line subtotals with venta>0, excluding two
                ' listed article ids, divided by the number of sale headers in the session. For
                ' example, 1,250.00 over 8 documents gives 156.25. With no headers the division
                ' yields NULL in MySQL, and ifnull turns it into 0.
                cTitle2 = "SELECT " &
                "ifnull((select round((SubTotal/Cantidad),2) TickProm from" &
                "(select ifnull((select count(id_caja) from tbl_ventah h where h.id_caja=" & id & " ),0) Cantidad,round(sum(d.subTotal),2) Subtotal " &
                "from (tbl_ventad d inner join tbl_ventah h on d.id_terminal=h.id_terminal and d.id_venta=h.id_venta)where " &
                "id_caja=" & id & " and d.venta>0 and id_articulo not in('000000A','6190000001')) t),0) tickprom"
                Dim ValNotifta As Double = BuscarDato(cTitle2, 0)

                Dim cellValnotifta = New PdfPCell(New Phrase(Format(ValNotifta, "###,##0.00"), Font8))
                cellValnotifta.BorderWidth = pSpace
                cellValnotifta.BackgroundColor = BaseColor.WHITE
                cellValnotifta.HorizontalAlignment = 2

                tbl3.AddCell(cellnotifta)
                tbl3.AddCell(cellValnotifta)
                tbl3.AddCell(Cellsem)
                tbl3.AddCell(CellTotSem)
                tbl3.AddCell(Cellacu)
                tbl3.AddCell(CellTotAcu)
            Else

                Dim Cellsin = New PdfPCell(New Phrase("**** NO HUBO MOVIMIENTOS DE CAJA ****", Font8))
                Cellsin.BorderWidth = 0
                Cellsin.Colspan = 3
                tbl3.AddCell(Cellsin)
                tbl3.AddCell(Cellsem)
                tbl3.AddCell(CellTotSem)
                tbl3.AddCell(Cellacu)
                tbl3.AddCell(CellTotAcu)
            End If
        End If
        ds2.Dispose()
        Doc.Add(tbl3)

        Dim pdoc As New Paragraph(" ")
        Doc.Add(pdoc)
        'aqui se hace el resumen del mes sumarizando todos los pago x codigo
        Dim tbl4 As New PdfPTable(2)
        ' Monthly summary table: description and amount, at half page width.
        tbl4.WidthPercentage = 50

        Dim CellWidths4(1) As Single
        CellWidths4(0) = 50
        CellWidths4(1) = 20
        tbl4.SetWidths(CellWidths4)

        Dim cellt6 = New PdfPCell(New Phrase("RESUMEN DE MOVIMIENTO DE CAJA DEL MES", Font8))
        cellt6.BorderWidth = pSpace
        cellt6.HorizontalAlignment = 1
        cellt6.BackgroundColor = BaseColor.ORANGE
        cellt6.Colspan = 3

        tbl4.AddCell(cellt6)

        Dim cResumen As String, pTotE As Double
        cResumen = ""

        ' pTotE is the month's expense total. It combines grupo 1 detail lines of sessions with id
        ' up to this one, minus what ExcluirEntregas filters out, with all petty-cash lines of the
        ' same month. UNION removes rows identical in date, group, reference and amount, so such
        ' duplicates are counted once.
        cTitle = "SELECT ifnull(SUM(tOTAL),0) FROM (select Fecha, m.descripcion Grupo, referencia, monto Total from" &
            " ((tbl_cajad d inner join tbl_metodos m on d.id_medio=m.id)" &
            " INNER JOIN tbl_cajah c on d.id=c.id)" &
            " where year(c.fecha)=year('" & Format([cDate], "yyyy-MM-dd") & "')" &
            " and month(c.fecha)=month('" & Format([cDate], "yyyy-MM-dd") & "') and c.id<=" & id & " and grupo=1" & ExcluirEntregas("m")
        cTitle += " Union "
        cTitle += "SELECT Fecha, Proveedor Grupo, Descripcion Referencia, Monto Total FROM" &
            " (tbl_cajachicah h INNER JOIN tbl_cajachicad d ON h.id=d.id)" &
            " WHERE year(fecha)=year('" & Format([cDate], "yyyy-MM-dd") & "') " &
            " AND MONTH(fecha)=month('" & Format([cDate], "yyyy-MM-dd") & "') order by fecha, referencia) t"

        pTotE = BuscarDato(cTitle, 0)

        ' Same spliced-SQL helpers as above, this time for alias c, used to split the month's
        ' movements into income and expense.
        Dim cMontoSigno2 As String = MontoConSigno("Monto", "c")
        Dim isIngreso As String = EsIngreso("c")
        Dim isEgreso2 As String = EsEgreso("c")

        ' Five parts per month: income by method, expense by method, TOTAL INGRESOS, TOTAL GASTOS
        ' (expense movements plus pTotE) and SALDO (all signed movements minus pTotE). These parts
        ' do not limit the session id, unlike the detail half of pTotE.
        cResumen += "SELECT c.descripcion Descripcion, SUM(" & cMontoSigno2 & ") Monto FROM" &
           " ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id)" &
           " INNER JOIN tbl_metodos c ON id_medio=c.id) WHERE YEAR(fecha)=YEAR('" & Format([cDate], "yyyy-MM-dd") & "')" &
           " AND MONTH(fecha)=MONTH('" & Format([cDate], "yyyy-MM-dd") & "') and " & isIngreso & " GROUP BY c.id, c.descripcion"
        cResumen += " UNION "

        cResumen += "SELECT c.descripcion Descripcion, SUM(" & cMontoSigno2 & ") Monto FROM" &
           " ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id)" &
           " INNER JOIN tbl_metodos c ON id_medio=c.id) WHERE YEAR(fecha)=YEAR('" & Format([cDate], "yyyy-MM-dd") & "')" &
           " AND MONTH(fecha)=MONTH('" & Format([cDate], "yyyy-MM-dd") & "') and " & isEgreso2 & " GROUP BY c.id, c.descripcion"
        cResumen += " UNION "

        cResumen += "SELECT 'TOTAL INGRESOS' Descripcion, SUM(" & cMontoSigno2 & ") Monto FROM" &
           " ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id)" &
           " INNER JOIN tbl_metodos c ON id_medio=c.id) WHERE YEAR(fecha)=YEAR('" & Format([cDate], "yyyy-MM-dd") & "')" &
           " AND MONTH(fecha)=MONTH('" & Format([cDate], "yyyy-MM-dd") & "') and " & isIngreso
        cResumen += " UNION "

        ' pTotE is written with the invariant culture so the SQL always gets a dot decimal. For
        ' example, 1234.5 becomes "1234.5" and not "1234,5", which the query would read as two
        ' values.
        cResumen += "SELECT 'TOTAL GASTOS' Descripcion, ifnull(SUM(" & cMontoSigno2 & "),0) + " & pTotE.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Monto FROM" &
           " ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id)" &
           " INNER JOIN tbl_metodos c ON id_medio=c.id) WHERE YEAR(fecha)=YEAR('" & Format([cDate], "yyyy-MM-dd") & "')" &
           " AND MONTH(fecha)=MONTH('" & Format([cDate], "yyyy-MM-dd") & "') and " & isEgreso2
        cResumen += " UNION "
        ' SALDO applies no income or expense filter, so it nets every movement of the month before
        ' subtracting the petty-cash and expense total.
        cResumen += "SELECT 'SALDO' Descripcion, SUM(" & cMontoSigno2 & ") -  " & pTotE.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Monto FROM" &
           " ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id)" &
           " INNER JOIN tbl_metodos c ON id_medio=c.id) WHERE YEAR(fecha)=YEAR('" & Format([cDate], "yyyy-MM-dd") & "')" &
           " AND MONTH(fecha)=MONTH('" & Format([cDate], "yyyy-MM-dd") & "')"

        Dim ds12 As New DataSet
        ds12 = CargaDS(cResumen)
        If ds12.Tables(0).Rows.Count > 0 Then
            Dim cellTit1 = New PdfPCell(New Phrase("DESCRIPCION", Font8))
            cellTit1.BorderWidth = pSpace
            cellTit1.BackgroundColor = BaseColor.LightGray

            Dim cellTit2 = New PdfPCell(New Phrase("MONTO", Font8))
            cellTit2.BorderWidth = pSpace
            cellTit2.BackgroundColor = BaseColor.LightGray

            tbl4.AddCell(cellTit1)
            tbl4.AddCell(cellTit2)

            Dim nArray As Integer = -1
            For Each Row As Object In ds12.Tables(0).Rows
                nArray += 1
                Dim cellp8 As PdfPCell = Nothing
                cellp8 = New PdfPCell(New Phrase(Row("DESCRIPCION"), Font6))
                cellp8.BorderWidth = pSpace

                Dim cellp9 = New PdfPCell(New Phrase(Format(CDbl(Row("Monto")), "###,##0.00"), Font6))
                cellp9.HorizontalAlignment = 2
                cellp9.BorderWidth = pSpace

                tbl4.AddCell(cellp8)
                tbl4.AddCell(cellp9)

            Next

        Else
            ' Shown instead of rows when the summary query returns nothing.
            Dim Cellsin = New PdfPCell(New Phrase("**** SIN RESUMEN DE MES ****", Font8))
            Cellsin.BorderWidth = 0
            Cellsin.Colspan = 2
            tbl4.AddCell(Cellsin)
        End If
        ds12.Dispose()
        Doc.Add(tbl4)
        Doc.Add(pdoc)

        'Detallar gastos
        Dim tbl7 As New PdfPTable(4)
        tbl7.WidthPercentage = 50

        Dim CellWidths7(3) As Single
        CellWidths7(0) = 50
        CellWidths7(1) = 80
        CellWidths7(2) = 110
        CellWidths7(3) = 40

        tbl7.SetWidths(CellWidths7)

        Dim cellt7 = New PdfPCell(New Phrase("DETALLE DE GASTOS", Font8))
        cellt7.BorderWidth = pSpace
        cellt7.HorizontalAlignment = 1
        cellt7.BackgroundColor = BaseColor.RED
        cellt7.Colspan = 4

        tbl7.AddCell(cellt7)

        Dim cellTitu21 = New PdfPCell(New Phrase("Fecha", Font8))
        cellTitu21.BorderWidth = pSpace
        cellTitu21.HorizontalAlignment = 1
        cellTitu21.BackgroundColor = BaseColor.LightGray

        Dim cellTitu22 = New PdfPCell(New Phrase("Tipo de Gasto", Font8))
        cellTitu22.BorderWidth = pSpace
        cellTitu22.HorizontalAlignment = 1
        cellTitu22.BackgroundColor = BaseColor.LightGray

        Dim cellTitu23 = New PdfPCell(New Phrase("Descripcion", Font8))
        cellTitu23.BorderWidth = pSpace
        cellTitu23.BackgroundColor = BaseColor.LightGray

        Dim cellTitu24 = New PdfPCell(New Phrase("Monto", Font8))
        cellTitu24.HorizontalAlignment = 2
        cellTitu24.BackgroundColor = BaseColor.LightGray
        cellTitu24.BorderWidth = pSpace

        tbl7.AddCell(cellTitu21)
        tbl7.AddCell(cellTitu22)
        tbl7.AddCell(cellTitu23)
        tbl7.AddCell(cellTitu24)

        Dim ds7 As New DataSet
        ' In MySQL the trailing ORDER BY applies to the whole union result, so rows from both
        ' sources are interleaved by date and then reference.
        cTitle = "select Fecha, m.descripcion Grupo, referencia, monto Total from" &
                " ((tbl_cajad d inner join tbl_metodos m on d.id_medio=m.id)" &
                " INNER JOIN tbl_cajah c on d.id=c.id)" &
                " where year(c.fecha)=year('" & Format([cDate], "yyyy-MM-dd") & "')" &
                " and month(c.fecha)=month('" & Format([cDate], "yyyy-MM-dd") & "') and c.id<=" & id & " and grupo=1" & ExcluirEntregas("m")
        cTitle += " Union "
        cTitle += "SELECT Fecha, Proveedor Grupo, Descripcion Referencia, Monto Total FROM" &
            " (tbl_cajachicah h INNER JOIN tbl_cajachicad d ON h.id=d.id)" &
            " WHERE year(fecha)=year('" & Format([cDate], "yyyy-MM-dd") & "') " &
            " AND MONTH(fecha)=month('" & Format([cDate], "yyyy-MM-dd") & "') order by fecha, referencia "
        ds7 = CargaDS(cTitle)

        For Each Row As Object In ds7.Tables(0).Rows
            ' Dates are printed as dd/MM/yyyy after converting the value's text form back to a
            ' date.
            Dim cellp1 = New PdfPCell(New Phrase(Format(CDate(Row(0).ToString), "dd/MM/yyyy"), Font6))
            cellp1.BorderWidth = pSpace
            cellp1.BackgroundColor = BaseColor.WHITE

            Dim cellp2 = New PdfPCell(New Phrase(Row(1).ToString, Font6))
            cellp2.BorderWidth = pSpace
            cellp2.BackgroundColor = BaseColor.WHITE

            Dim cellp3 = New PdfPCell(New Phrase(Row(2).ToString, Font6))
            cellp3.BorderWidth = pSpace
            cellp3.BackgroundColor = BaseColor.WHITE

            Dim cellp4 = New PdfPCell(New Phrase(Format(CDbl(Row(3)), "###,##0.00"), Font6))
            cellp4.BorderWidth = pSpace
            cellp4.HorizontalAlignment = 2
            cellp4.BackgroundColor = BaseColor.WHITE

            tbl7.AddCell(cellp1)
            tbl7.AddCell(cellp2)
            tbl7.AddCell(cellp3)
            tbl7.AddCell(cellp4)
        Next

        Dim cellTitu41 = New PdfPCell(New Phrase("TOTAL DE EGRESOS ACUMULADOS", Font8))
        cellTitu41.BorderWidth = pSpace
        cellTitu41.Colspan = 3
        cellTitu41.HorizontalAlignment = 2
        cellTitu41.BackgroundColor = BaseColor.WHITE

        ' This recomputes pTotE with the same sources as the listing. It stays the sum of exactly
        ' the rows just printed, even though the variable was reused earlier.
        cTitle = "SELECT ifnull(SUM(tOTAL),0) FROM (select Fecha, m.descripcion Grupo, referencia, monto Total from" &
            " ((tbl_cajad d inner join tbl_metodos m on d.id_medio=m.id)" &
            " INNER JOIN tbl_cajah c on d.id=c.id)" &
            " where year(c.fecha)=year('" & Format([cDate], "yyyy-MM-dd") & "')" &
            " and month(c.fecha)=month('" & Format([cDate], "yyyy-MM-dd") & "') and c.id<=" & id & " and grupo=1" & ExcluirEntregas("m")
        cTitle += " Union "
        cTitle += "SELECT Fecha, Proveedor Grupo, Descripcion Referencia, Monto Total FROM" &
            " (tbl_cajachicah h INNER JOIN tbl_cajachicad d ON h.id=d.id)" &
            " WHERE year(fecha)=year('" & Format([cDate], "yyyy-MM-dd") & "') " &
            " AND MONTH(fecha)=month('" & Format([cDate], "yyyy-MM-dd") & "') order by fecha, referencia) t"

        pTotE = BuscarDato(cTitle, 0)
        Dim cellTitu42 = New PdfPCell(New Phrase(Format(pTotE, "###,##0.00"), Font8))
        cellTitu42.BorderWidth = pSpace
        cellTitu42.HorizontalAlignment = 2
        cellTitu42.BackgroundColor = BaseColor.WHITE

        tbl7.AddCell(cellTitu41)
        tbl7.AddCell(cellTitu42)

        ds2.Dispose()
        Doc.Add(tbl7)
        Doc.Add(pdoc)
        'fin del detalle de gastos

        'Aqui el resumen y el grafico
        Dim tbl8 As New PdfPTable(2)
        tbl8.WidthPercentage = 100

        Dim CellWidths8(1) As Single
        CellWidths8(0) = 100
        CellWidths8(1) = 100
        tbl8.SetWidths(CellWidths8)

        Dim ds16 As New DataSet
        ' Used only as a test for any sales in the six months before the session date with session
        ' id up to this one. The rows, one per year, are not read.
        ds16 = CargaDS("select Ejercicio from (SELECT year(fechahora) Ejercicio," &
                       " Ucase(Left(monthname(fechahora),3)) Mes, Venta FROM Tbl_ventah" &
                       " where id_caja<=" & id & " and cast(fechahora as date) >=" &
                       " DATE_ADD('" & Format([cDate], "yyyy-MM-dd") & "', INTERVAL -6 month)) t" &
                       " group by Ejercicio")
        If ds16.Tables(0).Rows.Count > 0 Then
            Ch.Legends.Clear()
            Ch.Series.Clear()
            Ch.Titles.Clear()
            Ch.Titles.Add("COMPARATIVO").Text = "COMPORTAMIENTO DE LAS VENTAS EN LOS ULTIMOS 6 MESES"
            Ch.Titles(0).Alignment = System.Drawing.ContentAlignment.TopCenter
            Ch.ChartAreas(0).AxisY.LabelStyle.Enabled = True
            Ch.ChartAreas(0).AxisX.LabelStyle.Enabled = True
            Ch.ChartAreas(0).AxisX.LabelStyle.Font = New Drawing.Font("Verdana", 10)
            Ch.ChartAreas(0).AxisY.LabelStyle.Font = New Drawing.Font("Verdana", 10)
            Ch.Series.Add("Vta. Bruta")
            Ch.Series("Vta. Bruta").Font = New Drawing.Font("Times", 10)
            Ch.Legends.Add("Vta. Bruta")
            Ch.Legends(0).Docking = DataVisualization.Charting.Docking.Top
            Ch.Legends(0).Alignment = Drawing.StringAlignment.Center
            Ch.Series("Vta. Bruta").BorderWidth = 2
            Ch.Series("Vta. Bruta").Color = Color.Green

            Dim dsGraf As New DataSet

            ' Side effect: every order with total 0 and estado at most 2 is set to estado 99
            ' whenever this chart section runs.
            UpdateRegistrosS("update tbl_pedidoh set estado=99 where total=0 and estado<=2")
            ' tbl_tempbr is a shared scratch table, emptied and refilled on each run, so its
            ' content always belongs to the most recent report built.
            UpdateRegistrosS("truncate tbl_tempbr")
            'Aqui se alimenta la tabla temporal para graficar el mes actual y los 6 meses anteriores
            UpdateRegistrosS("insert into tbl_tempbr select 'VBruta' Tipo ,  Ejercicio,concat(Ejercicio,' ', Mes) Periodo,Sum(Venta) venta, MesNum from (SELECT year(fechahora) Ejercicio, Ucase(Left(monthname(fechahora),3)) Mes, Venta, concat(year(fechahora),'-',lpad(Month(FechaHora),2,'0')) MesNum FROM Tbl_ventah" &
                              " where id_cliente not in(select ruc from tbl_clientes where id_condpago>1) and " &
                              " id_caja<=" & id & " and cast(fechahora as date) >=" &
                              " DATE_ADD('" & Format([cDate], "yyyy-MM-dd") & "', INTERVAL -6 Month)) t" &
                              " group by Ejercicio ,MesNum")
            ' Expense series: detail lines whose method has comporta=-1 over six months, plus
            ' petty-cash lines of the session's month only. UNION ALL keeps duplicate amounts.
            UpdateRegistrosS("insert into tbl_tempbr select  'Gastos' Tipo , Ejercicio,concat(Ejercicio,' ', Mes) Periodo,Sum(Venta) venta, MesNum from (SELECT year(Fecha) Ejercicio, Ucase(Left(monthname(Fecha),3)) Mes, monto Venta, concat(year(Fecha),'-',lpad(Month(Fecha),2,'0')) MesNum FROM ((tbl_cajah c inner join tbl_cajad d on c.id=d.id) inner join tbl_metodos m on d.id_medio=m.id) where  comporta=-1 and c.id<=" & id &
                             " and cast(Fecha as date) >=" &
                             " DATE_ADD('" & Format([cDate], "yyyy-MM-dd") & "', INTERVAL -6 Month)" &
                             " union all SELECT year(Fecha) Ejercicio, Ucase(Left(monthname(Fecha),3)) Mes, monto Venta, concat(year(Fecha),'-',lpad(Month(Fecha),2,'0')) MesNum FROM (tbl_cajachicah h INNER JOIN tbl_cajachicad d ON h.id=d.id)" &
                             " WHERE year(fecha)=year('" & Format([cDate], "yyyy-MM-dd") & "')" &
                             "  AND MONTH(fecha)=month('" & Format([cDate], "yyyy-MM-dd") & "')) t" &
                             " group by Ejercicio ,MesNum")

            ' Net series: the sum of tbl_cajah.Total per month for sessions up to this id within
            ' the six-month window.
            UpdateRegistrosS("insert into tbl_tempbr select 'VNeta' Tipo ,  Ejercicio,concat(Ejercicio,' ', Mes) Periodo,Sum(Venta) venta, MesNum from (SELECT year(Fecha) Ejercicio, Ucase(Left(monthname(Fecha),3)) Mes, Total Venta, concat(year(Fecha),'-',lpad(Month(Fecha),2,'0')) MesNum FROM tbl_cajah" &
                             " where  id<=" & id & " and cast(Fecha as date) >=" &
                             " DATE_ADD('" & Format([cDate], "yyyy-MM-dd") & "', INTERVAL -6 Month)) t" &
                             " group by Ejercicio ,MesNum")
            ' Fills gaps so the three series share the same months. A month present only in VNeta
            ' first gets a zero VBruta row, and then a zero Gastos row, because the second insert
            ' reads the VBruta rows just added. Swapping the two inserts would leave such months
            ' without Gastos.
            UpdateRegistrosS("insert into tbl_tempbr  Select 'VBruta' Tipo,Ejercicio,Periodo,0,MesNum from tbl_tempbr where tipo='VNeta' and mesnum not in(select mesnum from tbl_tempbr where tipo='VBruta')")
            UpdateRegistrosS("insert into tbl_tempbr  Select 'Gastos' Tipo,Ejercicio,Periodo,0,MesNum from tbl_tempbr where tipo='VBruta' and mesnum not in(select mesnum from tbl_tempbr where tipo='Gastos')")
            'Grafico 1

            dsGraf = CargaDS("select * from tbl_tempbr where tipo='VBruta' order by MesNum")
            If dsGraf.Tables(0).Rows.Count > 0 Then
                For Each row As Object In dsGraf.Tables(0).Rows
                    ' Each point's label is the year followed by the upper-cased first three
                    ' letters of the database's month name. Rows come sorted by the "yyyy-MM" key,
                    ' so points run in calendar order.
                    Ch.Series("Vta. Bruta").Points.AddXY(row("Periodo"), {row("Venta")})
                Next
            End If
            dsGraf.Dispose()

            Ch.Series.Add("Gastos")
            Ch.Series("Gastos").Font = New Drawing.Font("Times", 10)
            Ch.Legends.Add("Gastos")
            Ch.Series("Gastos").BorderWidth = 2
            Ch.Series("Gastos").Color = Color.Red

            dsGraf = CargaDS("select * from tbl_tempbr where tipo='Gastos' Order By MesNum")
            If dsGraf.Tables(0).Rows.Count > 0 Then
                For Each row As Object In dsGraf.Tables(0).Rows
                    Ch.Series("Gastos").Points.AddXY(row("Periodo"), {row("Venta")})
                Next
            End If
            dsGraf.Dispose()

            Ch.Series.Add("Vta. Neta")
            Ch.Series("Vta. Neta").Font = New Drawing.Font("Times", 5)
            Ch.Legends.Add("Vta. Neta")
            Ch.Series("Vta. Neta").IsVisibleInLegend = True
            Ch.Series("Vta. Neta").BorderWidth = 2

            dsGraf = CargaDS("select * from tbl_tempbr where tipo='VNeta' Order By MesNum")
            If dsGraf.Tables(0).Rows.Count > 0 Then
                For Each row As Object In dsGraf.Tables(0).Rows
                    Ch.Series("Vta. Neta").Points.AddXY(row("Periodo"), {row("Venta")})
                Next
            End If
            dsGraf.Dispose()
        End If
        ds16.Dispose()

        Doc.Add(pdoc)

        ' The image goes to a fixed file in the application folder and is overwritten each run. It
        ' is saved even when the chart section above was skipped, in which case the saved image
        ' reflects whatever chart state existed before.
        Dim cImgpath = My.Application.Info.DirectoryPath & "\mensual.png"
        Ch.SaveImage(cImgpath, DataVisualization.Charting.ChartImageFormat.Png)

        Dim Img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(cImgpath)
        ' Scales width to 60% and height to 30% of the original image size.
        Img.ScalePercent(60, 30)
        Dim cell As PdfPCell = New PdfPCell(Img)
        cell.HorizontalAlignment = 1
        cell.Border = 0
        cell.Colspan = 2
        cell.Rowspan = 5

        tbl8.AddCell(cell)

        Doc.Add(tbl8)
        Doc.Add(pdoc)

        'Para el comprobante de balance
        Dim tbl20 As New PdfPTable(4)
        tbl20.WidthPercentage = 50

        Dim CellWidths20(3) As Single
        CellWidths20(0) = 100
        CellWidths20(1) = 75
        CellWidths20(2) = 50
        CellWidths20(3) = 50
        tbl20.SetWidths(CellWidths20)

        cellt6 = New PdfPCell(New Phrase("RESUMEN DE DOCUMENTOS EMITIDOS", Font8))
        cellt6.BorderWidth = pSpace
        cellt6.HorizontalAlignment = 1
        cellt6.BackgroundColor = BaseColor.BLUE
        cellt6.Colspan = 4

        tbl20.AddCell(cellt6)

        Dim ds20 As New DataSet
        ' One row per document type and annulled/active state. Type '03' is labelled as boletas
        ' and everything else as facturas, and estado 99 as annulled.
        cTitle = "select case when tipdoc='03' then 'BOLETAS DE VENTA' ELSE 'FACTURAS' END TIPO," &
            "case when estado=99 then 'ANULADO' ELSE 'ACTIVO' END ESTADO, count(tipdoc) Op, SUM(VENTA) Total" &
                    " from tbl_ventah where id_caja=" & id & " group by tipdoc,case when estado=99 then 99" &
                    " ELSE 1 end ORDER BY TIPDOC"
        ds20 = CargaDS(cTitle)
        If ds20.Tables(0).Rows.Count > 0 Then
            Dim cellTit1 = New PdfPCell(New Phrase("Tipo de Documento", Font8))
            cellTit1.BorderWidth = pSpace
            cellTit1.BackgroundColor = BaseColor.LightGray

            Dim cellTit2 = New PdfPCell(New Phrase("Estado", Font8))
            cellTit2.BorderWidth = pSpace
            cellTit2.BackgroundColor = BaseColor.LightGray

            Dim cellTit3 = New PdfPCell(New Phrase("Cant. Op.", Font8))
            cellTit3.BackgroundColor = BaseColor.LightGray
            cellTit3.BorderWidth = pSpace

            Dim cellTit4 = New PdfPCell(New Phrase("Total", Font8))
            cellTit4.BackgroundColor = BaseColor.LightGray
            cellTit4.HorizontalAlignment = 2
            cellTit4.BorderWidth = pSpace

            tbl20.AddCell(cellTit1)
            tbl20.AddCell(cellTit2)
            tbl20.AddCell(cellTit3)
            tbl20.AddCell(cellTit4)

            For Each Row As Object In ds20.Tables(0).Rows

                Dim cellp1 = New PdfPCell(New Phrase(Row("tipo").ToString, Font6))
                cellp1.BorderWidth = pSpace

                Dim cellp2 = New PdfPCell(New Phrase(Row("Estado").ToString, Font6))
                cellp2.BorderWidth = pSpace

                Dim cellp3 = New PdfPCell(New Phrase(Row("Op").ToString, Font6))
                cellp3.BorderWidth = pSpace

                ' The pattern keeps at least two integer digits, so 5 prints as "05.00".
                Dim cellp4 = New PdfPCell(New Phrase(Format(Row("total"), "##,#00.00"), Font6))
                cellp4.BorderWidth = pSpace
                cellp4.HorizontalAlignment = 2

                tbl20.AddCell(cellp1)
                tbl20.AddCell(cellp2)
                tbl20.AddCell(cellp3)
                tbl20.AddCell(cellp4)

            Next
            ' The gross sales total adds every header of the session, annulled ones included,
            ' unlike the per-document detail further down.
            Dim pVenta As String = Format(CDbl(BuscarDato("select ifnull((select SUM(VENTA) Total from tbl_ventah where id_caja=" & id & "),0)", 0)), "##,##0.00")
            Dim cellp5 = New PdfPCell(New Phrase("TOTAL VENTA BRUTA", Font8))
            cellp5.BorderWidth = pSpace
            cellp5.Colspan = 3
            cellp5.BackgroundColor = BaseColor.WHITE

            Dim cellp6 = New PdfPCell(New Phrase(Format(CDbl(pVenta), "###,##0.00"), Font8))
            cellp6.BorderWidth = pSpace
            cellp6.HorizontalAlignment = 2
            cellp6.BackgroundColor = BaseColor.WHITE

            tbl20.AddCell(cellp5)
            tbl20.AddCell(cellp6)
        Else
            Dim Cellsin = New PdfPCell(New Phrase("**** NO HAY DOCUMENTOS EMITIDOS ****", Font8))
            Cellsin.BorderWidth = 0
            Cellsin.Colspan = 4
            tbl20.AddCell(Cellsin)
        End If
        ds20.Dispose()
        Doc.Add(tbl20)
        Doc.Add(pdoc)

        'Aqui los anulados
        Dim tbl30 As New PdfPTable(3)
        tbl30.WidthPercentage = 50

        Dim CellWidths30(2) As Single
        CellWidths30(0) = 50
        CellWidths30(1) = 50
        CellWidths30(2) = 50

        tbl30.SetWidths(CellWidths30)

        cellt6 = New PdfPCell(New Phrase("DOCUMENTOS ANULADOS", Font8))
        cellt6.BorderWidth = pSpace
        cellt6.HorizontalAlignment = 1
        cellt6.BackgroundColor = BaseColor.ORANGE
        cellt6.Colspan = 3

        tbl30.AddCell(cellt6)

        Dim ds40 As New DataSet
        ' Annulled documents of the session. The number is built as a three-digit terminal and a
        ' six-digit sequence, so terminal 5 and sale 123 give "005-000123".
        cTitle = "select cast(Fechahora as date) Fecha,case when tipdoc='01' then 'FACTURA' ELSE 'BOLETA DE VENTA' END TIPO, concat(lpad(id_terminal,3,'0'),'-',lpad(id_venta,6,'0') )Doc, Cliente, Comentarios from tbl_ventah where estado=99 AND id_caja=" & id & ""
        ds40 = CargaDS(cTitle)
        If ds40.Tables(0).Rows.Count > 0 Then
            Dim cellTit1 = New PdfPCell(New Phrase("FECHA", Font8))
            cellTit1.BorderWidth = pSpace
            cellTit1.BackgroundColor = BaseColor.LightGray

            Dim cellTit2 = New PdfPCell(New Phrase("TIPO", Font8))
            cellTit2.BorderWidth = pSpace
            cellTit2.BackgroundColor = BaseColor.LightGray

            Dim cellTit3 = New PdfPCell(New Phrase("DOCUMENTO", Font8))
            cellTit3.BackgroundColor = BaseColor.LightGray
            cellTit3.BorderWidth = pSpace

            tbl30.AddCell(cellTit1)
            tbl30.AddCell(cellTit2)
            tbl30.AddCell(cellTit3)

            For Each Row As Object In ds40.Tables(0).Rows

                Dim cellp1 = New PdfPCell(New Phrase(Format(Row("fecha"), "dd/MM/yyyy"), Font6))
                cellp1.BorderWidth = pSpace

                Dim cellp2 = New PdfPCell(New Phrase(Row("tipo").ToString, Font6))
                cellp2.BorderWidth = pSpace

                Dim cellp3 = New PdfPCell(New Phrase(Row("doc").ToString, Font6))
                cellp3.BorderWidth = pSpace

                tbl30.AddCell(cellp1)
                tbl30.AddCell(cellp2)
                tbl30.AddCell(cellp3)

            Next

        Else
            Dim Cellsin = New PdfPCell(New Phrase("**** NO HAY DOCUMENTOS ANULADOS ****", Font8))
            Cellsin.BorderWidth = 0
            Cellsin.Colspan = 3
            tbl30.AddCell(Cellsin)
        End If
        ds40.Dispose()

        Doc.Add(tbl30)
        Doc.Add(pdoc)

        'pedidos pendientes
        If ModoTrabajo = 1 Then
            ' Pending orders for Lblterminal up to the session date. ModoTrabajo 1 keeps estado up
            ' to 1; other modes keep up to 2. Anticipo adds the order's payments on account and
            ' Saldo subtracts them, so a 300.00 order with 120.00 paid shows 180.00.
            cTitle = "select id_terminal,Id_venta,cliente,cast(fechahora as date) Fecha,Venta, ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0) Anticipo, (Venta-ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0)) Saldo from tbl_pedidoh p where id_terminal=" & Lblterminal & " and cast(fechahora as date)<='" & Format([cDate], "yyyy-MM-dd") & "' and estado<=1"
        Else
            cTitle = "select id_terminal,Id_venta,cliente,cast(fechahora as date) Fecha,Venta, ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0) Anticipo, (Venta-ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0)) Saldo from tbl_pedidoh p where id_terminal=" & Lblterminal & " and cast(fechahora as date)<='" & Format([cDate], "yyyy-MM-dd") & "' and estado<=2"
        End If

        Dim Ds17 As New DataSet
        Dim tbl10 As New PdfPTable(6)
        tbl10.WidthPercentage = 100

        Dim CellWidths10(5) As Single
        CellWidths10(0) = 20
        CellWidths10(1) = 20
        CellWidths10(2) = 100
        CellWidths10(3) = 20
        CellWidths10(4) = 20
        CellWidths10(5) = 20

        tbl10.SetWidths(CellWidths10)

        cellt6 = New PdfPCell(New Phrase("INFORME DE PEDIDOS PENDIENTES DE FACTURAR", Font8))
        cellt6.BorderWidth = pSpace
        cellt6.HorizontalAlignment = 1
        cellt6.BackgroundColor = BaseColor.CYAN
        cellt6.Colspan = 6

        tbl10.AddCell(cellt6)

        Ds17 = CargaDS(cTitle)
        If Ds17.Tables(0).Rows.Count > 0 Then
            Dim cellTit1 = New PdfPCell(New Phrase("Fecha", Font8))
            cellTit1.BorderWidth = pSpace
            cellTit1.HorizontalAlignment = 1
            cellTit1.BackgroundColor = BaseColor.LightGray

            Dim cellTit2 = New PdfPCell(New Phrase("Pedido", Font8))
            cellTit2.BorderWidth = pSpace
            cellTit2.HorizontalAlignment = 1
            cellTit2.BackgroundColor = BaseColor.LightGray

            Dim cellTit3 = New PdfPCell(New Phrase("Cliente", Font8))
            cellTit3.BorderWidth = pSpace
            cellTit3.HorizontalAlignment = 1
            cellTit3.BackgroundColor = BaseColor.LightGray

            Dim cellTit4 = New PdfPCell(New Phrase("Total", Font8))
            cellTit4.BorderWidth = pSpace
            cellTit4.HorizontalAlignment = 2
            cellTit4.BackgroundColor = BaseColor.LightGray

            Dim cellTit5 = New PdfPCell(New Phrase("Anticipo", Font8))
            cellTit5.BorderWidth = pSpace
            cellTit5.HorizontalAlignment = 2
            cellTit5.BackgroundColor = BaseColor.LightGray

            Dim cellTit6 = New PdfPCell(New Phrase("Saldo", Font8))
            cellTit6.HorizontalAlignment = 2
            cellTit6.BackgroundColor = BaseColor.LightGray
            cellTit6.BorderWidth = pSpace

            tbl10.AddCell(cellTit1)
            tbl10.AddCell(cellTit2)
            tbl10.AddCell(cellTit3)
            tbl10.AddCell(cellTit4)
            tbl10.AddCell(cellTit5)
            tbl10.AddCell(cellTit6)

            For Each Row As Object In Ds17.Tables(0).Rows

                Dim cellp1 = New PdfPCell(New Phrase(Format(Row("fecha"), "dd/MM/yyyy"), Font6))
                cellp1.BorderWidth = pSpace

                ' The padded number "005-000123" is ten characters, so PadLeft(11) adds one
                ' leading space; longer numbers are left as they are.
                Dim cellp2 = New PdfPCell(New Phrase((Row("id_terminal").ToString.PadLeft(3, "0") & "-" & Row("id_venta").ToString.PadLeft(6, "0")).PadLeft(11, " "), Font6))
                cellp2.BorderWidth = pSpace

                Dim cellp3 = New PdfPCell(New Phrase(Row("Cliente").ToString, Font6))
                cellp3.BorderWidth = pSpace

                ' Total and advance are printed from the raw value's text, without the thousands
                ' and decimal pattern used for Saldo.
                Dim cellp4 = New PdfPCell(New Phrase(Row("Venta").ToString.PadLeft(5, " "), Font6))
                cellp4.BorderWidth = pSpace
                cellp4.HorizontalAlignment = 2

                Dim cellp5 = New PdfPCell(New Phrase(Row("Anticipo").ToString.PadLeft(5, " "), Font6))
                cellp5.BorderWidth = pSpace
                cellp5.HorizontalAlignment = 2

                Dim cellp6 = New PdfPCell(New Phrase(Format(CDbl(Row("saldo")), "###,##0.00"), Font6))
                cellp6.BorderWidth = pSpace
                cellp6.HorizontalAlignment = 2

                tbl10.AddCell(cellp1)
                tbl10.AddCell(cellp2)
                tbl10.AddCell(cellp3)
                tbl10.AddCell(cellp4)
                tbl10.AddCell(cellp5)
                tbl10.AddCell(cellp6)

            Next
            'Totales
            Dim pend As String = Format(CDbl(BuscarDato("select ifnull((select sum(Venta) Total from tbl_pedidoh p where CAST(fechahora AS DATE)= current_date and  id_terminal=" & Lblterminal & " and estado<>99),0)", 0)), "##,##0.00")

            ' The figure computed just above uses the database's current date, not the session
            ' date, and counts all non-annulled orders of the terminal for that day.
            Dim cellp9 = New PdfPCell(New Phrase("TOTAL PEDIDOS DEL DIA", Font8))
            cellp9.BorderWidth = pSpace
            cellp9.Colspan = 5
            cellp9.BackgroundColor = BaseColor.WHITE

            Dim cellp10 = New PdfPCell(New Phrase(Format(CDbl(pend), "###,##0.00"), Font8))
            cellp10.BorderWidth = pSpace
            cellp10.HorizontalAlignment = 2
            cellp10.BackgroundColor = BaseColor.WHITE

            tbl10.AddCell(cellp9)
            tbl10.AddCell(cellp10)

            ' The outstanding balance covers every order of the terminal with estado up to 2,
            ' whatever its date and whatever ModoTrabajo is.
            pend = Format(CDbl(BuscarDato("select ifnull((select sum((Venta-ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0))) Total from tbl_pedidoh p where id_terminal=" & Lblterminal & " and estado<=2),0)", 0)), "##,##0.00")

            Dim cellp11 = New PdfPCell(New Phrase("TOTAL PEDIDOS POR FACTURAR", Font8))
            cellp11.BorderWidth = pSpace
            cellp11.Colspan = 5
            cellp11.BackgroundColor = BaseColor.WHITE

            Dim cellp12 = New PdfPCell(New Phrase(Format(CDbl(pend), "###,##0.00"), Font8))
            cellp12.BorderWidth = pSpace
            cellp12.HorizontalAlignment = 2
            cellp12.BackgroundColor = BaseColor.WHITE

            tbl10.AddCell(cellp11)
            tbl10.AddCell(cellp12)

        Else
            Dim Cellsin = New PdfPCell(New Phrase("**** NO HAY PEDIDOS PENDIENTES ****", Font8))
            Cellsin.BorderWidth = 0
            Cellsin.Colspan = 6
            tbl10.AddCell(Cellsin)
        End If
        Ds17.Dispose()
        Doc.Add(tbl10)
        Doc.Add(pdoc)

        Dim tbl117 As New PdfPTable(3)
        tbl117.WidthPercentage = 50

        Dim CellWidths117(2) As Single
        CellWidths117(0) = 150
        CellWidths117(1) = 30
        CellWidths117(2) = 50

        tbl117.SetWidths(CellWidths117)

        cellt6 = New PdfPCell(New Phrase("LOS 10 MÁS VENDIDOS DEL MES", Font8))
        cellt6.BorderWidth = pSpace
        cellt6.HorizontalAlignment = 1
        cellt6.BackgroundColor = BaseColor.CYAN
        cellt6.Colspan = 3

        tbl117.AddCell(cellt6)

        Dim celltiti11 = New PdfPCell(New Phrase("DESCRIPCIÓN", Font8))
        celltiti11.BorderWidth = pSpace
        celltiti11.BackgroundColor = BaseColor.LightGray

        Dim celltiti12 = New PdfPCell(New Phrase("Cantidad", Font8))
        celltiti12.BorderWidth = pSpace
        celltiti12.BackgroundColor = BaseColor.LightGray
        celltiti12.HorizontalAlignment = 2

        Dim celltiti13 = New PdfPCell(New Phrase("Monto", Font8))
        celltiti13.BackgroundColor = BaseColor.LightGray
        celltiti13.BorderWidth = pSpace
        celltiti13.HorizontalAlignment = 2

        tbl117.AddCell(celltiti11)
        tbl117.AddCell(celltiti12)
        tbl117.AddCell(celltiti13)

        Dim ds16m As New DataSet
        ' Top ten items by amount in the session's calendar month across all sessions, grouped by
        ' item and description and cut to ten after sorting descending.
        ds16m = CargaDS("select id_articulo, descripcion,Sum(Cantidad) Cantidad, sum(Importe) Venta from vw_detalleventa where year(Fecha)= year('" & Format([cDate], "yyyy-MM-dd") & "') and month(Fecha)= month('" & Format([cDate], "yyyy-MM-dd") & "') group by id_articulo, descripcion order by Venta desc limit 10")
        If ds16m.Tables(0).Rows.Count > 0 Then
            For Each Row As Object In ds16m.Tables(0).Rows
                Dim cc7 = New PdfPCell(New Phrase(Row("descripcion").ToString, Font6))
                cc7.BorderWidth = pSpace

                ' With this pattern a quantity of 3 prints as "03.00", always with at least two
                ' integer digits.
                Dim cc8 = New PdfPCell(New Phrase(Format(Row("Cantidad"), "##,##00.00"), Font6))
                cc8.BorderWidth = pSpace
                cc8.HorizontalAlignment = 2

                Dim cc9 = New PdfPCell(New Phrase(Format(Row("Venta"), "##,##00.00"), Font6))
                cc9.BorderWidth = pSpace
                cc9.HorizontalAlignment = 2

                tbl117.AddCell(cc7)
                tbl117.AddCell(cc8)
                tbl117.AddCell(cc9)
            Next
        Else
            Dim Cellsin = New PdfPCell(New Phrase("**** NO HAY INFORMACIÓN ****", Font8))
            Cellsin.BorderWidth = 0
            Cellsin.Colspan = 3
            tbl117.AddCell(Cellsin)
        End If
        ds16m.Dispose()

        Doc.Add(pdoc)
        Doc.Add(tbl117)

        'aqui la sección de movimientos de stock del día
        Dim tbl5 As New PdfPTable(4)
        tbl5.WidthPercentage = 50

        Dim CellWidths5(3) As Single
        CellWidths5(0) = 50
        CellWidths5(1) = 100
        CellWidths5(2) = 150
        CellWidths5(3) = 50

        tbl5.SetWidths(CellWidths5)

        cellt6 = New PdfPCell(New Phrase("RESUMEN DE MOVIMIENTO DE STOCK DEL DIA", Font8))
        cellt6.BorderWidth = pSpace
        cellt6.HorizontalAlignment = 1
        cellt6.BackgroundColor = BaseColor.LightGray
        cellt6.Colspan = 4
        tbl5.AddCell(cellt6)

        Dim cellh1 = New PdfPCell(New Phrase("Clase", Font8))
        cellh1.BorderWidth = pSpace
        cellh1.BackgroundColor = BaseColor.LightGray

        Dim cellh2 = New PdfPCell(New Phrase("Tipo de Movimiento", Font8))
        cellh2.BorderWidth = pSpace
        cellh2.BackgroundColor = BaseColor.LightGray

        Dim cellh3 = New PdfPCell(New Phrase("Descripción", Font8))
        cellh3.BorderWidth = pSpace
        cellh3.BackgroundColor = BaseColor.LightGray

        Dim cellh4 = New PdfPCell(New Phrase("Cantidad", Font8))
        cellh4.BorderWidth = pSpace
        cellh4.BackgroundColor = BaseColor.LightGray
        cellh4.HorizontalAlignment = 2

        tbl5.AddCell(cellh1)
        tbl5.AddCell(cellh2)
        tbl5.AddCell(cellh3)
        tbl5.AddCell(cellh4)

        Dim ds15 As New DataSet
        ' Stock movements whose date equals the session date exactly, summed per movement class,
        ' type and description.
        ds15 = CargaDS("select clasemov,tipmov,concat(umedida,'-',descripcion) descripcion,sum(cantidad) Cantidad from vw_inventad where fecha='" & Format([cDate], "yyyy-MM-dd") & "' group by clasemov,tipmov,descripcion order by clasemov, tipmov,descripcion ")
        If ds15.Tables(0).Rows.Count > 0 Then
            For Each Row As Object In ds15.Tables(0).Rows
                Dim cc1 = New PdfPCell(New Phrase(Row("clasemov").ToString, Font6))
                cc1.BorderWidth = pSpace

                Dim cc2 = New PdfPCell(New Phrase(Row("tipmov").ToString, Font6))
                cc2.BorderWidth = pSpace

                Dim cc3 = New PdfPCell(New Phrase(Row("descripcion").ToString, Font6))
                cc3.BorderWidth = pSpace

                Dim cc4 = New PdfPCell(New Phrase(Format(Row("Cantidad"), "##,##00.00"), Font6))
                cc4.BorderWidth = pSpace
                cc4.HorizontalAlignment = 2


                tbl5.AddCell(cc1)
                tbl5.AddCell(cc2)
                tbl5.AddCell(cc3)
                tbl5.AddCell(cc4)
            Next
        Else
            Dim Cellsin = New PdfPCell(New Phrase("**** NO REGISTRA MOVIMIENTOS ****", Font8))
            Cellsin.BorderWidth = 0
            Cellsin.Colspan = 4
            tbl5.AddCell(Cellsin)
        End If
        ds15.Dispose()
        Doc.Add(pdoc)
        Doc.Add(tbl5)
        Doc.Add(pdoc)

        Dim tbl6 As New PdfPTable(3)
        tbl6.WidthPercentage = 50

        Dim CellWidths6(2) As Single
        CellWidths6(0) = 100
        CellWidths6(1) = 150
        CellWidths6(2) = 50

        tbl6.SetWidths(CellWidths6)

        cellt6 = New PdfPCell(New Phrase("STOCK - EXISTENCIA DE MERCADERIA, INSUMOS Y SUMINISTROS", Font8))
        cellt6.BorderWidth = pSpace
        cellt6.HorizontalAlignment = 1
        cellt6.BackgroundColor = BaseColor.WHITE
        cellt6.Colspan = 4
        tbl6.AddCell(cellt6)

        Dim cellTitu11 = New PdfPCell(New Phrase("Almacen", Font8))
        cellTitu11.BorderWidth = pSpace
        cellTitu11.BackgroundColor = BaseColor.LightGray

        Dim cellTitu12 = New PdfPCell(New Phrase("Descripción", Font8))
        cellTitu12.BorderWidth = pSpace
        cellTitu12.BackgroundColor = BaseColor.LightGray

        Dim cellTitu13 = New PdfPCell(New Phrase("Cantidad", Font8))
        cellTitu13.BorderWidth = pSpace
        cellTitu13.BackgroundColor = BaseColor.LightGray
        cellTitu13.HorizontalAlignment = 2

        tbl6.AddCell(cellTitu11)
        tbl6.AddCell(cellTitu12)
        tbl6.AddCell(cellTitu13)

        Dim ds17m As New DataSet
        ' Only items with positive real stock are listed; zero and negative balances are left out.
        ds17m = CargaDS("SELECT almacen,concat(umedida,'-',descripcion) descripcion,stock_real Cantidad FROM vw_stock where stock_real>0")
        If ds17m.Tables(0).Rows.Count > 0 Then
            For Each Row As Object In ds17m.Tables(0).Rows
                Dim cc11 = New PdfPCell(New Phrase(Row("almacen").ToString, Font6))
                cc11.BorderWidth = pSpace

                Dim cc13 = New PdfPCell(New Phrase(Row("descripcion").ToString, Font6))
                cc13.BorderWidth = pSpace

                Dim cc14 = New PdfPCell(New Phrase(Format(Row("Cantidad"), "##,##00.00"), Font6))
                cc14.BorderWidth = pSpace
                cc14.HorizontalAlignment = 2

                tbl6.AddCell(cc11)
                tbl6.AddCell(cc13)
                tbl6.AddCell(cc14)

            Next
        Else
            Dim Cellsin = New PdfPCell(New Phrase("**** NO REGISTRA STOCK ****", Font8))
            Cellsin.BorderWidth = 0
            Cellsin.Colspan = 4
            tbl6.AddCell(Cellsin)
        End If
        ds17m.Dispose()

        Doc.Add(pdoc)
        Doc.Add(tbl6)
        Doc.Add(pdoc)

        Dim tbl16 As New PdfPTable(10)
        tbl16.WidthPercentage = 100

        Dim CellWidths16(9) As Single
        CellWidths16(0) = 50
        CellWidths16(1) = 20
        CellWidths16(2) = 50
        CellWidths16(3) = 200
        CellWidths16(4) = 40
        CellWidths16(5) = 50
        CellWidths16(6) = 50
        CellWidths16(7) = 50
        CellWidths16(8) = 50
        CellWidths16(9) = 80

        tbl16.SetWidths(CellWidths16)

        cellt6 = New PdfPCell(New Phrase("INFORME DETALLADO DE COMPROBANTES EMITIDOS", Font8))
        cellt6.BorderWidth = pSpace
        cellt6.HorizontalAlignment = 1
        cellt6.BackgroundColor = BaseColor.CYAN
        cellt6.Colspan = 10
        tbl16.AddCell(cellt6)

        ' One block per non-annulled sale of the session, ordered by terminal, number and type.
        ' Each block has a yellow customer and seller row, column headings, its lines, and the
        ' header totals.
        cTitle = "select id_cliente,Cliente, id_terminal,id_venta,tipdoc, id_vendedor from tbl_ventah " &
            "where estado<99 and id_caja IN (" & id & ") " &
            "group by id_cliente, id_terminal,id_venta,tipdoc order by id_terminal, id_venta, tipdoc"
        Dim Ds18 As New DataSet
        Ds18 = CargaDS(cTitle)
        If Ds18.Tables(0).Rows.Count > 0 Then
            For Each Row As Object In Ds18.Tables(0).Rows
                ' Looked up per sale; a seller id with no match prints an empty name.
                Dim pNomVend As String = BuscarDato("select ifnull((SELECT NOMBRES FROM  tbl_vendedores WHERE ID='" & Row("id_vendedor").ToString & "'),'')", 0)

                Dim cellNomClie = New PdfPCell(New Phrase("CLIENTE: " & Row("CLIENTE").ToString & Space(30) & "VENDEDOR: " & pNomVend, Font8))
                cellNomClie.BorderWidth = 0
                cellNomClie.BackgroundColor = BaseColor.YELLOW
                cellNomClie.Colspan = 10

                tbl16.AddCell(cellNomClie)

                Dim cellFecha = New PdfPCell(New Phrase("Fecha", Font8))
                cellFecha.BackgroundColor = BaseColor.LightGray
                cellFecha.BorderWidth = pSpace

                Dim cellTD = New PdfPCell(New Phrase("TD", Font8))
                cellTD.BackgroundColor = BaseColor.LightGray
                cellTD.BorderWidth = pSpace

                Dim cellDoc = New PdfPCell(New Phrase("Doc", Font8))
                cellDoc.BackgroundColor = BaseColor.LightGray
                cellDoc.BorderWidth = pSpace

                Dim cellArt = New PdfPCell(New Phrase("ARTICULO", Font8))
                cellArt.BackgroundColor = BaseColor.LightGray
                cellArt.BorderWidth = pSpace

                Dim cellCant = New PdfPCell(New Phrase("Cant.", Font8))
                cellCant.BackgroundColor = BaseColor.LightGray
                cellCant.HorizontalAlignment = 2
                cellCant.BorderWidth = pSpace

                Dim cellPrec = New PdfPCell(New Phrase("Prec.", Font8))
                cellPrec.BackgroundColor = BaseColor.LightGray
                cellPrec.HorizontalAlignment = 2
                cellPrec.BorderWidth = pSpace

                Dim cellPrecL = New PdfPCell(New Phrase("Prec.L.", Font8))
                cellPrecL.BackgroundColor = BaseColor.LightGray
                cellPrecL.HorizontalAlignment = 2
                cellPrecL.BorderWidth = pSpace

                Dim cellDcto = New PdfPCell(New Phrase("%Dcto", Font8))
                cellDcto.BackgroundColor = BaseColor.LightGray
                cellDcto.HorizontalAlignment = 2
                cellDcto.BorderWidth = pSpace

                Dim cellSt = New PdfPCell(New Phrase("Subtotal", Font8))
                cellSt.BackgroundColor = BaseColor.LightGray
                cellSt.HorizontalAlignment = 2
                cellSt.BorderWidth = pSpace

                Dim cellcom = New PdfPCell(New Phrase("Comentarios", Font8))
                cellcom.BackgroundColor = BaseColor.LightGray
                cellcom.BorderWidth = pSpace

                tbl16.AddCell(cellFecha)
                tbl16.AddCell(cellTD)
                tbl16.AddCell(cellDoc)
                tbl16.AddCell(cellArt)
                tbl16.AddCell(cellCant)
                tbl16.AddCell(cellPrec)
                tbl16.AddCell(cellPrecL)
                tbl16.AddCell(cellDcto)
                tbl16.AddCell(cellSt)
                tbl16.AddCell(cellcom)

                ' Lines are matched by series and document number against the sale's terminal and
                ' number. Lines with precio of 0 or less are left out.
                cTitle = "select Fecha,case when tipdoc='01' then 'FC' ELSE 'BV' END TIPO, " &
                    "concat(lpad(Serie,3,'0'),'-',lpad(Documento,6,'0') )Doc," &
                    "concat(id_articulo,'-',descripcion) articulo,cantidad,precio,subtot,anticipos,subtotal," &
                    "impuest,importe,flag,porc_descuento porc, PrecioO,compedido,flag" &
                    " from vw_detalleventa where estado<99 AND precio>0 and id_caja IN (" & id & ") and serie=" & Row("id_terminal").ToString & " and documento=" & Row("id_venta").ToString & " and tipdoc='" & Row("tipdoc").ToString & "'"
                Dim Ds19 As New DataSet
                Ds19 = CargaDS(cTitle)
                Dim royDet, CostoUnid, PrecUnitario As Double
                royDet = 0
                CostoUnid = 0
                PrecUnitario = 0

                If Ds19.Tables(0).Rows.Count > 0 Then
                    For Each RowD As Object In Ds19.Tables(0).Rows
                        Dim cellt1 = New PdfPCell(New Phrase(Format(RowD("fecha"), "dd/MM/yyyy"), Font6))
                        cellt1.BorderWidth = pSpace

                        Dim cellt2 = New PdfPCell(New Phrase(RowD("tipo").ToString.PadLeft(2, " "), Font6))
                        cellt2.BorderWidth = pSpace

                        Dim cellt3 = New PdfPCell(New Phrase(RowD("doc").ToString.PadLeft(5, " "), Font6))
                        cellt3.BorderWidth = pSpace

                        Dim cellt4 = New PdfPCell(New Phrase(RowD("articulo").ToString, Font6))
                        cellt4.BorderWidth = pSpace

                        Dim cellt5 = New PdfPCell(New Phrase(Format(CDbl(RowD("Cantidad")), "###,##0.00"), Font6))
                        cellt5.BorderWidth = pSpace
                        cellt5.HorizontalAlignment = 2

                        Dim cellt6d = New PdfPCell(New Phrase(Format(CDbl(RowD("precio")), "###,##0.00"), Font6))
                        cellt6d.BorderWidth = pSpace
                        cellt6d.HorizontalAlignment = 2

                        Dim cellt7d = New PdfPCell(New Phrase(Format(CDbl(RowD("precioO")), "###,##0.00"), Font6))
                        cellt7d.BorderWidth = pSpace
                        cellt7d.HorizontalAlignment = 2

                        ' The discount percentage column comes from porc_descuento, aliased as
                        ' porc.
                        Dim cellt8 = New PdfPCell(New Phrase(Format(CDbl(RowD("porc")), "###,##0.00"), Font6))
                        cellt8.BorderWidth = pSpace
                        cellt8.HorizontalAlignment = 2

                        Dim cellt9 = New PdfPCell(New Phrase(Format(CDbl(RowD("Subtot")), "###,##0.00"), Font6))
                        cellt9.BorderWidth = pSpace
                        cellt9.HorizontalAlignment = 2

                        Dim cellt10 = New PdfPCell(New Phrase(RowD("compedido").ToString, Font6))
                        cellt10.BorderWidth = pSpace

                        tbl16.AddCell(cellt1)
                        tbl16.AddCell(cellt2)
                        tbl16.AddCell(cellt3)
                        tbl16.AddCell(cellt4)
                        tbl16.AddCell(cellt5)
                        tbl16.AddCell(cellt6d)
                        tbl16.AddCell(cellt7d)
                        tbl16.AddCell(cellt8)
                        tbl16.AddCell(cellt9)
                        tbl16.AddCell(cellt10)

                    Next
                    ' The totals block is printed only when exactly one header matches terminal,
                    ' number and type.
                    cTitle = "select subtotal, anticipos, subtotalB, Impuestos, Venta from tbl_ventah where id_terminal=" & Row("id_terminal") & " and id_venta=" & Row("id_venta") & " and tipdoc='" & Row("tipdoc") & "'"

                    Dim dsTot = New DataSet
                    dsTot = CargaDS(cTitle)
                    If dsTot.Tables(0).Rows.Count = 1 Then
                        Dim cellSubTot = New PdfPCell(New Phrase("Sub Total", Font8))
                        cellSubTot.BorderWidth = 0
                        cellSubTot.HorizontalAlignment = 2
                        cellSubTot.Colspan = 8

                        Dim cellAnticipo = New PdfPCell(New Phrase("Anticipos", Font8))
                        cellAnticipo.BorderWidth = 0
                        cellAnticipo.HorizontalAlignment = 2
                        cellAnticipo.Colspan = 8

                        Dim cellVVenta = New PdfPCell(New Phrase("Valor venta", Font8))
                        cellVVenta.BorderWidth = 0
                        cellVVenta.HorizontalAlignment = 2
                        cellVVenta.Colspan = 8

                        Dim cellImp = New PdfPCell(New Phrase("Impuestos", Font8))
                        cellImp.BorderWidth = 0
                        cellImp.HorizontalAlignment = 2
                        cellImp.Colspan = 8

                        Dim cellTotal = New PdfPCell(New Phrase("Total", Font8))
                        cellTotal.BorderWidth = 0
                        cellTotal.HorizontalAlignment = 2
                        cellTotal.Colspan = 8

                        Dim cellSTvalor = New PdfPCell(New Phrase(Format(CDbl(dsTot.Tables(0).Rows(0)(0)), "###,##0.00"), Font8))
                        cellSTvalor.BorderWidth = pSpace
                        cellSTvalor.HorizontalAlignment = 2

                        ' Advances are shown negated, so a stored 50.00 prints as -50.00 to read
                        ' as a deduction.
                        Dim cellAntvalor = New PdfPCell(New Phrase(Format(CDbl(dsTot.Tables(0).Rows(0)(1)) * -1, "###,##0.00"), Font8))
                        cellAntvalor.BorderWidth = pSpace
                        cellAntvalor.HorizontalAlignment = 2

                        Dim cellVventavalor = New PdfPCell(New Phrase(Format(CDbl(dsTot.Tables(0).Rows(0)(2)), "###,##0.00"), Font8))
                        cellVventavalor.BorderWidth = pSpace
                        cellVventavalor.HorizontalAlignment = 2

                        Dim cellImpventavalor = New PdfPCell(New Phrase(Format(CDbl(dsTot.Tables(0).Rows(0)(3)), "###,##0.00"), Font8))
                        cellImpventavalor.BorderWidth = pSpace
                        cellImpventavalor.HorizontalAlignment = 2

                        Dim cellTotavalor = New PdfPCell(New Phrase(Format(CDbl(dsTot.Tables(0).Rows(0)(4)), "###,##0.00"), Font8))
                        cellTotavalor.BorderWidth = pSpace
                        cellTotavalor.HorizontalAlignment = 2

                        Dim cellspace3 = New PdfPCell(New Phrase("", Font8))
                        cellspace3.BorderWidth = 0
                        cellspace3.HorizontalAlignment = 0
                        cellspace3.Colspan = 9

                        tbl16.AddCell(cellSubTot)
                        tbl16.AddCell(cellSTvalor)
                        tbl16.AddCell(cellspace3)
                        tbl16.AddCell(cellAnticipo)
                        tbl16.AddCell(cellAntvalor)
                        tbl16.AddCell(cellspace3)
                        tbl16.AddCell(cellVVenta)
                        tbl16.AddCell(cellVventavalor)
                        tbl16.AddCell(cellspace3)
                        tbl16.AddCell(cellImp)
                        tbl16.AddCell(cellImpventavalor)
                        tbl16.AddCell(cellspace3)
                        tbl16.AddCell(cellTotal)
                        tbl16.AddCell(cellTotavalor)
                        tbl16.AddCell(cellspace3)
                    End If
                    dsTot.Dispose()
                End If
            Next
        Else
            Dim Cellsin = New PdfPCell(New Phrase("**** NO HAY DETALLE DE VENTA ****", Font8))
            Cellsin.BorderWidth = pSpace
            Cellsin.Colspan = 10
            tbl16.AddCell(Cellsin)
        End If
        Ds18.Dispose()

        Doc.Add(tbl16)
        Doc.Add(pdoc)

        ' Document metadata is set just before Close, so it is written along with the finished
        ' file.
        Doc.AddHeader("content-disposition", "attachment;filename=Chart.pdf")
        Doc.AddAuthor("Generado automaticamente por NANO Invoice")
        Doc.AddCreator("NANO Invoice Software")
        Doc.AddKeywords("NANO Invoice Ventas")
        Doc.AddKeywords("Facturación Electrónica")
        Doc.AddSubject("Reporte de cierre diario de caja")
        Doc.AddTitle("Cierre diario NANO Invoice")
        Doc.AddCreationDate()

        Doc.Close()
        Doc.Dispose()
        fs.Dispose()
        ' Returns the path of the written PDF.
        Return txtFi
    End Function
    Private Sub CmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Closes the open session when Lblid holds an id; otherwise opens a new one. The form closes
    ''' at the end of either path, including when the user answers No.
    ''' </summary>
    Private Sub CmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAceptar.Click
        Dim ID As Integer = 0
        ' The button stays disabled while work runs, to block repeat clicks. Every early exit
        ' turns it back on before leaving.
        CmdAceptar.Enabled = False

        If Lblid.Text.Trim.Length > 0 Then

            ' Counts orders with estado 0 on this series. TryParse leaves the count at 0 if the
            ' lookup returns non-numeric text.
            Dim strPend As String = BuscarDato("select count(*) from tbl_pedidoh where estado=0 and id_terminal=" & LblSerie.Text, 0)
            Dim nPend As Integer = 0
            Integer.TryParse(strPend, nPend)
            If nPend > 0 Then
                MessageBox.Show("Hay " & nPend & " pedido(s) pendiente(s) en esta caja. Ciérrelos antes de cerrar la caja.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                CmdAceptar.Enabled = True
                Exit Sub
            End If

            If MessageBox.Show("¿Desea cerrar caja de todas maneras?", "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' The check's result is not read here; the flow always continues to the blind
                ' count.
                RevisarYAvisar(Me, Val(Lblid.Text))
                ' A False result aborts before any update, so the session stays open and can be
                ' retried.
                If Not PedirConteoCiego(Me, CInt(Lblid.Text), LblSerie.Text) Then
                    CmdAceptar.Enabled = True
                    Exit Sub
                End If

                ' Capture at close runs only when enabled, and a failed capture aborts the close
                ' the same way.
                If CajaChicaOrigen.CapturaAlCierreActiva() Then
                    If Not CajaChicaOrigen.CapturarEfectivoAlCierre(Me, CInt(Lblid.Text)) Then
                        CmdAceptar.Enabled = True
                        Exit Sub
                    End If
                End If
                ' Marks the session closed with the server timestamp. From here the session counts
                ' in the report's week and month totals, which only sum estado=1.
                UpdateRegistrosS("update tbl_cajah set FechaHorac=current_timestamp,estado=1 where id=" & Lblid.Text & "")
                ' Clears the application-wide active session id now that this one is closed.
                IdCajaActiva = 0
                MostrarResultadoArqueo(Me, CInt(Lblid.Text))
                Dim ds3 = New DataSet
                ' The printer is chosen by type 'PD', the terminal series and this machine's name.
                ' It prints only when exactly one row matches and the name is not blank.
                ds3 = CargaDS("select IMPRESORA from tbl_imprinters where td='PD' and serie=" & Lblterminal & " and terminal='" & My.Computer.Name & "'")
                If ds3.Tables(0).Rows.Count = 1 Then
                    Impresora = ds3.Tables(0).Rows(0)(0).ToString
                    If Impresora.Trim.Length > 0 Then
                        EImpCajESC(Lblid.Text, Impresora)
                    End If
                End If
                ds3.Dispose()

                Dim cRptPDF As String
                Dim cierre As New CierredeCaja()
                ' The report that is emailed comes from CierredeCaja, not from HacerPDFreportCaja
                ' in this form.
                cRptPDF = cierre.GenerarReporteCierreCaja(CInt(Lblid.Text), "")

                Dim cEmailText As String = cierre.GenerarCuerpoEmailHtml(CInt(Lblid.Text))
                ' The subject combines the session id, today's date as dd/MM/yyyy and
                ' NombreSucursal.
                Dim cSubject As String = String.Format("Cierre de caja N° {0} — {1:dd/MM/yyyy} — {2}",
                                                       Lblid.Text, Date.Today, NombreSucursal)

                ' The PDF is deleted only after a successful send; on failure it stays on disk and
                ' the user is told.
                If EmailSend(cRptPDF, "InformeCaja=1", cSubject, cEmailText) Then
                    My.Computer.FileSystem.DeleteFile(cRptPDF)
                Else
                    MessageBox.Show("No se pudo enviar el informe.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Else
            If MessageBox.Show("¿Desea aperturar caja de todas maneras?", "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                If TxtMonto.Text.Trim.Length = 0 Then
                    ' A blank amount becomes "0", so the CDbl conversions below do not fail on
                    ' empty text.
                    TxtMonto.Text = 0
                End If
                ' Val of a blank or non-numeric series is 0, which leads to the configuration
                ' message instead of an insert.
                If Val(LblSerie.Text) > 0 Then
                    ' Quotes in both user ids are doubled so the values stay inside their SQL
                    ' literals.
                    Dim cResponsable As String = ResponsableSeleccionado().Replace("'", "''")
                    Dim cAbiertoPor As String = If(BDTools._usuarioLogueado, "").Replace("'", "''")

                    ' Usuario stores the chosen responsible user and AbiertoPor stores who
                    ' actually opened the session. The amount is parsed with the current culture
                    ' and written with a dot, so "150,50" under a comma culture is stored as
                    ' 150.5.
                    UpdateRegistrosS("insert into tbl_cajah (serie,Usuario,fecha,horaa, total, AbiertoPor) " &
                                     "values(" & LblSerie.Text & ",'" & cResponsable & "',current_date,current_time," & CDbl(TxtMonto.Text).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",'" & cAbiertoPor & "')")

                    ' The new id is read back as the newest open session of this series, which
                    ' relies on the row just inserted having the highest id among open ones.
                    Dim cIdNuevo As String = BuscarDato("select id from tbl_cajah where estado=0 and serie=" & LblSerie.Text & " order by id desc limit 1", 0)
                    Lblid.Text = cIdNuevo

                    'cargar caja abierta para la terminal
                    Dim strID As String = cIdNuevo
                    Dim n As Integer = 0

                    ' The active session id is set only when the returned id parses as an integer.
                    If Integer.TryParse(strID, n) Then
                        IdCajaActiva = CInt(cIdNuevo)
                    End If


                    'Agregar el monto de apertura a tbl_cajad
                    Dim nMontoApertura As Double = CDbl(TxtMonto.Text)
                    Dim strIdCaja As String = cIdNuevo
                    n = 0

                    If Integer.TryParse(strIdCaja, n) Then
                        ' An opening detail line is recorded only for amounts above zero, so a
                        ' zero opening leaves tbl_cajad empty. The procedure's @sec_out output is
                        ' not read here.
                        If nMontoApertura > 0 Then
                            Dim cUsu As String = BDTools._usuarioLogueado.Replace("'", "''")
                            UpdateRegistrosS("CALL sp_cajad_insertar(" &
                                cIdNuevo & ", 0, 'AP', '" & LblSerie.Text & "', '" & cIdNuevo & "', " &
                                nMontoApertura.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                                ", 1, 'Monto de apertura', '" & cUsu & "', @sec_out)")
                        End If
                    End If

                ElseIf Val(LblSerie.Text) = 0 Then
                    MessageBox.Show("Debe configurar una serie al usuario.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End If
        CmdAceptar.Enabled = True
        ' The form closes after every path that reaches this point: a close, an open, a No answer
        ' or the missing-series message.
        Me.Close()
    End Sub

End Class
