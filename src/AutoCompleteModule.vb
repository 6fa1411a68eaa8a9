Imports System.Windows.Forms
Imports System.Drawing

Module AutoCompleteModule

    ''' <summary>
    ''' Entidad que almacena la configuración de cada control AutoComplete
    ''' </summary>
    Private Class AutoCompleteParams
        Public Property Label As Label
        Public Property NombreTabla As String
        Public Property CampoTexto As String
        Public Property CamposVista As String()
        Public Property FiltroAdicional As String
        Public Property MostrarDescripcion As Boolean
    End Class

    ''' <summary>
    ''' Evento para notificar la selección de un ítem
    ''' </summary>
    Public Event ItemSeleccionado(sender As TextBox, e As AutoCompleteEventArgs)

    ''' <summary>
    ''' Argumentos del evento que contienen los valores del item seleccionado
    ''' </summary>
    Public Class AutoCompleteEventArgs
        Inherits EventArgs
        Public Property Valores As Dictionary(Of String, String)

        Public Sub New(valores As Dictionary(Of String, String))
            Me.Valores = valores
        End Sub
    End Class

    ' Colecciones para almacenar referencias y propiedades
    Private dictListViews As New Dictionary(Of TextBox, ListView)
    ''' <summary>
    ''' Keyed by "table|filter", unlike the other dictionaries, which are keyed per TextBox.
    ''' </summary>
    Private dictDataTables As New Dictionary(Of String, DataTable)
    Private dictTimers As New Dictionary(Of TextBox, Timer)
    Private dictColumnWidths As New Dictionary(Of TextBox, List(Of Integer))
    Private dictFocusLock As New Dictionary(Of TextBox, Boolean)
    Private dictMinCaracteres As New Dictionary(Of TextBox, Integer)
    Private dictSoloEnter As New Dictionary(Of TextBox, Boolean)
    Private dictSeleccionando As New Dictionary(Of TextBox, Boolean)
    Private dictParams As New Dictionary(Of TextBox, AutoCompleteParams)
    Private dictDesconectar As New Dictionary(Of TextBox, Action)

    ''' <summary>
    ''' Configura el control de autocompletado para un TextBox
    ''' </summary>
    ''' <param name="txt">TextBox objetivo</param>
    ''' <param name="lblDescripcion">Label opcional para mostrar el valor de la descripción o resultado</param>
    ''' <param name="nombreTabla">Nombre de la tabla en la base de datos</param>
    ''' <param name="campoTexto">Campo principal para búsqueda (lo mantiene por compatibilidad)</param>
    ''' <param name="camposVista">Campos a mostrar en las columnas</param>
    ''' <param name="anchosColumnas">Ancho de cada columna (opcional)</param>
    ''' <param name="contenedor">Contenedor donde se añadirá el ListView (opcional)</param>
    ''' <param name="filtroAdicional">Filtro adicional para la consulta SQL (opcional)</param>
    ''' <param name="minCaracteres">Número mínimo de caracteres para mostrar sugerencias</param>
    ''' <param name="soloConEnter">Si es True, solo mostrará sugerencias al presionar Enter</param>
    ''' <param name="mostrarDescripcion">Si es True, mostrará la descripción en el txbAutoComplete junto con el código</param>
    Public Sub ConfigurarAutoComplete(txt As TextBox, lblDescripcion As Label, nombreTabla As String, Optional campoTexto As String = "Descripcion", _
                                      Optional camposVista As String() = Nothing, Optional anchosColumnas As Integer() = Nothing, _
                                      Optional contenedor As Control = Nothing, Optional filtroAdicional As String = Nothing, _
                                      Optional minCaracteres As Integer = 4, Optional soloConEnter As Boolean = False, _
                                      Optional mostrarDescripcion As Boolean = False)

        ' Determinar el contenedor adecuado
        If contenedor Is Nothing Then
            ' With no container given, the list goes on the form so it can overlap sibling
            ' controls, or on the TextBox's parent if the TextBox is not on a form yet.
            Dim form As Form = txt.FindForm()
            contenedor = If(form IsNot Nothing, CType(form, Control), txt.Parent)
        End If

        ' Limpiar configuración previa para este TextBox
        LimpiarConfiguracionPrevia(txt, contenedor)

        ' Valores por defecto para camposVista si no se especifican
        If camposVista Is Nothing OrElse camposVista.Length = 0 Then
            ' camposVista(0) becomes the item text, the ORDER BY column and the returned code, so
            ' it should be the key field.
            camposVista = {"id", campoTexto}
        End If

        ' Configurar anchos de columnas
        If anchosColumnas IsNot Nothing Then
            ' Widths must be stored before CrearListView runs, since it reads them from this
            ' dictionary. Missing positions fall back to an even share.
            dictColumnWidths(txt) = New List(Of Integer)(anchosColumnas)
        End If

        ' Guardar configuración general
        dictMinCaracteres(txt) = minCaracteres
        dictSoloEnter(txt) = soloConEnter

        ' Pre-cargar datos asincrónicamente al registrar el control
        CargarDatosAsincronos(txt, nombreTabla, camposVista, filtroAdicional)

        ' Crear y configurar ListView
        Dim lst As ListView = CrearListView(txt, contenedor, camposVista)
        ' Add relies on LimpiarConfiguracionPrevia having removed any earlier entry for this
        ' TextBox.
        dictListViews.Add(txt, lst)

        ' Guardar parámetros
        Dim params As New AutoCompleteParams With {
            .Label = lblDescripcion,
            .NombreTabla = nombreTabla,
            .CampoTexto = campoTexto,
            .CamposVista = camposVista,
            .FiltroAdicional = filtroAdicional,
            .MostrarDescripcion = mostrarDescripcion
        }
        dictParams.Add(txt, params)

        ' Configurar eventos
        ConfigurarEventos(txt, lst, lblDescripcion, camposVista)
    End Sub

    ''' <summary>
    ''' Carga el catalogo de manera asíncrona antes de que se requiera
    ''' </summary>
    Private Sub CargarDatosAsincronos(txt As TextBox, nombreTabla As String, camposVista As String(), filtroAdicional As String)
        ' Crear una clave única para este catálogo
        Dim cacheKey As String = nombreTabla & "|" & filtroAdicional

        ' Si ya está en caché, no hacemos nada
        If dictDataTables.ContainsKey(cacheKey) Then Return

        ' Crear un BackgroundWorker para cargar los datos de forma asíncrona
        Dim worker As New System.ComponentModel.BackgroundWorker()
        ' Manejar errores dentro del worker
        AddHandler worker.DoWork, Sub(sender, e)
                                      Dim sql As String = ""
                                      Try
                                          Dim camposConsulta As String = String.Join(", ", camposVista)
                                          sql = $"SELECT {camposConsulta} FROM {nombreTabla}"

                                          If Not String.IsNullOrWhiteSpace(filtroAdicional) Then
                                              sql &= $" WHERE {filtroAdicional}"
                                          End If

                                          ' Agregar un ORDER BY predeterminado si no se especifica uno
                                          If Not sql.ToUpper().Contains("ORDER BY") Then
                                              ' The check covers the whole statement, so a filter
                                              ' that already contains ORDER BY keeps its own
                                              ' ordering. camposVista(0) must be a valid column
                                              ' expression.
                                              sql &= $" ORDER BY {camposVista(0)}" ' Ordenar por el primer campo
                                          End If

                                          ' Crear un nuevo DataSet
                                          Dim ds As New DataSet()

                                          ' Crear una nueva conexión y adaptador específicamente para este thread
                                          Using conn As New MySql.Data.MySqlClient.MySqlConnection(BDTools.DBconnSTR)
                                              ' Each load opens its own connection because this
                                              ' code runs on a worker thread.
                                              conn.Open()

                                              Using adapter As New MySql.Data.MySqlClient.MySqlDataAdapter(sql, conn)
                                                  adapter.Fill(ds)
                                              End Using
                                          End Using

                                          ' Hacer disponible el DataTable para el BackgroundWorker
                                          If ds.Tables.Count > 0 Then
                                              ' The table travels back in e.Result, so the shared
                                              ' cache is written only in RunWorkerCompleted. That
                                              ' event is raised on the thread that started the
                                              ' worker, the UI thread here.
                                              e.Result = New DictionaryEntry(cacheKey, ds.Tables(0))
                                          Else
                                              e.Result = Nothing
                                          End If
                                      Catch ex As Exception
                                          ' The SQL is logged when it was built, otherwise only
                                          ' the table name.
                                          EventLogHelper.LogError($"AutoComplete: falló la carga del catálogo '{nombreTabla}'", ex, If(String.IsNullOrEmpty(sql), $"tabla={nombreTabla}", sql))
                                          e.Result = Nothing
                                      End Try
                                  End Sub

        ' Manejar la finalización del trabajo asíncrono
        AddHandler worker.RunWorkerCompleted, Sub(sender, e)
                                                  ' If the load failed, DoWork has already logged it
                                                  ' and returned Nothing, so nothing is cached. The
                                                  ' next forced filter tries a synchronous load.
                                                  If e.Error Is Nothing AndAlso e.Result IsNot Nothing Then
                                                      Dim entry = DirectCast(e.Result, DictionaryEntry)
                                                      ' The indexer overwrites any table a synchronous
                                                      ' load stored first. Every TextBox sharing this
                                                      ' table and filter then uses the new rows.
                                                      dictDataTables(entry.Key.ToString()) = DirectCast(entry.Value, DataTable)
                                                  ElseIf e.Error IsNot Nothing Then
                                                      EventLogHelper.LogError($"AutoComplete: error en la carga asíncrona del catálogo '{nombreTabla}'", e.Error, $"clave={cacheKey}")
                                                  End If
                                              End Sub

        ' Iniciar la carga asíncrona
        worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Crea y configura el ListView para sugerencias
    ''' </summary>
    Private Function CrearListView(txt As TextBox, contenedor As Control, camposVista As String()) As ListView
        Dim lst As New ListView()
        lst.Visible = False
        ' Example: a TextBox 200 wide gives 400, and one 300 wide gives 450.
        lst.Width = CInt(Math.Max(txt.Width * 1.5, 400))
        lst.Height = 250
        lst.View = View.Details
        lst.FullRowSelect = True
        lst.MultiSelect = False
        lst.HideSelection = False
        lst.BorderStyle = BorderStyle.FixedSingle
        lst.Font = New Font("Segoe UI", 9.5F)
        lst.BackColor = Color.FromArgb(245, 245, 255)

        ' Calcular ancho disponible para columnas
        Dim anchoDisponible As Integer = lst.Width - 25

        ' Configurar columnas
        For i As Integer = 0 To camposVista.Length - 1
            Dim anchoColumna As Integer

            If dictColumnWidths.ContainsKey(txt) AndAlso i < dictColumnWidths(txt).Count Then
                anchoColumna = dictColumnWidths(txt)(i)
            Else
                anchoColumna = anchoDisponible \ camposVista.Length
            End If

            lst.Columns.Add(camposVista(i), anchoColumna)
        Next

        ' Añadir al contenedor y posicionar
        contenedor.Controls.Add(lst)
        lst.BringToFront()

        ' Posicionamiento inicial
        Try
            ' If mapping through screen coordinates throws, the TextBox's own Left and Top are
            ' used. These match only when contenedor is the TextBox's parent.
            Dim posAbs As Point = txt.PointToScreen(Point.Empty)
            Dim posRel As Point = contenedor.PointToClient(posAbs)
            lst.Location = New Point(posRel.X, posRel.Y + txt.Height + 2)
        Catch
            lst.Location = New Point(txt.Left, txt.Top + txt.Height + 2)
        End Try

        Return lst
    End Function

    ''' <summary>
    ''' Configura los eventos para el TextBox y ListView
    ''' </summary>
    Private Sub ConfigurarEventos(txt As TextBox, lst As ListView, lbl As Label, camposVista As String())
        ' Crear timer para retrasar el filtrado
        Dim timer As New Timer With {.Interval = 300}
        ' Each TextChanged stops and restarts this timer, so filtering runs once, 300 ms after the
        ' last keystroke.
        dictTimers(txt) = timer
        dictFocusLock(txt) = False
        dictSeleccionando(txt) = False ' Variable para controlar cuando se está seleccionando un item
        RemoveHandler txt.Disposed, AddressOf LiberarTextBox
        AddHandler txt.Disposed, AddressOf LiberarTextBox

        ' Presionar teclas especiales en el TextBox
        Dim alPreviewKeyDown As PreviewKeyDownEventHandler = Sub(sender, e)
                                           If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
                                               ' Marking these keys as input keys lets them reach
                                               ' KeyDown instead of being used for form-level
                                               ' navigation.
                                               e.IsInputKey = True
                                           End If
                                       End Sub
        AddHandler txt.PreviewKeyDown, alPreviewKeyDown

        ' Presionar teclas especiales en el ListView
        AddHandler lst.PreviewKeyDown, Sub(sender, e)
                                           Select Case e.KeyCode
                                               Case Keys.Enter, Keys.Up, Keys.Down, Keys.Escape
                                                   e.IsInputKey = True
                                           End Select
                                       End Sub

        ' Manejar eventos del timer
        AddHandler timer.Tick, Sub(sender, e)
                                   timer.Stop()

                                   ' Verificar si ya tenemos datos cargados y filtrar sin bloquear
                                   If dictParams.ContainsKey(txt) Then
                                       Dim params As AutoCompleteParams = dictParams(txt)
                                       Dim cacheKey As String = params.NombreTabla & "|" & params.FiltroAdicional

                                       ' Si los datos ya están cargados, filtramos inmediatamente
                                       If dictDataTables.ContainsKey(cacheKey) Then
                                           FiltrarSugerencias(txt, lst, camposVista)
                                       End If
                                   End If
                               End Sub

        ' Evento de cambio en TextBox
        Dim alTextChanged As EventHandler = Sub(sender, e)
                                        ' No hacer nada si estamos en proceso de selección
                                        If dictSeleccionando.ContainsKey(txt) AndAlso dictSeleccionando(txt) Then
                                            ' SeleccionarItem and EstablecerTextoSilencioso set
                                            ' this flag while they write Text, so their own change
                                            ' does not trigger a search.
                                            Return
                                        End If

                                        ' Detener el timer anterior
                                        timer.Stop()

                                        ' Verificar si cumple el criterio mínimo para mostrar sugerencias
                                        Dim minCaracteres As Integer = dictMinCaracteres(txt)

                                        ' Solo iniciar el timer si el usuario no está en modo "soloConEnter" 
                                        ' y tiene la longitud mínima de caracteres
                                        If Not dictSoloEnter(txt) AndAlso txt.Text.Trim().Length >= minCaracteres Then
                                            ' Iniciar el timer para filtrar con retraso
                                            timer.Start()
                                        ElseIf txt.Text.Trim().Length = 0 Then
                                            ' Ocultar la lista solo si se borra todo el texto
                                            lst.Visible = False
                                        End If
                                    End Sub
        AddHandler txt.TextChanged, alTextChanged

        ' Configurar eventos del ListView
        AddHandler lst.MouseDown, Sub(sender, e)
                                      ' Clicking the list makes the TextBox lose focus first. The
                                      ' lock keeps txt.Leave from hiding the list before Click can
                                      ' select.
                                      dictFocusLock(txt) = True
                                  End Sub
        AddHandler lst.MouseUp, Sub(sender, e)
                                    dictFocusLock(txt) = False
                                End Sub
        AddHandler lst.Click, Sub(sender, e)
                                  SeleccionarItem(txt, lst, camposVista)
                              End Sub
        AddHandler lst.DoubleClick, Sub(sender, e)
                                        SeleccionarItem(txt, lst, camposVista)
                                    End Sub

        ' Configurar eventos de focus
        Dim alLeave As EventHandler = Sub(s, e)
                                  If Not dictFocusLock(txt) Then
                                      lst.Visible = False
                                  End If
                              End Sub
        AddHandler txt.Leave, alLeave
        AddHandler lst.Leave, Sub(s, e)
                                  If Not dictFocusLock(txt) Then
                                      lst.Visible = False
                                  End If
                              End Sub
        ' The lock is released once the list actually has focus, so a later Leave hides it
        ' normally.
        AddHandler lst.Enter, Sub(sender, e)
                                  dictFocusLock(txt) = False
                              End Sub

        ' Eventos de teclado en TextBox
        Dim alKeyDown As KeyEventHandler = Sub(sender, e)
                                    Select Case e.KeyCode
                                        Case Keys.Enter
                                            ' Prevenir que se bloquee el evento y mostrar sugerencias
                                            dictFocusLock(txt) = True

                                            ' Mostrar sugerencias incluso con texto vacío
                                            FiltrarSugerencias(txt, lst, camposVista, True)

                                            ' Seleccionar el primer item si está visible
                                            If lst.Visible AndAlso lst.Items.Count > 0 Then
                                                lst.Focus()
                                                lst.Items(0).Selected = True
                                                lst.Items(0).Focused = True
                                            Else
                                                dictFocusLock(txt) = False
                                            End If

                                            e.Handled = True

                                        Case Keys.Down
                                            ' Prevenir que se bloquee el evento
                                            dictFocusLock(txt) = True

                                            ' Si no hay lista visible, mostrarla con todos los valores
                                            If Not lst.Visible Then
                                                ' A list that is already visible keeps its current
                                                ' rows. Only a hidden list is filtered again.
                                                FiltrarSugerencias(txt, lst, camposVista, True)
                                            End If

                                            ' Mover foco al ListView si está visible
                                            If lst.Visible AndAlso lst.Items.Count > 0 Then
                                                lst.Focus()
                                                lst.Items(0).Selected = True
                                                lst.Items(0).Focused = True
                                                lst.EnsureVisible(0)
                                            End If

                                            e.Handled = True

                                        Case Keys.Up
                                            ' Prevenir que se bloquee el evento
                                            dictFocusLock(txt) = True

                                            ' Si no hay lista visible, mostrarla con todos los valores
                                            If Not lst.Visible Then
                                                FiltrarSugerencias(txt, lst, camposVista, True)
                                            End If

                                            ' Mover foco al final del ListView si está visible
                                            If lst.Visible AndAlso lst.Items.Count > 0 Then
                                                Dim lastIndex As Integer = lst.Items.Count - 1
                                                lst.Focus()
                                                lst.Items(lastIndex).Selected = True
                                                lst.Items(lastIndex).Focused = True
                                                lst.EnsureVisible(lastIndex)
                                            End If

                                            e.Handled = True

                                        Case Keys.Escape
                                            lst.Visible = False
                                            e.Handled = True
                                    End Select
                                End Sub
        AddHandler txt.KeyDown, alKeyDown

        ' Eventos de teclado en ListView
        AddHandler lst.KeyDown, Sub(sender, e)
                                    Select Case e.KeyCode
                                        Case Keys.Enter
                                            If lst.SelectedItems.Count > 0 Then
                                                SeleccionarItem(txt, lst, camposVista)
                                            End If
                                            e.Handled = True
                                        Case Keys.Down
                                            ' Mover selección en ListView
                                            If lst.SelectedItems.Count > 0 Then
                                                Dim nextIndex As Integer = lst.SelectedItems(0).Index + 1
                                                If nextIndex < lst.Items.Count Then
                                                    lst.Items(nextIndex).Selected = True
                                                    lst.Items(nextIndex).Focused = True
                                                    lst.EnsureVisible(nextIndex)
                                                Else
                                                    ' Si llega al final, volver al TextBox
                                                    lst.Visible = False
                                                    txt.Focus()
                                                    txt.SelectionStart = txt.Text.Length
                                                End If
                                            End If
                                            e.Handled = True
                                        Case Keys.Up
                                            ' Mover selección en ListView
                                            If lst.SelectedItems.Count > 0 Then
                                                Dim prevIndex As Integer = lst.SelectedItems(0).Index - 1
                                                If prevIndex >= 0 Then
                                                    lst.Items(prevIndex).Selected = True
                                                    lst.Items(prevIndex).Focused = True
                                                    lst.EnsureVisible(prevIndex)
                                                Else
                                                    ' Si está en el primer elemento y presiona arriba, volver al TextBox
                                                    lst.Visible = False
                                                    ' Regresar el foco al TextBox
                                                    txt.Focus()
                                                    ' Mover el cursor al final del texto
                                                    txt.SelectionStart = txt.Text.Length
                                                End If
                                            End If
                                            e.Handled = True
                                        Case Keys.Escape
                                            lst.Visible = False
                                            txt.Focus()
                                            txt.SelectionStart = txt.Text.Length
                                            e.Handled = True
                                    End Select
                                End Sub

        ' txt.Parent must not be Nothing when this runs, or adding the handler throws.
        Dim padre As Control = txt.Parent
        Dim alRedimensionar As EventHandler = Sub(s, e)
                                          ' Reposicionar el ListView relativo al TextBox
                                          ReposicionarListView(txt, lst)
                                      End Sub
        AddHandler padre.Resize, alRedimensionar

        dictDesconectar(txt) = Sub()
                                   RemoveHandler txt.PreviewKeyDown, alPreviewKeyDown
                                   RemoveHandler txt.TextChanged, alTextChanged
                                   RemoveHandler txt.Leave, alLeave
                                   RemoveHandler txt.KeyDown, alKeyDown
                                   RemoveHandler padre.Resize, alRedimensionar
                               End Sub
    End Sub

    ''' <summary>
    ''' Filtra el ListView con las sugerencias que coinciden con el texto del TextBox
    ''' </summary>
    Private Sub FiltrarSugerencias(txt As TextBox, lst As ListView, camposVista As String(), Optional forzarMostrar As Boolean = False)

        If Not dictParams.ContainsKey(txt) Then Return

        Dim params As AutoCompleteParams = dictParams(txt)
        Dim cacheKey As String = params.NombreTabla & "|" & params.FiltroAdicional

        ' Si los datos no están cargados, intentar cargarlos sincrónicamente
        If Not dictDataTables.ContainsKey(cacheKey) Then
            ' Intentar carga sincrónica rápida
            Try
                Dim camposConsulta As String = String.Join(", ", params.CamposVista)
                Dim sql As String = $"SELECT {camposConsulta} FROM {params.NombreTabla}"

                If Not String.IsNullOrWhiteSpace(params.FiltroAdicional) Then
                    sql &= $" WHERE {params.FiltroAdicional}"
                End If

                ' Agregar un ORDER BY predeterminado si no se especifica uno
                If Not sql.ToUpper().Contains("ORDER BY") Then
                    sql &= $" ORDER BY {params.CamposVista(0)}" ' Ordenar por el primer campo
                End If

                ' Usar la función CargaDS
                Dim ds As DataSet = BDTools.CargaDS(sql)
                If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                    dictDataTables(cacheKey) = ds.Tables(0)
                Else
                    ' Nothing is cached and the list keeps its current visibility.
                    Return
                End If
            Catch ex As Exception
                EventLogHelper.LogError($"AutoComplete: falló la carga sincrónica del catálogo '{params.NombreTabla}'", ex, $"clave={cacheKey}")
                Return
            End Try
        End If

        ' Obtener parámetros de configuración
        Dim minCaracteres As Integer = dictMinCaracteres(txt)
        Dim soloConEnter As Boolean = dictSoloEnter(txt)

        ' Si soloConEnter es True y no se forza mostrar, no mostrar automáticamente
        If Not forzarMostrar AndAlso (soloConEnter OrElse txt.Text.Trim().Length < minCaracteres) Then
            lst.Visible = False
            Return
        End If

        ' Obtener los datos y el texto del control
        Dim tablaDatos As DataTable = dictDataTables(cacheKey)
        Dim filtroTexto As String = txt.Text.Trim()

        ' Obtener parámetros de la tabla
        Dim campoTexto As String = params.CampoTexto

        Dim enActualizacion As Boolean = False
        ' Filtrar sugerencias
        Try
            ' Crear filtro mejorado que incluya todos los campos visibles
            Dim filtroExpresion As String = ""

            ' Construir filtro para todos los campos visibles
            If filtroTexto.Length > 0 Then
                ' Reemplazar apóstrofes para evitar errores en el filtro
                Dim textoSeguro As String = filtroTexto.Replace("'", "''")

                ' Construir condiciones para cada campo visible
                Dim condiciones As New List(Of String)

                ' If no field produces a condition, filtroExpresion stays empty and every cached
                ' row matches. Typing letters against a catalog that shows only numeric columns
                ' therefore lists everything.
                For Each campo As String In camposVista
                    ' Limpiar el nombre del campo (eliminar corchetes si existen)
                    Dim campoLimpio As String = campo.Replace("[", "").Replace("]", "")

                    ' Solo incluir campos que existen en el DataTable
                    If tablaDatos.Columns.Contains(campoLimpio) Then
                        ' Determinar si el tipo de dato es string o numérico
                        Dim tipoColumno As Type = tablaDatos.Columns(campoLimpio).DataType
                        ' Only String and the numeric types listed here are searched. Columns of
                        ' other types, such as dates or booleans, never match typed text.
                        If tipoColumno Is GetType(String) Then
                            ' Para strings, buscar texto parcial
                            condiciones.Add($"[{campoLimpio}] LIKE '%{EscaparLike(textoSeguro)}%'")
                        ElseIf tipoColumno Is GetType(Integer) OrElse tipoColumno Is GetType(Long) OrElse
                               tipoColumno Is GetType(Decimal) OrElse tipoColumno Is GetType(Double) OrElse
                               tipoColumno Is GetType(Short) OrElse tipoColumno Is GetType(Single) Then
                            ' Para números, verificar si el texto ingresado es numérico
                            Dim num As Decimal
                            If Decimal.TryParse(textoSeguro, num) Then
                                condiciones.Add($"[{campoLimpio}] = {num.ToString(System.Globalization.CultureInfo.InvariantCulture)}")
                            End If
                        End If
                    End If
                Next

                ' Combinar todas las condiciones con OR
                If condiciones.Count > 0 Then
                    ' Example: with fields {"id", "Descripcion"}, an Integer id column and the
                    ' text "12", the filter is "([id] = 12 OR [Descripcion] LIKE '%12%')".
                    ' Non-numeric text adds no condition for numeric columns.
                    filtroExpresion = "(" & String.Join(" OR ", condiciones) & ")"
                End If
            End If

            ' Incluir siempre el filtro adicional (esto es importante para respetar las condiciones de la tabla)
            If Not String.IsNullOrWhiteSpace(params.FiltroAdicional) Then
                ' Extraer las columnas usadas en el filtro adicional
                Dim columnasUsadas As New List(Of String)
                ' The filter is split into words, and every word that does not start with a digit
                ' and is not AND or OR is checked as a column name. For "Activo = 1" only "Activo"
                ' is checked. For "Tipo = 'A'" the value "A" is also checked. Keywords such as
                ' NOT, LIKE or IN are checked the same way, so a filter with any of these is
                ' skipped here unless a column with that name exists.
                Dim partes As String() = params.FiltroAdicional.Split(New Char() {" "c, "="c, "<"c, ">"c, "!"c, "("c, ")"c, "'"c, """"c}, StringSplitOptions.RemoveEmptyEntries)

                For Each parte As String In partes
                    ' Solo agregar si es un nombre de columna (no comienza con número y etc.)
                    If parte.Length > 0 AndAlso Not Char.IsDigit(parte(0)) AndAlso
                       Not parte.Equals("AND", StringComparison.OrdinalIgnoreCase) AndAlso
                       Not parte.Equals("OR", StringComparison.OrdinalIgnoreCase) Then
                        columnasUsadas.Add(parte.Trim())
                    End If
                Next

                ' Verificar si todas las columnas usadas en el filtro adicional existen
                Dim todasColumnasExisten As Boolean = columnasUsadas.All(Function(col) tablaDatos.Columns.Contains(col))

                If todasColumnasExisten Then
                    ' Aplicar el filtro adicional solo si todas las columnas existen
                    If String.IsNullOrEmpty(filtroExpresion) Then
                        filtroExpresion = params.FiltroAdicional
                    Else
                        filtroExpresion = $"{filtroExpresion} AND {params.FiltroAdicional}"
                    End If
                Else
                    ' Mostrar un mensaje si alguna columna no existe
                    Console.WriteLine($"Advertencia: Columnas no válidas en filtro adicional - {params.FiltroAdicional}")
                End If
            End If

            ' Obtener vista filtrada
            Dim vista As New DataView(tablaDatos)
            ' The combined text must be valid DataView filter syntax. If it is not, the exception
            ' goes to the catch below and the list is hidden.
            vista.RowFilter = filtroExpresion

            ' Actualizar lista con una optimización para rendimiento
            lst.BeginUpdate()
            enActualizacion = True
            lst.Items.Clear() ' Limpiar elementos anteriores

            ' Verificar si hay resultados
            If vista.Count = 0 AndAlso Not forzarMostrar Then
                lst.Visible = False
                lst.EndUpdate()
                Return
            End If

            ' Limitar resultados para mejor rendimiento
            Dim limiteResultados As Integer = If(forzarMostrar, 100, 200)
            Dim totalMostrado As Integer = Math.Min(vista.Count, limiteResultados)

            For i As Integer = 0 To totalMostrado - 1
                Dim fila As DataRowView = vista(i)
                Dim item As New ListViewItem(fila(camposVista(0)).ToString())

                ' Añadir el resto de columnas al item
                For j As Integer = 1 To camposVista.Length - 1
                    item.SubItems.Add(fila(camposVista(j)).ToString())
                Next

                ' Color alterno para filas
                item.BackColor = If(i Mod 2 = 0, Color.White, Color.FromArgb(245, 245, 255))

                lst.Items.Add(item)
            Next

            ' Calcular altura óptima para mostrar elementos (hasta 10 elementos) + padding
            Dim alturaItem As Integer = 25  ' Altura estimada por elemento
            Dim maxElementos As Integer = Math.Min(10, totalMostrado)

            ' Calcular la altura total (añadimos un poco de espacio extra)
            lst.Height = maxElementos * alturaItem + 50 ' Añadimos padding para asegurar visualización completa

            ' Reposicionar el ListView después de calcular su altura
            ReposicionarListView(txt, lst)

            ' Ajustar columnas
            AutoAjustarColumnas(lst, camposVista)

            ' Mostrar resultados y traer al frente
            lst.Visible = True
            lst.BringToFront()

            ' Si hay items, seleccionar el primero pero SIN enfocar el control para no disparar eventos
            If lst.Items.Count > 0 Then
                lst.Items(0).Selected = True
                lst.Items(0).Focused = True
            End If

            lst.EndUpdate()

        Catch ex As Exception
            Console.WriteLine($"Error al filtrar: {ex.Message}")
            If enActualizacion Then lst.EndUpdate()
            lst.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Ajusta el ancho de las columnas en proporción al contenedor
    ''' </summary>
    Private Sub AutoAjustarColumnas(lst As ListView, camposVista As String())
        If lst.Columns.Count = 0 OrElse lst.Items.Count = 0 Then Return

        lst.BeginUpdate()

        ' Ajustar automáticamente
        For i As Integer = 0 To lst.Columns.Count - 1
            ' -2 asks the control to size each column itself. The resulting widths are read back
            ' below.
            lst.Columns(i).Width = -2 ' Ajustar al contenido automáticamente
        Next

        ' Calcular ancho total después del ajuste
        Dim anchoTotal As Integer = lst.Columns.Cast(Of ColumnHeader).Sum(Function(c) c.Width)
        Dim anchoDisponible As Integer = lst.ClientSize.Width

        ' Ajustar si es necesario para llenar todo el espacio
        If lst.Columns.Count > 0 Then
            ' Example: columns totalling 350 in a client width of 380 make the last column 30
            ' wider. Columns totalling 500 with the widest at 150 would shrink it to 30, but it
            ' never goes below 80, so the list may still scroll sideways.
            If anchoTotal < anchoDisponible Then
                ' Expandir última columna
                lst.Columns(lst.Columns.Count - 1).Width += (anchoDisponible - anchoTotal)
            ElseIf anchoTotal > anchoDisponible Then
                ' Reducir la columna más ancha
                Dim exceso As Integer = anchoTotal - anchoDisponible
                Dim mayorColumna As Integer = 0
                For i As Integer = 1 To lst.Columns.Count - 1
                    If lst.Columns(i).Width > lst.Columns(mayorColumna).Width Then
                        mayorColumna = i
                    End If
                Next

                lst.Columns(mayorColumna).Width = Math.Max(80, lst.Columns(mayorColumna).Width - exceso)
            End If
        End If

        lst.EndUpdate()
    End Sub

    ''' <summary>
    ''' Selecciona el item actual del ListView y actualiza el TextBox y Label
    ''' </summary>
    Private Sub SeleccionarItem(txt As TextBox, lst As ListView, camposVista As String())
        If lst.SelectedItems.Count > 0 Then
            ' Establecer bandera de selección
            If dictSeleccionando.ContainsKey(txt) Then
                dictSeleccionando(txt) = True
            End If

            ' Detener el timer para evitar que se activen nuevas búsquedas
            If dictTimers.ContainsKey(txt) Then
                dictTimers(txt).Stop()
            End If

            Dim item As ListViewItem = lst.SelectedItems(0)

            ' Crear diccionario de valores para el evento
            Dim valores As New Dictionary(Of String, String)

            ' Obtener el parámetros para verificar si se debe mostrar descripción
            Dim params As AutoCompleteParams = dictParams(txt)
            Dim mostrarDescripcion As Boolean = params.MostrarDescripcion

            ' Actualizar el TextBox con el formato adecuado
            ' Si mostrarDescripcion es True y tenemos al menos 2 campos, mostrar código + descripción
            If mostrarDescripcion AndAlso camposVista.Length >= 2 AndAlso item.SubItems.Count >= 1 Then
                ' Guardar el código original en Tag para uso posterior
                txt.Tag = item.Text  ' El primer campo suele ser el código/ID

                ' Mostrar descripción (segundo campo) en el TextBox
                txt.Text = item.SubItems(1).Text

                ' Agregar valores al diccionario
                valores(camposVista(0)) = item.Text
                valores(camposVista(1)) = item.SubItems(1).Text

                ' Actualizar Label si existe
                If params.Label IsNot Nothing Then
                    params.Label.Text = item.SubItems(1).Text
                End If
            Else
                ' Comportamiento original: mostrar solo el primer campo (normalmente código)
                txt.Text = item.Text

                ' Agregar al diccionario el primer campo
                valores(camposVista(0)) = item.Text

                ' Si hay al menos 2 campos, actualizar el Label
                If camposVista.Length >= 2 AndAlso item.SubItems.Count >= 1 Then
                    If params.Label IsNot Nothing Then
                        params.Label.Text = item.SubItems(1).Text
                    End If
                    ' Siempre incluir todos los campos en los valores, incluso los vacíos
                    valores(camposVista(1)) = item.SubItems(1).Text
                Else
                    If params.Label IsNot Nothing Then
                        ' Si el label existe pero no hay suficientes campos, dejarlo vacío
                        params.Label.Text = ""
                    End If
                End If
            End If

            ' Agregar el resto de campos al diccionario
            For i As Integer = 2 To camposVista.Length - 1
                If item.SubItems.Count > i Then
                    valores(camposVista(i)) = item.SubItems(i).Text
                Else
                    ' Incluir el campo como texto vacío si no hay valor
                    valores(camposVista(i)) = ""
                End If
            Next


            ' Asegurar que el foco esté en el TextBox
            txt.Focus()
            lst.Visible = False

            ' Restablecer bandera
            If dictSeleccionando.ContainsKey(txt) Then
                ' The flag is cleared before the event is raised. If a handler sets this TextBox's
                ' Text directly, a new search starts unless it goes through
                ' EstablecerTextoSilencioso.
                dictSeleccionando(txt) = False
            End If

            ' Disparar evento con los valores del item seleccionado
            RaiseEvent ItemSeleccionado(txt, New AutoCompleteEventArgs(valores))
        End If
    End Sub

    ''' <summary>
    ''' Reposiciona el ListView relativo al TextBox
    ''' </summary>
    Private Sub ReposicionarListView(txt As TextBox, lst As ListView)
        ' Obtener el formulario o control padre principal
        Dim form As Control = FindCommonParent(txt, lst)
        If form Is Nothing Then form = txt.Parent

        ' Obtener posición y tamaño del TextBox respecto al formulario
        Dim posAbs As Point = txt.PointToScreen(Point.Empty)
        Dim posRel As Point = form.PointToClient(posAbs)

        ' Calcular altura óptima para el ListView
        Dim alturaItem As Integer = 20 ' Altura estimada por elemento en píxeles
        If lst.Items.Count > 0 Then
            alturaItem = lst.Items(0).Bounds.Height
        End If

        ' Altura del encabezado + padding
        Dim alturaEncabezado As Integer = 25
        If lst.Items.Count > 0 Then
            ' The first row's top edge equals the header height, so real metrics replace the 25
            ' and 20 estimates once rows exist.
            alturaEncabezado = lst.Items(0).Bounds.Top
        End If

        ' Calcular altura ideal
        Dim maxElementos As Integer = Math.Min(10, lst.Items.Count)
        ' Example: header 25 and 10 rows of 20 give 25 + 200 + 5 = 230.
        Dim alturaIdeal As Integer = alturaEncabezado + (maxElementos * alturaItem) + 5

        ' Decidir si el ListView debe mostrarse arriba o abajo del TextBox
        Dim espacioDisponibleAbajo As Integer = form.ClientSize.Height - (posRel.Y + txt.Height + 2) - 10
        Dim espacioDisponibleArriba As Integer = posRel.Y - 10

        Dim posY As Integer
        Dim mostrarArriba As Boolean = False

        ' The list goes above only when it fits there completely. Otherwise below is preferred.
        If espacioDisponibleAbajo < alturaIdeal AndAlso espacioDisponibleArriba >= alturaIdeal Then
            ' No hay suficiente espacio abajo, pero sí hay arriba
            lst.Height = alturaIdeal
            posY = posRel.Y - alturaIdeal - 2
            mostrarArriba = True
        ElseIf espacioDisponibleAbajo < alturaIdeal Then
            ' No hay suficiente espacio ni arriba ni abajo, ajustar altura
            lst.Height = Math.Min(alturaIdeal, Math.Max(espacioDisponibleAbajo, espacioDisponibleArriba))

            If espacioDisponibleAbajo > espacioDisponibleArriba Then
                posY = posRel.Y + txt.Height + 2
            Else
                posY = posRel.Y - lst.Height - 2
            End If
        Else
            ' Hay suficiente espacio abajo
            posY = posRel.Y + txt.Height + 2
            lst.Height = alturaIdeal
        End If

        If mostrarArriba Then
            posY = posRel.Y - lst.Height - 2
        End If

        ' Asegurar altura mínima para mostrar al menos un elemento completo
        If lst.Height < alturaEncabezado + alturaItem + 5 Then
            lst.Height = alturaEncabezado + alturaItem + 5
        End If

        ' Limitar la posición vertical al espacio disponible
        posY = Math.Max(10, posY)
        ' Min is applied last, so a list taller than the form can end up above 10, or at a
        ' negative Y.
        posY = Math.Min(form.ClientSize.Height - lst.Height - 10, posY)

        ' Establecer posición horizontal asegurándose de que no se salga del formulario
        Dim posX As Integer = posRel.X
        Dim espacioDisponibleDerecha As Integer = form.ClientSize.Width - posX - 10

        If espacioDisponibleDerecha < lst.Width Then
            ' Ajustar posición horizontal si no hay suficiente espacio
            posX = form.ClientSize.Width - lst.Width - 10
            If posX < 10 Then
                posX = 10 ' Si todavía no cabe, al menos que empiece en el margen
            End If
        End If

        ' Establecer posición final
        lst.Location = New Point(posX, posY)

        ' Ajustar ancho del ListView en relación al TextBox original
        lst.Width = CInt(Math.Min(Math.Max(txt.Width * 1.5, 400), form.ClientSize.Width - posX - 10))
    End Sub

    ''' <summary>
    ''' Encuentra el contenedor común más cercano entre dos controles
    ''' </summary>
    Private Function FindCommonParent(ctrl1 As Control, ctrl2 As Control) As Control
        ' The list includes ctrl1 itself, so a ctrl2 placed inside ctrl1 would return ctrl1.
        Dim parents1 As New List(Of Control)

        ' Recoger todos los padres del primer control
        Dim current As Control = ctrl1
        While current IsNot Nothing
            parents1.Add(current)
            current = current.Parent
        End While

        ' Buscar el primer padre común con el segundo control
        current = ctrl2
        While current IsNot Nothing
            If parents1.Contains(current) Then
                Return current
            End If
            current = current.Parent
        End While

        Return Nothing ' No hay padre común (no debería ocurrir)
    End Function

    Private Function EscaparLike(texto As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In texto
            If c = "["c OrElse c = "]"c OrElse c = "*"c OrElse c = "%"c Then
                sb.Append("["c).Append(c).Append("]"c)
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    Private Sub LiberarTextBox(sender As Object, e As EventArgs)
        Dim txt As TextBox = DirectCast(sender, TextBox)
        If dictDesconectar.ContainsKey(txt) Then dictDesconectar(txt).Invoke()
        If dictTimers.ContainsKey(txt) Then dictTimers(txt).Dispose()
        dictDesconectar.Remove(txt)
        dictListViews.Remove(txt)
        dictTimers.Remove(txt)
        dictColumnWidths.Remove(txt)
        dictFocusLock.Remove(txt)
        dictMinCaracteres.Remove(txt)
        dictSoloEnter.Remove(txt)
        dictSeleccionando.Remove(txt)
        dictParams.Remove(txt)
    End Sub

    ''' <summary>
    ''' Limpia la configuración previa de un TextBox
    ''' </summary>
    Private Sub LimpiarConfiguracionPrevia(txt As TextBox, contenedor As Control)
        ' Desconectar eventos previos del TextBox y su contenedor
        If dictDesconectar.ContainsKey(txt) Then
            dictDesconectar(txt).Invoke()
            dictDesconectar.Remove(txt)
        End If

        ' Eliminar ListView previo si existe
        If dictListViews.ContainsKey(txt) Then
            contenedor.Controls.Remove(dictListViews(txt))
            dictListViews(txt).Dispose()
            dictListViews.Remove(txt)
        End If

        ' Eliminar Timer previo si existe
        If dictTimers.ContainsKey(txt) Then
            dictTimers(txt).Dispose()
            dictTimers.Remove(txt)
        End If

        ' Limpiar diccionarios
        dictParams.Remove(txt)
        dictColumnWidths.Remove(txt)
        dictFocusLock.Remove(txt)
        dictMinCaracteres.Remove(txt)
        dictSoloEnter.Remove(txt)
    End Sub

    ''' <summary>
    ''' Muestra manualmente las sugerencias para un TextBox (útil cuando se presiona Enter)
    ''' </summary>
    ''' <param name="txt">TextBox cuyas sugerencias se quieren mostrar</param>
    Public Sub MostrarSugerencias(txt As TextBox)
        If dictListViews.ContainsKey(txt) AndAlso dictParams.ContainsKey(txt) Then
            ' Forzar mostrar aunque no se hayan cumplido los criterios normales
            FiltrarSugerencias(txt, dictListViews(txt), dictParams(txt).CamposVista, True)
        End If
    End Sub

    ''' <summary>
    ''' Invalidar caché de un catálogo en particular
    ''' </summary>
    Public Sub InvalidarCache(nombreTabla As String, Optional filtroAdicional As String = Nothing)
        ' The key must be built exactly as when the catalog was loaded, from the same table name
        ' and filter text. A Nothing filter and an empty one give the same key. After removal the
        ' next Enter, arrow key or MostrarSugerencias reloads the data; the typing timer does not.
        Dim cacheKey As String = nombreTabla & "|" & filtroAdicional
        If dictDataTables.ContainsKey(cacheKey) Then
            dictDataTables.Remove(cacheKey)
        End If
    End Sub

    ''' <summary>
    ''' Establece texto de forma silenciosa sin disparar eventos de búsqueda
    ''' </summary>
    ''' <param name="txt">TextBox donde establecer el texto</param>
    ''' <param name="texto">Texto a establecer</param>
    ''' <param name="tag">Valor para almacenar en la propiedad Tag</param>
    Public Sub EstablecerTextoSilencioso(txt As TextBox, texto As String, Optional tag As Object = Nothing)
        If txt Is Nothing Then Return

        ' Preparar para evitar eventos
        Dim estaRegistrado As Boolean = dictSeleccionando.ContainsKey(txt)
        ' Only registered TextBoxes have the flag. For any other TextBox the text is set without
        ' suppression.
        If estaRegistrado Then
            dictSeleccionando(txt) = True
        End If

        ' Detener cualquier timer pendiente
        If dictTimers.ContainsKey(txt) Then
            dictTimers(txt).Stop()
        End If

        Try
            ' Establecer el texto y tag sin disparar eventos
            txt.Text = If(texto, "")
            ' Passing Nothing leaves the existing Tag untouched.
            If tag IsNot Nothing Then
                txt.Tag = tag
            End If

            ' Asegurar que la lista no se muestre
            If dictListViews.ContainsKey(txt) Then
                dictListViews(txt).Visible = False
            End If
        Finally
            ' Restablecer bandera
            If estaRegistrado Then
                dictSeleccionando(txt) = False
            End If
        End Try
    End Sub

End Module
