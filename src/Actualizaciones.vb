' Two dialogs drive schema updates through ActualizadorEsquema and OrquestadorEsquema. In
' frmActualizarEsquema, Buscar runs when the form is shown and fills _pendientes and the
' Pendientes list. Aplicar later applies that same list and writes each result back onto the row
' with the same index. frmOrquestadorEsquema runs Orquestar on a background thread and streams log
' lines through Escribir, which moves them onto the UI thread. The form cannot be closed while
' _corriendo is set. When the run ends, Terminado prints a summary and can start a second run with
' _sinTope enabled.
Option Strict Off

Partial Public Class frmActualizarEsquema
    Inherits Form

    ''' <summary>
    ''' Holds the result of the last successful search, in the order Buscar added rows to lst.
    ''' Aplicar depends on that order. The apply button is enabled only after a search that found
    ''' something, so Aplicar never works from an empty list.
    ''' </summary>
    Private _pendientes As List(Of ActualizadorEsquema.ScriptRemoto)

    ' Paleta: navy corporativo, fondo blanco.
    Private Shared ReadOnly Navy As Color = Color.FromArgb(44, 62, 80)

    Public Sub New()
        Me.Text = "Actualizaciones de esquema"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(720, 460)
        Me.BackColor = Color.White
        Me.Font = New Font("Segoe UI", 9.0F)

        ' --- Banda de título (navy) ---
        Dim pTit As New Panel() With {.Dock = DockStyle.Top, .Height = 46, .BackColor = Navy}
        pTit.Controls.Add(New Label() With {.Text = "Actualizaciones de esquema", .Dock = DockStyle.Fill,
                          .ForeColor = Color.White, .Font = New Font("Segoe UI Semibold", 13.0F, FontStyle.Bold),
                          .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(14, 0, 0, 0)})

        ' --- Estado (bajo el título) ---
        lblEstado = New Label() With {.Dock = DockStyle.Top, .Height = 30, .Padding = New Padding(14, 7, 8, 0),
                    .ForeColor = Navy, .Font = New Font("Segoe UI", 9.5F), .Text = "Buscando actualizaciones…"}

        ' --- Pestañas: Pendientes (archivos por aplicar) y Recientes (historial) ---
        lst = New ListView() With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
              .GridLines = True, .HideSelection = True, .Font = New Font("Segoe UI", 8.5F)}
        ' Although the first header reads Fecha, Buscar fills these columns with the script's
        ' Carpeta, Archivo and Mensaje. Aplicar then overwrites column index 2 with each result.
        lst.Columns.Add("Fecha", 90)
        lst.Columns.Add("Archivo", 270)
        lst.Columns.Add("Descripción", 320)

        lstRec = New ListView() With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
                 .GridLines = True, .HideSelection = True, .Font = New Font("Segoe UI", 8.5F), .ShowItemToolTips = True}
        ' CargarRecientes fills these columns with the date, the shortened file path, the
        ' classified status and the user plus machine.
        lstRec.Columns.Add("Aplicada", 125)
        lstRec.Columns.Add("Actualización", 285)
        lstRec.Columns.Add("Estado", 100)
        lstRec.Columns.Add("Por (equipo)", 175)

        tpPend = New TabPage("Pendientes") With {.Padding = New Padding(0), .BackColor = Color.White}
        tpPend.Controls.Add(lst)
        tpRec = New TabPage("Recientes") With {.Padding = New Padding(0), .BackColor = Color.White}
        tpRec.Controls.Add(lstRec)

        tabs = New TabControl() With {.Dock = DockStyle.Fill, .Font = New Font("Segoe UI", 9.0F)}
        tabs.TabPages.Add(tpPend)
        tabs.TabPages.Add(tpRec)

        ' --- Botonera (abajo) ---
        Dim bar As New Panel() With {.Dock = DockStyle.Bottom, .Height = 48, .BackColor = Color.FromArgb(245, 247, 250)}

        ' Starts disabled. Only Buscar turns it on, after finding at least one pending script.
        btnAplicar = New Button() With {.Text = "Aplicar actualizaciones", .Dock = DockStyle.Right, .Width = 190,
                                        .FlatStyle = FlatStyle.Flat, .BackColor = Navy, .ForeColor = Color.White,
                                        .Font = New Font("Segoe UI Semibold", 9.5F), .Enabled = False,
                                        .Cursor = Cursors.Hand}
        btnAplicar.FlatAppearance.BorderSize = 0
        AddHandler btnAplicar.Click, AddressOf Aplicar

        btnBuscar = New Button() With {.Text = "↻ Volver a buscar", .Dock = DockStyle.Right, .Width = 140,
                                       .FlatStyle = FlatStyle.Flat, .BackColor = Color.White, .ForeColor = Navy,
                                       .Cursor = Cursors.Hand}
        btnBuscar.FlatAppearance.BorderColor = Color.FromArgb(210, 216, 224)
        ' A lambda is used because Buscar takes no sender or event arguments.
        AddHandler btnBuscar.Click, Sub() Buscar()

        Dim btnCerrar As New Button() With {.Text = "Cerrar", .Dock = DockStyle.Left, .Width = 90,
                                            .FlatStyle = FlatStyle.Flat, .BackColor = Color.White, .ForeColor = Navy,
                                            .Cursor = Cursors.Hand}
        btnCerrar.FlatAppearance.BorderColor = Color.FromArgb(210, 216, 224)
        AddHandler btnCerrar.Click, Sub() Me.Close()

        ' Under the docking order described below, Cerrar takes the left edge and Buscar the far
        ' right, with Aplicar to its left. The empty Fill panel takes the gap between them.
        bar.Controls.Add(New Panel() With {.Dock = DockStyle.Fill})
        bar.Controls.Add(btnAplicar)
        bar.Controls.Add(btnBuscar)
        bar.Controls.Add(btnCerrar)

        ' --- Orden de acoplado: el último agregado se acopla primero
        '     (bar, título, estado) y el Centro (tabs) ocupa el resto. ---
        Me.Controls.Add(tabs)
        Me.Controls.Add(lblEstado)
        Me.Controls.Add(pTit)
        Me.Controls.Add(bar)

        ' The search runs on Shown rather than in the constructor, so the dialog is already
        ' visible while the repository is queried.
        AddHandler Me.Shown, Sub() Buscar()
    End Sub

    ' Carga en la pestaña "Recientes" las últimas actualizaciones aplicadas al
    ' esquema (con el estado, color, y el equipo/fecha).
    Private Sub CargarRecientes()
        ' EndUpdate sits in Finally so the list repaints even if LeerRecientes throws. The
        ' exception is not caught here and reaches the caller.
        lstRec.BeginUpdate()
        Try
            lstRec.Items.Clear()
            For Each a As ActualizadorEsquema.VersionAplicada In ActualizadorEsquema.LeerRecientes(60)
                Dim msgL As String = If(a.Mensaje, "").Trim()
                Dim est As String
                Dim col As Color
                ' Any Resultado other than "OK" counts as an error, whatever the message says. For
                ' OK rows, the trimmed message prefix decides the label, ignoring case. For
                ' example, Mensaje "  omitido: x" becomes "– Omitida" in grey, and a Nothing
                ' message becomes "✓ Aplicada".
                If a.Resultado <> "OK" Then
                    est = "✗ Error" : col = Color.FromArgb(192, 57, 43)
                ElseIf msgL.StartsWith("LINEA BASE", StringComparison.OrdinalIgnoreCase) Then
                    est = "• Línea base" : col = Color.FromArgb(120, 120, 120)
                ElseIf msgL.StartsWith("OMITIDO", StringComparison.OrdinalIgnoreCase) Then
                    est = "– Omitida" : col = Color.FromArgb(120, 120, 120)
                ElseIf msgL.StartsWith("YA ESTABA", StringComparison.OrdinalIgnoreCase) Then
                    est = "• Ya estaba" : col = Color.FromArgb(120, 120, 120)
                Else
                    est = "✓ Aplicada" : col = Color.FromArgb(39, 120, 70)
                End If

                ' Replace removes "Estructura/" wherever it occurs, not only as a prefix. For
                ' example, "Estructura/a.sql" becomes "a.sql".
                Dim archCorto As String = a.Archivo.Replace("Estructura/", "")
                Dim it As New ListViewItem(a.Fecha.ToString("dd/MM/yyyy HH:mm"))
                it.SubItems.Add(archCorto)
                it.SubItems.Add(est)
                ' Equipo is read with .Length, so it must not be Nothing. For example, Por "admin"
                ' and Equipo "PC01" give "admin (PC01)".
                it.SubItems.Add(If(a.Equipo.Length > 0, a.Por & " (" & a.Equipo & ")", a.Por))
                it.ForeColor = col
                ' The tooltip holds the full folder and file path, plus the first 300 characters
                ' of the message on a second line.
                it.ToolTipText = a.Carpeta & "/" & a.Archivo & If(msgL.Length > 0, vbCrLf & msgL.Substring(0, Math.Min(300, msgL.Length)), "")
                lstRec.Items.Add(it)
            Next
        Finally
            lstRec.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' The UI is reset first so a failed or empty search never leaves old rows or an enabled apply
    ''' button behind. History is reloaded before the configuration check, so it shows even when no
    ''' repository is set.
    ''' </summary>
    Private Sub Buscar()
        lst.Items.Clear()
        btnAplicar.Enabled = False
        tpPend.Text = "Pendientes"
        CargarRecientes()

        If Not ActualizadorEsquema.EstaConfigurado() Then
            lblEstado.Text = "No hay repositorio configurado (schema_repo_url)."
            lblEstado.ForeColor = Color.FromArgb(192, 57, 43)
            tabs.SelectedTab = tpRec
            Exit Sub
        End If

        lblEstado.Text = "Buscando actualizaciones…"
        lblEstado.ForeColor = Navy
        Cursor = Cursors.WaitCursor
        Try
            ' _pendientes is replaced only when the call succeeds. If it throws, the old list
            ' stays, but the apply button remains disabled.
            _pendientes = ActualizadorEsquema.BuscarPendientes()

            If _pendientes.Count = 0 Then
                lblEstado.Text = "✓ El esquema está al día. No hay actualizaciones pendientes."
                lblEstado.ForeColor = Color.FromArgb(39, 120, 70)
                ' With nothing pending, the history tab is shown instead.
                tabs.SelectedTab = tpRec
                Exit Sub
            End If

            tpPend.Text = String.Format("Pendientes ({0})", _pendientes.Count)
            tabs.SelectedTab = tpPend
            For Each s In _pendientes
                ' One row is added per script, in list order. Aplicar maps results back to rows by
                ' this index.
                Dim it As New ListViewItem(s.Carpeta)
                it.SubItems.Add(s.Archivo)
                it.SubItems.Add(s.Mensaje)
                lst.Items.Add(it)
            Next
            lblEstado.Text = String.Format("{0} actualización(es) pendiente(s) para este esquema.", _pendientes.Count)
            lblEstado.ForeColor = Navy
            btnAplicar.Enabled = True
        Catch ex As Exception
            lblEstado.Text = "No se pudo consultar el repositorio: " & ex.Message
            lblEstado.ForeColor = Color.FromArgb(192, 57, 43)
            tabs.SelectedTab = tpRec
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs synchronously on the UI thread. The progress callback calls Refresh so the label
    ''' repaints while the message loop is blocked.
    ''' </summary>
    Private Sub Aplicar(sender As Object, e As EventArgs)
        If _pendientes Is Nothing OrElse _pendientes.Count = 0 Then Exit Sub
        If MessageBox.Show(Me, String.Format("Se aplicarán {0} actualización(es) al esquema activo.", _pendientes.Count) & vbCrLf & vbCrLf &
                           "Se recomienda tener un respaldo reciente. ¿Continuar?",
                           "Aplicar actualizaciones", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub

        ' Only btnBuscar is re-enabled in Finally. Applying again therefore requires a new search,
        ' which rebuilds _pendientes.
        btnAplicar.Enabled = False
        btnBuscar.Enabled = False
        Cursor = Cursors.WaitCursor
        Try
            Dim res As List(Of ActualizadorEsquema.ResultadoScript) = ActualizadorEsquema.AplicarPendientes(_pendientes,
                Sub(msg)
                    lblEstado.Text = msg
                    lblEstado.Refresh()
                End Sub)

            ' These counts feed the success summary. fallo is the first result in Fallo state, or
            ' Nothing if there is none.
            Dim ok As Integer = res.Where(Function(r) r.Estado = ActualizadorEsquema.EstadoAplicacion.OK).Count
            Dim yaEs As Integer = res.Where(Function(r) r.Estado = ActualizadorEsquema.EstadoAplicacion.YaEstaba).Count
            Dim omi As Integer = res.Where(Function(r) r.Estado = ActualizadorEsquema.EstadoAplicacion.Omitido).Count
            Dim fallo As ActualizadorEsquema.ResultadoScript = res.FirstOrDefault(Function(r) r.Estado = ActualizadorEsquema.EstadoAplicacion.Fallo)

            ' Refleja el resultado de cada script en la lista.
            For i As Integer = 0 To lst.Items.Count - 1
                ' If there are fewer results than rows, the extra rows keep their original
                ' description.
                If i < res.Count Then
                    Dim r = res(i)
                    ' For example, OK with an empty Mensaje shows "✓ Aplicada", while OK with
                    ' Mensaje "x" shows "✓ Aplicada — x".
                    lst.Items(i).SubItems(2).Text = TextoDe(r.Estado) & If((Not r.Mensaje Is Nothing AndAlso r.Mensaje.Length > 0), " — " & r.Mensaje, "")
                    lst.Items(i).ForeColor = ColorDe(r.Estado)
                End If
            Next

            If fallo IsNot Nothing Then
                lblEstado.Text = String.Format("Se detuvo en un error: {0}. {1}", fallo.Script.Archivo, fallo.Mensaje)
                lblEstado.ForeColor = Color.FromArgb(192, 57, 43)
                MessageBox.Show(Me, "La actualización se detuvo por un error:" & vbCrLf & vbCrLf & fallo.Mensaje,
                                "Error al aplicar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                lblEstado.Text = String.Format("✓ Listo. {0} aplicada(s), {1} ya estaba(n), {2} omitida(s).", ok, yaEs, omi)
                lblEstado.ForeColor = Color.FromArgb(39, 120, 70)
                MessageBox.Show(Me, "Actualización completada.", "Actualizaciones de esquema", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' An exception from AplicarPendientes only updates the label. No message box appears
            ' and no rows are changed.
            lblEstado.Text = "Error: " & ex.Message
            lblEstado.ForeColor = Color.FromArgb(192, 57, 43)
        Finally
            Cursor = Cursors.Default
            btnBuscar.Enabled = True
            ' History is reloaded after every attempt, successful or not, so the latest recorded
            ' runs appear.
            CargarRecientes()
        End Try
    End Sub

    ''' <summary>
    ''' Any state other than the three named ones, Fallo included, maps to "✗ Error".
    ''' </summary>
    Private Shared Function TextoDe(est As ActualizadorEsquema.EstadoAplicacion) As String
        Select Case est
            Case ActualizadorEsquema.EstadoAplicacion.OK : Return "✓ Aplicada"
            Case ActualizadorEsquema.EstadoAplicacion.YaEstaba : Return "• Ya estaba"
            Case ActualizadorEsquema.EstadoAplicacion.Omitido : Return "– Omitida (módulo no instalado)"
            Case Else : Return "✗ Error"
        End Select
    End Function

    ''' <summary>
    ''' Only OK gets green and only Fallo gets red; all other states are grey. These are the same
    ''' colours CargarRecientes uses.
    ''' </summary>
    Private Shared Function ColorDe(est As ActualizadorEsquema.EstadoAplicacion) As Color
        Select Case est
            Case ActualizadorEsquema.EstadoAplicacion.OK : Return Color.FromArgb(39, 120, 70)
            Case ActualizadorEsquema.EstadoAplicacion.Fallo : Return Color.FromArgb(192, 57, 43)
            Case Else : Return Color.FromArgb(120, 120, 120)
        End Select
    End Function
End Class

' ============================================================
'  NIVELACIÓN DE LA BASE DE DATOS DE TODO EL SERVIDOR
'   Matriz → empresas → sociedades, en un hilo de fondo con
'   bitácora y confirmación previa.
' ============================================================
Partial Public Class frmOrquestadorEsquema
    Inherits Form

    ''' <summary>
    ''' True from the confirmed start until Terminado runs on the UI thread. While true, it blocks
    ''' closing the form, the Cerrar button and a second start.
    ''' </summary>
    Private _corriendo As Boolean = False
    ''' <summary>
    ''' Passed to Orquestar. It becomes True only after the user confirms in Terminado and then
    ''' stays True for later runs of this form instance.
    ''' </summary>
    Private _sinTope As Boolean = False

    Public Sub New()
        Construir()
    End Sub

    Private Sub Construir()
        Me.Text = "Nivelar base de datos — todo el servidor"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Size = New Size(780, 560)
        Me.MinimumSize = New Size(640, 460)
        Me.Font = New Font("Segoe UI", 9.0F)

        _lblEstado.Dock = DockStyle.Top
        _lblEstado.Height = 70
        _lblEstado.Padding = New Padding(12, 10, 12, 6)
        _lblEstado.ForeColor = Color.FromArgb(70, 70, 70)
        _lblEstado.Text = "Aplica correctores, repara rutinas de colación y nivela la estructura en la matriz, cada empresa y sociedades de ESTE servidor (orden: matriz → empresas → sociedades)." & vbCrLf &
            "Cierra el POS en las demás terminales y ten un respaldo reciente. Puede tardar varios minutos."

        _log.Dock = DockStyle.Fill
        _log.Multiline = True
        _log.ReadOnly = True
        _log.ScrollBars = ScrollBars.Vertical
        _log.BackColor = Color.FromArgb(20, 30, 45)
        _log.ForeColor = Color.Gainsboro
        _log.Font = New Font("Consolas", 9.0F)
        _log.WordWrap = False

        Dim bar As New Panel() With {.Dock = DockStyle.Bottom, .Height = 50, .Padding = New Padding(12, 9, 12, 9)}
        _btnIniciar.Text = "Iniciar"
        _btnIniciar.Dock = DockStyle.Right
        _btnIniciar.Width = 140
        AddHandler _btnIniciar.Click, AddressOf Iniciar
        Dim sp As New Panel() With {.Dock = DockStyle.Right, .Width = 10}
        _btnCerrar.Text = "Cerrar"
        _btnCerrar.Dock = DockStyle.Right
        _btnCerrar.Width = 110
        ' A click is ignored while a run is active, in addition to the button being disabled.
        AddHandler _btnCerrar.Click, Sub()
                                         If Not _corriendo Then Me.Close()
                                     End Sub
        bar.Controls.Add(_btnIniciar)
        bar.Controls.Add(sp)
        bar.Controls.Add(_btnCerrar)

        ' This also stops closing from the title bar or keyboard while the background thread is
        ' working.
        AddHandler Me.FormClosing, Sub(s, e)
                                       If _corriendo Then e.Cancel = True
                                   End Sub

        ' Orden de acoplado: el último agregado se acopla primero (estado y
        ' botonera) y el Fill (bitácora) ocupa el resto.
        Me.Controls.Add(_log)
        Me.Controls.Add(bar)
        Me.Controls.Add(_lblEstado)
    End Sub

    ''' <summary>
    ''' Orquestar calls this from the worker thread. Off the UI thread, the method queues itself
    ''' with BeginInvoke, which does not block, and ignores failures such as a destroyed handle. On
    ''' the UI thread it appends the line directly.
    ''' </summary>
    Private Sub Escribir(t As String)
        If _log.IsDisposed Then Exit Sub
        If _log.InvokeRequired Then
            Try : _log.BeginInvoke(New Action(Of String)(AddressOf Escribir), t) : Catch : End Try
        Else
            _log.AppendText(t & vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Also called from Terminado with Nothing arguments to start a run without a tope.
    ''' </summary>
    Private Sub Iniciar(sender As Object, e As EventArgs)
        If _corriendo Then Exit Sub
        If MessageBox.Show(Me,
                "Se va a nivelar la base de datos de todo el servidor (matriz, empresas y sociedades)." & vbCrLf & vbCrLf &
                "• Cierra el POS en TODAS las terminales." & vbCrLf &
                "• Ten un respaldo reciente (es dato fiscal / de caja)." & vbCrLf &
                "• Puede tardar varios minutos; no cierres esta ventana mientras corre." & vbCrLf & vbCrLf &
                "¿Continuar?", "Nivelar base de datos", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub

        ' The flag is set before the thread starts, so a close attempt during startup is already
        ' blocked.
        _corriendo = True
        _btnIniciar.Enabled = False
        _btnCerrar.Enabled = False
        _log.Clear()

        ' Errors from Orquestar are logged, and res stays Nothing. Terminado is still posted, so
        ' _corriendo is always cleared unless the form can no longer accept BeginInvoke.
        Dim h As New System.Threading.Thread(
            Sub()
                Dim res As List(Of OrquestadorEsquema.ResultadoEsquema) = Nothing
                Try
                    res = OrquestadorEsquema.Orquestar(AddressOf Escribir, _sinTope)
                Catch ex As Exception
                    Escribir("ERROR general: " & ex.Message)
                End Try
                Try
                    Me.BeginInvoke(New Action(Sub() Terminado(res)))
                Catch
                End Try
            End Sub)
        ' As a background thread, it does not keep the process alive on exit.
        h.IsBackground = True
        h.Name = "Orquestador"
        h.Start()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, so the Escribir calls here append directly. res can be Nothing if
    ''' Orquestar threw.
    ''' </summary>
    Private Sub Terminado(resultados As List(Of OrquestadorEsquema.ResultadoEsquema))
        _corriendo = False
        _btnCerrar.Enabled = True
        Escribir("")
        Escribir("===== RESUMEN =====")
        Dim hayFreno As Boolean = False
        If resultados IsNot Nothing Then
            For Each r In resultados
                ' "OK   " is padded to five characters to line up with "FALLO". For example: "OK
                ' | matriz | detalle".
                Escribir(String.Format("{0} | {1} | {2}", If(r.Ok, "OK   ", "FALLO"), r.Esquema, r.Detalle))
                ' A result whose Esquema is "(freno)" marks a run that stopped because of the
                ' schema count.
                If r.Esquema = "(freno)" Then hayFreno = True
            Next
        End If
        If hayFreno Then
            If MessageBox.Show(Me, "Se detectaron muchos esquemas (posible servidor de desarrollo)." & vbCrLf & "¿Aplicar a TODOS de todas formas?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                _sinTope = True
                ' If the user declines Iniciar's own confirmation, _corriendo stays False and the
                ' code falls through to re-enable the button. _sinTope still remains True.
                Iniciar(Nothing, Nothing)
                ' Leaves Iniciar disabled when a new run has just started.
                If _corriendo Then Exit Sub
            End If
        End If
        ' Reached when no new run was started. The button is re-enabled for a manual rerun.
        _btnIniciar.Enabled = True
        _btnIniciar.Text = "Volver a correr"
    End Sub
End Class
