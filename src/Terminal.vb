''' <summary>
''' Configures one terminal for a document type and stores it in three tables: the terminal row in
''' tbl_terminales, the printer row in tbl_imprinters (keyed by document type, series and this
''' computer's name), and copies and font size in tbl_imppaper. Load fills each combo only when it
''' is empty, while Cargar reloads the combos and fills the fields from an existing row, so Cargar
''' works whether it runs before or after Load. The paper-size combo and the ESC/POS check box keep
''' each other consistent through the shared _sincronizando flag. Most selection changes end in
''' ActualizarResumenImpresion, which rewrites the one-line print summary, and CmdSave_Click
''' validates the form, upserts all three tables and closes.
''' </summary>
Public Class Terminal
    ' ¿Existe la columna "Condensado" en tbl_imprinters? (modo de impresión del POS)
    Private _hayCond As Integer = -1
    ' Evita la sincronización recursiva entre "tamaño de impresión" y
    ' "solo ESC/POS": cambiar uno ajusta al otro sin loop.
    Private _sincronizando As Boolean = False

    ' Escapa un texto para incluirlo entre comillas en una sentencia SQL.
    Private Function SqlTexto(valor As String) As String
        ' Nothing becomes empty text, so concatenating the result into a SQL statement still
        ' produces a valid literal.
        If valor Is Nothing Then Return ""
        ' Quotes are doubled and backslashes are doubled because backslash is an escape character
        ' in MySQL string literals. For example, O'Brien\x becomes O''Brien\\x.
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub TxtDato1_KeyPress(ByVal sender As Object, ByVal e As Windows.Forms.KeyPressEventArgs) Handles TxtDato1.KeyPress
        SoloNumeros(TxtDato1, sender, e)
    End Sub
    Private Sub TxtDato1_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TxtDato1.LostFocus
        ' Empty text is turned into 0 before the CDbl on the next line runs, because CDbl would
        ' throw on an empty string.
        If TxtDato1.Text.Trim.Length = 0 Then TxtDato1.Text = 0
        ' Negative correlatives are clamped to 0 when focus leaves the box, so CmdSave_Click never
        ' writes a negative Correlativo from here.
        If CDbl(TxtDato1.Text) < 0 Then TxtDato1.Text = 0
    End Sub
    Private Sub Terminal_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
    Private Sub Terminal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    Private Sub Terminal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each combo is filled only when it is empty, so when Cargar has already run and chosen
        ' values, Load keeps those selections.
        If DtAlmacen.Items.Count = 0 Then
            Call Conexion.Cargar_Combo(DtAlmacen, "Select id, Descripcion from tbl_almacenes where estado=1")
        End If
        If DtTipDoc.Items.Count = 0 Then
            Call Conexion.Cargar_Combo(DtTipDoc, "Select id, Descripcion from tbl_tipcomp where facturacion in(1,9)")
        End If
        If DtLp.Items.Count = 0 Then
            Call Conexion.Cargar_Combo(DtLp, "Select id, Descripcion from tbl_listapreciosh where estado=1")
        End If
        If DtTipoPrinter.Items.Count = 0 Then
            Call Conexion.Cargar_Combo(DtTipoPrinter, "Select id, Descripcion from tbl_imptipo")
        End If
        If DtTamPaper.Items.Count = 0 Then
            Call Conexion.Cargar_Combo(DtTamPaper, "Select id, Descripcion from tbl_imppaper")
        End If
        If DtPrinter.Items.Count = 0 Then
            Call PrintersCarga(DtPrinter)
        End If
        ' These calls run after the combos are filled, so the summary reads the real selections.
        CargarFormatosVistaPrevia()
        CargarModos()
        ActualizarResumenImpresion()
    End Sub

    Private Sub CargarModos()
        ' Both Load and Cargar call this method, and the guard keeps the items from being added
        ' twice.
        If DtModo.Items.Count > 0 Then Exit Sub
        DtModo.Items.Add("Condensado (líneas juntas)")
        DtModo.Items.Add("Normal (más espaciado)")
        ' Index 0 (Condensed) is the default. Index 1 (Normal) is saved as Condensado=0 and read
        ' back from "0".
        DtModo.SelectedIndex = 0
    End Sub

    Private Function HayColCondensado() As Boolean
        ' A value of -1 means the column has not been checked yet. The answer is cached for the
        ' life of the form, so the schema query runs at most once.
        If _hayCond < 0 Then
            ' The flag is set to 0 before querying, so a failed query is cached as "column absent"
            ' and is not retried.
            _hayCond = 0
            Try
                Dim fdb = BDTools.CargaDS("SELECT COUNT(*) c FROM information_schema.COLUMNS WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_imprinters' AND COLUMN_NAME='Condensado'")
                ' The column counts as present only when exactly one row comes back and its count
                ' reads "1".
                If fdb IsNot Nothing AndAlso fdb.Tables(0).Rows.Count = 1 AndAlso fdb.Tables(0).Rows(0)("c").ToString = "1" Then _hayCond = 1
            Catch : End Try
        End If
        Return _hayCond = 1
    End Function

    Private Sub CargarFormatosVistaPrevia()
        ' The order of these items is the value stored in the Preview column: 0 means same as
        ' print, 1 means always ticket, 2 means always A4.
        If DtPreview.Items.Count > 0 Then Exit Sub
        DtPreview.Items.Add("Igual que la impresión")
        DtPreview.Items.Add("Siempre en tamaño ticket")
        DtPreview.Items.Add("Siempre en A4")
        DtPreview.SelectedIndex = 0
    End Sub

    ' ¿Es un formato ESC/POS (80mm o 58mm)?
    Private Function EsFormatoEscPos(idPapel As Integer) As Boolean
        ' Ids 4 and 5 are the ESC/POS formats. ChkOnly_CheckedChanged pairs them with the common
        ' ids 1 and 2.
        Return idPapel = 4 OrElse idPapel = 5
    End Function

    ' Cambiar el tamaño de impresión deja "solo ESC/POS" coherente con él:
    ' se activa solo cuando el tamaño es un formato ESC/POS y se desactiva
    ' en los demás. Sin mensajes ni menús que abrir.
    Private Sub DtTamPaper_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DtTamPaper.SelectedIndexChanged
        ' ChkOnly_CheckedChanged changes DtTamPaper.SelectedValue, which raises this handler. The
        ' flag stops this handler from rewriting the check box in that case.
        If _sincronizando Then Exit Sub
        _sincronizando = True
        Try
            ' With no selection, SelectedValue?.ToString is Nothing and Val returns 0, so the
            ' check box is left unchanged.
            Dim id As Integer = CInt(Val(DtTamPaper.SelectedValue?.ToString))
            ' For example, id 4 checks the box, and id 3 clears it.
            If id > 0 Then ChkOnly.Checked = EsFormatoEscPos(id)
        Catch
        Finally
            ' Finally resets the flag even when an exception is swallowed, so later changes are
            ' not ignored.
            _sincronizando = False
        End Try
        ' The summary is refreshed outside the guard, so it updates whether or not the check box
        ' changed.
        ActualizarResumenImpresion()
    End Sub

    ' Lo recíproco: pedir "solo ESC/POS" sobre un tamaño común lleva el
    ' comprobante al tamaño ESC/POS más cercano, y quitarlo vuelve al tamaño
    ' común. Así el resumen muestra lo que realmente se hará.
    Private Sub ChkOnly_CheckedChanged(sender As Object, e As EventArgs) Handles ChkOnly.CheckedChanged
        ' This is the same guard as in DtTamPaper_SelectedIndexChanged, used in the reverse
        ' direction.
        If _sincronizando Then Exit Sub
        _sincronizando = True
        Try
            Dim id As Integer = CInt(Val(DtTamPaper.SelectedValue?.ToString))
            If id > 0 Then
                Dim nuevo As Integer = id
                If ChkOnly.Checked Then
                    ' sobre tamaño común se pasa al ESC/POS más cercano;
                    ' sobre un ESC/POS vale tal cual y no se fuerza nada
                    If id = 1 Then nuevo = 4
                    If id = 2 Then nuevo = 5
                Else
                    ' "solo ESC/POS" desactivado: de un ESC/POS se vuelve al
                    ' tamaño común correspondiente
                    If id = 4 Then nuevo = 1
                    If id = 5 Then nuevo = 2
                End If
                ' Setting SelectedValue raises DtTamPaper_SelectedIndexChanged, which exits
                ' because the flag is set. For example, checking on id 1 moves to 4, unchecking on
                ' 5 moves to 2, and checking on 3 leaves 3.
                If nuevo <> id Then DtTamPaper.SelectedValue = nuevo
            End If
        Catch
        Finally
            _sincronizando = False
        End Try
        ActualizarResumenImpresion()
    End Sub


    Private Sub DtPreview_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DtPreview.SelectedIndexChanged
        ActualizarResumenImpresion()
    End Sub

    Private Sub DtModo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DtModo.SelectedIndexChanged
        ActualizarResumenImpresion()
    End Sub

    Private Sub DtPrinter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DtPrinter.SelectedIndexChanged
        ActualizarResumenImpresion()
    End Sub

    ' Redacta en una línea qué pasará al emitir con la configuración elegida,
    ' resolviendo la trampa principal: el tamaño de impresión y el de vista
    ' previa se eligen por separado y, si llevan a formatos de papel distinto,
    ' la vista previa NO muestra lo que se va a imprimir.
    Private Sub ActualizarResumenImpresion()
        Try
            If LblResumenImp Is Nothing Then Exit Sub

            Dim impresora As String = DtPrinter.Text.Trim()
            ' Without a printer, the label shows a neutral gray prompt and no device checks run.
            If impresora.Length = 0 Then
                LblResumenImp.Text = "Elija una impresora para ver qué ocurrirá al emitir."
                LblResumenImp.ForeColor = Color.FromArgb(70, 70, 70)
                Exit Sub
            End If

            ' Alertas de salud del dispositivo (arriba del todo porque son lo
            ' mas grave)
            Dim alerta As String = ""
            ' Installation is checked first, and the online test runs only for installed printers,
            ' so at most one alert is shown.
            If Not ImpresoraHelper.ImpresoraInstalada(impresora) Then
                alerta = "⚠ La impresora «" & impresora & "» no está instalada en este equipo. "
            ElseIf Not ImpresoraHelper.ImpresoraEnLinea(impresora) Then
                alerta = "⚠ La impresora «" & impresora & "» está fuera de línea. "
            End If

            Dim idPapel As Integer = CInt(Val(DtTamPaper.SelectedValue?.ToString))
            ' Either the check box or paper id 4 or 5 selects ESC/POS. Paper 1 with the box clear
            ' is described as PDF.
            Dim escPos As Boolean = ChkOnly.Checked OrElse EsFormatoEscPos(idPapel)
            Dim metodo As String = If(escPos, "por ESC/POS directo", "generando un PDF")
            ' Non-numeric text gives 0, which is shown as 1 copy.
            Dim copias As Integer = CInt(Val(ducop.Text))
            If copias < 1 Then copias = 1

            Dim vista As String
            ' Math.Max turns -1 (nothing selected) into the default case.
            Select Case Math.Max(DtPreview.SelectedIndex, 0)
                Case 1
                    vista = "la vista previa se muestra siempre en tamaño ticket"
                Case 2
                    vista = "la vista previa se muestra siempre en A4"
                Case Else
                    ' For "same as print", only paper id 3 is described as A4, and every other id
                    ' is described as ticket.
                    vista = If(idPapel = 3, "la vista previa se muestra en A4", "la vista previa se muestra en tamaño ticket")
            End Select

            Dim pista As String = ""
            ' The line-spacing hint is added only on the ESC/POS path.
            If escPos AndAlso DtModo IsNot Nothing AndAlso DtModo.SelectedIndex >= 0 Then
                pista = If(DtModo.SelectedIndex = 1,
                           " con interlineado Normal (más separado)",
                           " con interlineado Condensado")
            End If

            ' Example: "Al emitir: se imprime en «X» por ESC/POS directo con interlineado
            ' Condensado (80mm, 2 copias); la vista previa se muestra en tamaño ticket."
            LblResumenImp.Text = alerta &
                "Al emitir: se imprime en «" & impresora & "» " & metodo & pista & " " &
                "(" & DtTamPaper.Text & ", " & copias & " copia" & If(copias = 1, "", "s") & "); " & vista & "."
            ' When there is an alert, the text switches from gray to amber.
            LblResumenImp.ForeColor = If(alerta = "", Color.FromArgb(70, 70, 70), Color.FromArgb(176, 96, 16))
        Catch
            ' Any exception, such as one from a helper call, leaves the label empty so it never
            ' shows stale text.
            LblResumenImp.Text = ""
        End Try
    End Sub

    ' Imprime una tira de prueba directo (ESC/POS) en la impresora elegida,
    ' sin pasar por el proceso de generación de comprobantes.
    Private Sub CmdProbarImp_Click(sender As Object, e As EventArgs) Handles CmdProbarImp.Click
        Dim impresora As String = DtPrinter.Text.Trim()
        If impresora.Length = 0 Then
            MsgBox("Elija una impresora antes de probar.", MsgBoxStyle.Exclamation, "NANO Invoice")
            Exit Sub
        End If

        Dim idPapel As Integer = CInt(Val(DtTamPaper.SelectedValue?.ToString))
        ' This is the same ESC/POS test the summary uses. Everything else goes through the PDF
        ' path and cannot be tested here.
        If Not ChkOnly.Checked AndAlso Not EsFormatoEscPos(idPapel) Then
            MsgBox("La prueba directa solo aplica a los formatos ESC/POS." & vbCrLf & vbCrLf &
                   "Para los demás el comprobante se genera como PDF y se imprime con el controlador de Windows, que ya se puede probar desde la propia impresora.",
                   MsgBoxStyle.Information, "NANO Invoice")
            Exit Sub
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            ' The width is 42 characters only for paper 4. Any other id, including 5 or a common
            ' size with the box checked, uses 63.
            Dim ancho As Integer = If(idPapel = 4, 42, 63)
            ' The strip is condensed unless Normal is selected, which matches how the save maps
            ' DtModo.
            Dim condensado As Boolean = (DtModo Is Nothing OrElse DtModo.SelectedIndex <> 1)
            ImprimirTiraDePrueba(impresora, ancho, condensado)
            MsgBox("Se envió la tira de prueba a «" & impresora & "».", MsgBoxStyle.Information, "NANO Invoice")
        Catch ex As Exception
            ' The error is logged with the printer name as context and then shown to the user.
            EventLogHelper.LogError("Terminal.ProbarImpresion", ex, impresora)
            MsgBox("No se pudo imprimir la prueba:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "NANO Invoice")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ' Texto a inspeccionar junto con la impresora: si algo (fuente del
    ' equipo, controlador) deja la regla más corta que el rollo, el borde
    ' quedará sin rayar y se ve aquí tal cual sale el papel.
    Private Sub ImprimirTiraDePrueba(impresora As String, ancho As Integer, Optional condensado As Boolean = True)
        ' ESC ! n selects the ESC/POS print mode, and the strip switches between these two modes
        ' around the title.
        Dim dobleOn As String = Chr(27) & "!" & Chr(5)
        Dim dobleOff As String = Chr(27) & "!" & Chr(9)
        ' Condensed uses ESC 3 with a fixed spacing value, and Normal sends ESC 2, the printer's
        ' default spacing.
        Dim lineHeight As String = If(condensado, Chr(27) & "3" & Chr(24), Chr(27) & "2")

        Eprint.PrinterName = impresora
        ' StartPrint and EndPrint bracket the job. The Finally block below ends it even when
        ' printing throws.
        Eprint.StartPrint()
        Try
            Eprint.PrintA(Chr(27) & "@") ' Inicializa la impresora
            Eprint.PrintA(Chr(28) & ".") ' Cancela modo Kanji
            Eprint.PrintA(lineHeight)

            ' --- Página de códigos y fuente ---
            Eprint.PrintA(Chr(27) & Chr(116) & Chr(2))   ' Code page 850
            Eprint.PrintA(dobleOn)

            ' --- Logo en modo raster, reducido al 58% del ancho ---
            Eprint.PrintA(Chr(27) & "a" & Chr(0))        ' Alinear: izquierda
            Try
                Dim rutaLogo As String = My.Application.Info.DirectoryPath + "\Logos\RalraLio.png"
                If IO.File.Exists(rutaLogo) Then
                    ' The logo width in dots is 58% of the 58mm or 80mm dot width, chosen from
                    ' ancho. A missing file or a logo error is skipped, and the strip still
                    ' prints.
                    Eprint.PrintLogoEscPosRaster(rutaLogo, CInt((If(ancho <= 42, Eprint.PUNTOS_58MM, Eprint.PUNTOS_80MM)) * 0.58))
                    Eprint.Print("")
                End If
            Catch
            End Try
            ' The rule is exactly ancho dashes, so a rule that stops short shows that the width
            ' does not fit the roll.
            Eprint.Print(New String("-"c, ancho))
            ' The title leaves double mode, is centered with ESC a "1", and then turns double mode
            ' back on.
            Eprint.Print(dobleOff & Chr(27) & "a1" & "PRUEBA DE IMPRESIÓN" & dobleOn)
            ' Alignment returns to the left for the detail lines.
            Eprint.PrintA(Chr(27) & "a" & Chr(0))
            Eprint.Print(New String("-"c, ancho))
            Eprint.Print("Impresora: " & impresora)
            Eprint.Print("Terminal : " & My.Computer.Name)
            Eprint.Print("Fecha    : " & Now.ToString("dd/MM/yyyy HH:mm:ss"))
            Eprint.Print("Ancho    : " & ancho & " caracteres")
            Eprint.Print(New String("-"c, ancho))
            Eprint.Print("Acentos  : ÁÉÍÓÚ áéíóú Ññ ¿¡ °")
            Eprint.Print("Números  : S/ 1,234.56")
            Eprint.Print(New String("-"c, ancho))
            Eprint.Print("La regla de arriba debe llegar justo al borde del papel.")
            ' Default spacing is restored before the feed and cut.
            Eprint.PrintA(Chr(27) & "2")
            Eprint.PrintA(Chr(27) & "d" & Chr(6))     ' Avanza 6 líneas
            Eprint.PrintA(Chr(27) & "i" & vbCrLf)     ' Comando corta papel (algunos equipos no lo atiende)
        Finally
            ' Errors from EndPrint are swallowed, so any exception raised while printing still
            ' reaches CmdProbarImp_Click.
            Try : Eprint.EndPrint(True) : Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' The parameter is untyped and used late-bound, so it works with the combo passed in. The
    ''' leading empty item means "no printer", which the summary and the save treat as missing.
    ''' </summary>
    Private Sub PrintersCarga(ByVal sender)
        sender.Items.clear()
        sender.Items.Add("")
        For i As Integer = 0 To Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            sender.Items.Add(System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(i).ToString)
        Next
    End Sub
    Public Sub Cargar(ID As Integer, Tipdoc As String)
        Dim carga As New DataSet
        Call Conexion.Cargar_Combo(DtTipDoc, "Select id, Descripcion from tbl_tipcomp where facturacion IN(1,9)") 'carga combos tipo
        Call Conexion.Cargar_Combo(DtAlmacen, "Select id, Descripcion from tbl_almacenes where estado=1")
        Call Conexion.Cargar_Combo(DtLp, "Select id, Descripcion from tbl_listapreciosh where estado=1")
        ' The terminal row is found by id and tipdoc. Its columns are read by position below, so
        ' the column order of tbl_terminales defines the mapping.
        carga = BDTools.CargaDS("select * from tbl_terminales where id=" & ID & " and tipdoc='" & SqlTexto(Tipdoc) & "' ")
        Call Conexion.Cargar_Combo(DtTipoPrinter, "Select id, Descripcion from tbl_imptipo")        'carga combos Impresoras
        Call Conexion.Cargar_Combo(DtTamPaper, "Select id, Descripcion from tbl_imppaper")
        Call PrintersCarga(DtPrinter)

        ' Fields are filled only when exactly one row is found. Otherwise the form stays blank for
        ' a new terminal.
        If carga.Tables(0).Rows.Count = 1 Then
            DtTipDoc.SelectedValue = carga.Tables(0).Rows(0).Item(1)
            TxtDato0.Text = carga.Tables(0).Rows(0).Item(0).ToString
            ' The id is part of the key that the save's upsert matches on, so it is locked once
            ' loaded.
            TxtDato0.Enabled = False
            TxtDato1.Text = carga.Tables(0).Rows(0).Item(2).ToString
            TxtDato2.Text = carga.Tables(0).Rows(0).Item(3).ToString
            TxtDato3.Text = carga.Tables(0).Rows(0).Item(4).ToString
            TxtDato4.Text = carga.Tables(0).Rows(0).Item(5).ToString
            DtAlmacen.SelectedValue = carga.Tables(0).Rows(0).Item(6)
            TxtTelefono.Text = carga.Tables(0).Rows(0).Item(7).ToString
            DtLp.SelectedValue = carga.Tables(0).Rows(0).Item(8)
            ' The stored state text is converted to Boolean for the check box.
            ChkEstado.Checked = carga.Tables(0).Rows(0).Item(9).ToString
            Dim Cargaimp As New DataSet
            ' Only the row for this computer's name is read, so each machine keeps its own printer
            ' setup.
            Cargaimp = BDTools.CargaDS("select Impresora, Tipo, Papel, Driver, IFNULL(Preview,0) Preview from tbl_imprinters where td='" & DtTipDoc.SelectedValue & "' and serie=" & ID & " and terminal='" & My.Computer.Name & "'")
            If Cargaimp.Tables(0).Rows.Count = 1 Then
                DtPrinter.Text = Cargaimp.Tables(0).Rows(0).Item(0).ToString
                DtTipoPrinter.SelectedValue = Cargaimp.Tables(0).Rows(0).Item(1)
                ' Setting the paper size runs DtTamPaper_SelectedIndexChanged, which sets the
                ' check box from the size.
                DtTamPaper.SelectedValue = Cargaimp.Tables(0).Rows(0).Item(2)
                ' Driver then sets the check box. If it differs from the size,
                ' ChkOnly_CheckedChanged moves the paper: stored paper 1 with Driver 1 ends on
                ' paper 4.
                ChkOnly.Checked = Cargaimp.Tables(0).Rows(0).Item(3)
                Dim nPreview As Integer = 0
                ' Formato de vista previa, si la columna "Preview" viene con valor
                If Cargaimp.Tables(0).Columns.Contains("Preview") AndAlso
                        Not IsDBNull(Cargaimp.Tables(0).Rows(0)("Preview")) Then
                    ' Val tolerates odd text, and non-numeric values become 0.
                    nPreview = CInt(Val(Cargaimp.Tables(0).Rows(0)("Preview").ToString))
                End If
                ' Out-of-range values are ignored. DtPreview is filled first so the index is
                ' restored even if Cargar runs before Load.
                CargarFormatosVistaPrevia()
                If nPreview >= 0 AndAlso nPreview < DtPreview.Items.Count Then
                    DtPreview.SelectedIndex = nPreview
                End If
            End If
            Cargaimp.Dispose()
            ' The mode items must exist before DtModo.SelectedIndex is set from the Condensado
            ' column.
            CargarModos()
            ' Modo de impresión de la terminal (condensado / normal), si ya
            ' está migrado; '0' = normal, '1' o nada = condensado.
            If HayColCondensado() Then
                Dim cm As String = Conexion.BuscarDato("SELECT IFNULL(Condensado,1) FROM tbl_imprinters WHERE td='" & DtTipDoc.SelectedValue & "' AND serie=" & ID & " AND terminal='" & My.Computer.Name.Replace("'", "''") & "' LIMIT 1", 0)
                DtModo.SelectedIndex = If(cm = "0", 1, 0)
            End If
            ActualizarResumenImpresion()
            ' Tamaño de Letra y Nro de Copias
            Dim papelOK As String = If(DtTamPaper.SelectedValue Is Nothing, "", DtTamPaper.SelectedValue.ToString().Trim())
            ' Only a numeric paper id is placed into the query.
            If papelOK.Length > 0 AndAlso IsNumeric(papelOK) Then
                Dim cargatam As DataSet = BDTools.CargaDS("select id,copias,fuente from tbl_imppaper where id=" & papelOK)
                If cargatam IsNot Nothing AndAlso cargatam.Tables.Count > 0 AndAlso cargatam.Tables(0).Rows.Count = 1 Then
                    ' Copies and font size belong to the paper-size row, so every terminal that
                    ' uses that size shares them.
                    ducop.Text = CInt(cargatam.Tables(0).Rows(0).Item(1))
                    dutam.Text = CInt(cargatam.Tables(0).Rows(0).Item(2))
                End If
                If cargatam IsNot Nothing Then cargatam.Dispose()
            End If
        End If
        carga.Dispose()
    End Sub
    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        If TxtDato0.Text.Trim.Length = 0 Then
            MsgBox("Indique una numero de terminal", MsgBoxStyle.Critical, "NANO Invoice")
            Exit Sub
        End If
        If DtPrinter.Text.Trim.Length = 0 Then
            MsgBox("Indique una Impresora para la emision del comprobante", MsgBoxStyle.Critical, "NANO Invoice")
            Exit Sub
        End If
        ' Any empty required field stops the save with a message, and nothing is written.
        If TxtDato0.Text.Trim.Length = 0 Then
            MsgBox("Indique una numero de terminal", MsgBoxStyle.Critical, "NANO Invoice")
            Exit Sub
        End If
        If DtTipoPrinter.Text.Trim.Length = 0 Then
            MsgBox("Indique un tipo de impresora", MsgBoxStyle.Critical, "NANO Invoice")
            Exit Sub
        End If
        If DtTamPaper.Text.Trim.Length = 0 Then
            MsgBox("Indique un tamaño de papel para la impresora", MsgBoxStyle.Critical, "NANO Invoice")
            Exit Sub
        End If
        If DtTipDoc.Text.Trim.Length = 0 Then
            MsgBox("Indique un tipo de documento", MsgBoxStyle.Critical, "Prirorio Negocios")
            Exit Sub
        End If
        If DtLp.Text.Trim.Length = 0 Then
            MsgBox("Indique una lista de precios", MsgBoxStyle.Critical, "Prirorio Negocios")
            Exit Sub
        End If
        ' This is an upsert on the terminal key. Correlativo is written only in the update branch,
        ' so a newly inserted row does not get it from this statement.
        BDTools.UpdateRegistrosS("INSERT INTO tbl_terminales (id, tipdoc, Descripcion, Direccion, Contacto, id_almacen, Telefonos, ListPrecios, Estado) VALUES ('" & SqlTexto(TxtDato0.Text) & "', '" & DtTipDoc.SelectedValue & "', '" & SqlTexto(TxtDato2.Text) & "', '" & SqlTexto(TxtDato3.Text) & "', '" & SqlTexto(TxtDato4.Text) & "', " & DtAlmacen.SelectedValue & ", '" & SqlTexto(TxtTelefono.Text) & "', " & DtLp.SelectedValue & ", " & IIf(ChkEstado.Checked, 1, 0) & ") ON DUPLICATE KEY UPDATE Correlativo=" & CLng(Val(TxtDato1.Text)) & ",Descripcion='" & SqlTexto(TxtDato2.Text) & "',Direccion='" & SqlTexto(TxtDato3.Text) & "',id_almacen=" & DtAlmacen.SelectedValue & ",Contacto='" & SqlTexto(TxtDato4.Text) & "',Telefonos='" & SqlTexto(TxtTelefono.Text) & "',ListPrecios=" & DtLp.SelectedValue & ",Estado=" & IIf(ChkEstado.Checked, 1, 0) & " ")
        ' The printer row is keyed by document type, series and this computer's name. Driver
        ' stores the check box, and Preview stores the preview index clamped to 0.
        BDTools.UpdateRegistrosS("INSERT INTO tbl_imprinters (TD, Serie, Terminal, Impresora, Tipo, Papel, Driver, Preview) VALUES ('" & DtTipDoc.SelectedValue & "', " & CLng(Val(TxtDato0.Text)) & ", '" & My.Computer.Name & "', '" & SqlTexto(DtPrinter.Text) & "', " & DtTipoPrinter.SelectedValue & "," & DtTamPaper.SelectedValue & "," & IIf(ChkOnly.Checked, 1, 0) & "," & Math.Max(DtPreview.SelectedIndex, 0) & ")  ON DUPLICATE KEY UPDATE Impresora='" & SqlTexto(DtPrinter.Text) & "', Tipo=" & DtTipoPrinter.SelectedValue & ", Papel=" & DtTamPaper.SelectedValue & ", Driver=" & IIf(ChkOnly.Checked, 1, 0) & ", Preview=" & Math.Max(DtPreview.SelectedIndex, 0) & "")
        ' Modo de impresión de la terminal (condensado / normal), sólo si la
        ' columna ya existe (no romper en equipos no migrados).
        If HayColCondensado() Then
            ' This runs after the upsert above so the row exists. Normal (index 1) stores 0, and
            ' anything else stores 1.
            BDTools.UpdateRegistrosS("UPDATE tbl_imprinters SET Condensado=" & If(DtModo.SelectedIndex = 1, 0, 1) &
                                     " WHERE TD='" & DtTipDoc.SelectedValue & "' AND Serie=" & CLng(Val(TxtDato0.Text)) &
                                     " AND Terminal='" & My.Computer.Name.Replace("\", "\\") & "'")
        End If
        ' Copies and font size are upserted by paper id, which changes them for every terminal
        ' that uses this size.
        BDTools.UpdateRegistrosS("INSERT INTO tbl_imppaper (id,Copias, Fuente) VALUES (" & DtTamPaper.SelectedValue & "," & CLng(Val(ducop.Text)) & "," & CLng(Val(dutam.Text)) & ")  ON DUPLICATE KEY UPDATE copias=" & CLng(Val(ducop.Text)) & ",fuente=" & CLng(Val(dutam.Text)) & "")

        ' The form closes only after all the writes have been issued.
        Me.Close()
    End Sub
End Class
