' Shared session state and helper routines for a Windows Forms client backed by MySQL. Its public
' fields hold values other forms read and set, such as the active warehouse, series, exchange rate
' and branch details. The query helpers each fill a DataSet through a MySqlDataAdapter on
' BDTools.cnMySQL, and on failure they show the message on Main.LblMensaje instead of throwing.
' The lookup helpers count a hit only when exactly one row comes back. The rest are formatting,
' image conversion, form-management, keystroke-filtering and RUC check-digit utilities.
Imports MySql.Data.MySqlClient
Imports UblLarsen.Ubl2.Udt
Imports MetroFramework.Forms
Imports System.IO
Imports System.Xml.XPath
Imports Qios.DevSuite.Components
Imports System.Security.Cryptography.Pkcs

Module Conexion
    Public LastCharIndex As Integer
    Public id_almacen As Integer = 0
    Public ListaPrecios As Integer = 1
    Public TipoLista As String = ""
    Public AnularDocumentosAuto As String = "NO"
    Public Serie As String = ""
    Public NombreUsuario As String = ""
    Public Tc As Double = 0
    Public SaldoPago As Double = 0
    Public Lblterminal As Integer
    Public CuentaClick As Integer = 0
    Public LblCorrelativo As Integer
    Public IdCajaActiva As Integer = 0
    Public Bonifica As String = ""
    Public ListaP As Integer = 0
    Public Secuencial As Integer = 0
    Public TipDoc As String = "03"
    Public AllItems As Boolean = False
    Public PorcItem As Boolean = True
    Public UsuarioPass As String = ""
    Public NombreSucursal As String = ""
    Public DireccionSucursal As String = ""
    Public TelefonoSucursal As String = ""
    Public ClienteDoc As String = ""
    ''' <summary>
    ''' CDate parses this literal with the current culture, so whether it is read as day/month or
    ''' month/day depends on the machine's regional settings.
    ''' </summary>
    Public FechaSistema As Date = CDate("02/01/2017")
    Public UsuarioLogin As String = ""
    Public PasswordLogin As String = ""
    Public FechaRemota As Date = Now.Date
    Public FactorIGV As Double = 18
    Public RecControl As TextBox
    Public RecCharIndex As Integer
    Public Etiqueta As Label

    ''' <summary>Usuario que inició sesión en el programa.</summary>
    Public ReadOnly Property Usuario As String
        Get
            Return BDTools._usuarioLogueado
        End Get
    End Property

    ''' <summary>Columna que BuscarDato devuelve: T = la primera.</summary>
    Public Enum TI
        T = 0
    End Enum

    ''' <summary>
    ''' Binds column 0 of the first result table as the value and column 1 as the display text.
    ''' DataSource is cleared before Items.Clear because a bound ComboBox does not allow its item
    ''' list to be cleared. An empty result leaves the combo unbound and empty.
    ''' </summary>
    Public Sub Cargar_Combo(ByVal ComboBox As ComboBox, ByVal sql As String)
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim da As New MySqlDataAdapter(sql, BDTools.cnMySQL)
            Dim ds As New DataSet
            da.Fill(ds)
            ComboBox.DataSource = Nothing
            ComboBox.Items.Clear()
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    ComboBox.ValueMember = ds.Tables(0).Columns(0).Caption
                    ComboBox.DisplayMember = ds.Tables(0).Columns(1).Caption
                    ComboBox.DataSource = ds.Tables(0)
                End If
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Binds like Cargar_Combo but has no empty-result check, so a zero-row table is still bound. A
    ''' query with fewer than two columns fails and is reported on Main.LblMensaje.
    ''' </summary>
    Public Sub Cargar_QCombo(ByVal ComboBox As QInputBox, ByVal sql As String)
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim da As New MySqlDataAdapter(sql, BDTools.cnMySQL)
            Dim ds As New DataSet
            da.Fill(ds)
            ComboBox.DataSource = Nothing
            ComboBox.ValueMember = ds.Tables(0).Columns(0).Caption
            ComboBox.DisplayMember = ds.Tables(0).Columns(1).Caption
            ComboBox.DataSource = ds.Tables(0)
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Picks a random style index from 0 to 12 (the upper bound of Next is exclusive), records it
    ''' in Secuencial and applies it to the form.
    ''' </summary>
    Public Function MetroColor(Fom As MetroForm) As Color
        Dim Colores As New Random
        Dim SelColor As Integer = Colores.Next(0, 13)
        Secuencial = SelColor

        Fom.Style = SelColor
        Fom.Refresh()
    End Function

    ''' <summary>
    ''' Left-pads a numeric string to a right-aligned column. For "12.5", the trimmed length is 4
    ''' and Str(Fix(...)) gives " 12" (length 3), so 20-4-3 = 13 spaces are prefixed. Fix throws on
    ''' non-numeric text, and it runs before On Error is set, so that error reaches the caller.
    ''' </summary>
    Public Function Alinear(ByVal sValor As String, Optional Tamanio As Integer = 20)
        Dim Espacio As Integer
        Dim ValorLen As Integer
        ValorLen = Len(Trim(sValor))
        Espacio = Len(Str(Fix(sValor)))
        ' From here on a negative Space width is swallowed, and the function then returns Nothing.
        On Error Resume Next
        Alinear = Space(Tamanio - ValorLen - Espacio) + sValor
    End Function

    ''' <summary>
    ''' Returns the left margin needed to center text of the given length in 42 columns. For "31",
    ''' 42-31 = 11, and 11/2 = 5.5 is stored in an Integer with banker's rounding, giving 6. Lengths
    ''' of 42 or more give 0.
    ''' </summary>
    Public Function Espacios(ByVal Cadena As String) As Integer
        Dim Retorno As Integer
        Retorno = 42 - CDbl(Cadena)
        If Retorno > 0 Then
            Retorno = Retorno / 2
        Else
            Retorno = 0
        End If
        Return Retorno
    End Function

    ''' <summary>
    ''' Same centering rule over 120 columns. For "101", 120-101 = 19, and 9.5 rounds to even,
    ''' giving 10.
    ''' </summary>
    Public Function EspacioPDF(ByVal Cadena As String) As Integer
        Dim Espacios As Integer
        Espacios = 120 - CDbl(Cadena)
        If Espacios > 0 Then
            Espacios = Espacios / 2
        Else
            Espacios = 0
        End If
        Return Espacios
    End Function

    ''' <summary>
    ''' Queries WMI for every baseboard and joins their serial numbers with ", ". Substring(2)
    ''' removes the leading separator, and no boards yields an empty string.
    ''' </summary>
    Public Function SystemSerialNumber() As String
        Dim objWMIService As Object = GetObject("WinMgmts:")
        Dim strComputer As String = ""
        Dim colItems As Object = objWMIService.InstancesOf("Win32_BaseBoard")
        Dim objItem As Object
        For Each objItem In colItems
            strComputer &= ", " & objItem.SerialNumber
        Next
        If strComputer.Length > 0 Then strComputer = strComputer.Substring(2)
        Return strComputer
    End Function

    ''' <summary>
    ''' Always encodes as JPEG, whatever the source format. A Nothing image passes through as
    ''' Nothing.
    ''' </summary>
    Public Function Imagen_Bytes(ByVal Imagen As Image) As Byte()
        If Imagen Is Nothing Then Return Nothing
        Using MuestraImagen As New MemoryStream
            Imagen.Save(MuestraImagen, System.Drawing.Imaging.ImageFormat.Jpeg)
            Return MuestraImagen.ToArray
        End Using
    End Function

    ''' <summary>
    ''' The MemoryStream is left open because GDI+ needs the source stream for the lifetime of an
    ''' Image created by FromStream. Undecodable bytes return Nothing.
    ''' </summary>
    Public Function Bytes_Imagen(ByVal Imagen As Byte()) As Image
        Try
            If Not Imagen Is Nothing Then
                Dim ImageStream As New MemoryStream(Imagen)
                Return Image.FromStream(ImageStream)
            Else : Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fills the grid from the query. With ColumnasAuto, existing columns are cleared so they
    ''' regenerate from the table. Without it, auto-generation is off and only predefined columns
    ''' show data.
    ''' </summary>
    Public Sub loadRegistros(mySQL As String, ByVal grView As DataGridView, _
                     Optional ByVal Check As Boolean = False, Optional ByVal BotonEdicion As Boolean = False, Optional ByVal ColumnasAuto As Boolean = True)
        Dim dtDatos As New DataTable
        Dim daDatos As New MySqlDataAdapter(mySQL, BDTools.cnMySQL)
        Try
            Cursor.Current = Cursors.WaitCursor
            If ColumnasAuto = True Then grView.Columns.Clear()
            If ColumnasAuto = False Then grView.AutoGenerateColumns = False
            'store datos on datasource "data.datatable"
            daDatos.Fill(dtDatos)
            grView.DataSource = dtDatos
            ' Inserts a "Manual" checkbox column at index 0, first removing one already at index 0
            ' so repeated loads do not stack checkbox columns.
            If Check = True Then
                If grView.Columns(0).Name = "Manual" Then
                    grView.Columns.Remove("Manual")
                End If

                Dim colChkDir As New DataGridViewCheckBoxColumn
                With colChkDir
                    .Name = "Manual"
                    .HeaderText = .Name
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
                    .FlatStyle = FlatStyle.Standard
                    .CellTemplate = New DataGridViewCheckBoxCell
                End With
                grView.Columns.Insert(0, colChkDir)
            End If
            ' The "Formula" button column goes to index 1, so it sits right after the checkbox
            ' column when both are requested. Every cell shows "Editar".
            If BotonEdicion = True Then
                If grView.Columns.Contains("Formula") Then
                    grView.Columns.Remove("Formula")
                End If

                Dim Colbtn As New DataGridViewButtonColumn
                With Colbtn
                    .Name = "Formula"
                    .HeaderText = .Name
                    .Text = "Editar"
                    .ToolTipText = "Editar Formula"
                    .UseColumnTextForButtonValue = True
                End With
                grView.Columns.Insert(1, Colbtn)
            End If

            ' Sizes each column, including the inserted ones, to its content.
            For i = 0 To grView.ColumnCount - 1
                grView.AutoResizeColumn(i)
            Next
            grView.Refresh()
            Cursor.Current = Cursors.Default
        Catch er As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, er.Message, MessageBoxEffects.MessageType.ErrorType)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Gives True only when the query returns exactly one row. Zero rows, several rows or a query
    ''' error all give False.
    ''' </summary>
    Public Function VerificarRegistro(MySQL As String) As Boolean
        Dim Da As New MySqlDataAdapter(MySQL, BDTools.cnMySQL)
        Dim ds As New DataSet
        VerificarRegistro = False
        Try
            Cursor.Current = Cursors.WaitCursor
            Da.Fill(ds)
            If ds.Tables(0).Rows.Count = 0 Then
                VerificarRegistro = False
            ElseIf ds.Tables(0).Rows.Count = 1 Then
                VerificarRegistro = True
            ElseIf ds.Tables(0).Rows.Count > 1 Then
                VerificarRegistro = False
            End If
            Cursor.Current = Cursors.Default
        Catch er As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, er.Message, MessageBoxEffects.MessageType.ErrorType)
        Finally

        End Try
        If VerificarRegistro = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the first column of a single-row result, trimmed, and colors the label yellow. Zero
    ''' rows returns "" and turns the label red. Several rows also return "" but leave the label
    ''' color unchanged.
    ''' </summary>
    Public Function BuscarRegistro(MySQL As String, Lbl As Label) As String
        Dim Da As New MySqlDataAdapter(MySQL, BDTools.cnMySQL)
        Dim ds As New DataSet
        Dim Retorno As String = ""
        Try
            Cursor.Current = Cursors.WaitCursor
            Da.Fill(ds)
            If ds.Tables(0).Rows.Count = 1 Then
                Retorno = Trim(ds.Tables(0).Rows(0).Item(0).ToString)
                Lbl.BackColor = Color.Yellow
            ElseIf ds.Tables(0).Rows.Count = 0 Then
                Retorno = ""
                Lbl.BackColor = Color.Red
            End If
            Cursor.Current = Cursors.Default
        Catch er As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, er.Message, MessageBoxEffects.MessageType.ErrorType)
        Finally

        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Converts a yyyyMMdd integer to a date. 20170215 becomes "15" &amp; "/" &amp; "02" &amp; "/"
    ''' &amp; "2017", which is then parsed with the current culture. If parsing fails, On Error
    ''' Resume Next keeps the default of today's date.
    ''' </summary>
    Public Function CFecha(ByVal Dato As Integer) As DateTime
        On Error Resume Next
        Dim Fecha As Date = Now.Date
        Fecha = Right("00" & Right(Dato, 2), 2) & "/" & Right(Left(Dato, 6), 2) & "/" & Left(Dato, 4)
        Return Fecha
    End Function

    ''' <summary>
    ''' Matches by form Name, not by instance, so any open form sharing that Name counts as open.
    ''' The result is returned as a boxed Boolean.
    ''' </summary>
    Public Function EstaAbierto(ByVal Myform As Form)
        Dim frmAbierto As Form
        Dim Retorno As Boolean = False
        Retorno = False
        For Each frmAbierto In My.Application.OpenForms
            If Trim(frmAbierto.Name) = Trim(Myform.Name) Then Retorno = True
        Next
        Return Retorno
    End Function

    Public Function CerrarVentanas()
        Dim frmAbierto As Form
        ' Iterates over an ArrayList copy because closing a form removes it from OpenForms, which
        ' would break a live enumeration. Main and frmMenu stay open.
        For Each frmAbierto In New System.Collections.ArrayList(My.Application.OpenForms)
            ' A form that fails to close does not stop the loop.
            On Error Resume Next
            If Trim(frmAbierto.Name) <> Trim("Main") And Trim(frmAbierto.Name) <> Trim("frmMenu") Then
                frmAbierto.Close()
            End If
        Next
    End Function

    ''' <summary>
    ''' Like BuscarRegistro but without a label, and cpo picks the column (TI.T is the first).
    ''' Several rows give "".
    ''' </summary>
    Public Function BuscarDato(MySQL As String, Optional ByVal cpo As Integer = 0) As String
        Dim Da As New MySqlDataAdapter(MySQL, BDTools.cnMySQL)
        Dim ds As New DataSet
        Dim Retorno As String = ""
        Try
            Cursor.Current = Cursors.WaitCursor
            Da.Fill(ds)
            If ds.Tables(0).Rows.Count = 1 Then
                Retorno = Trim(ds.Tables(0).Rows(0).Item(cpo).ToString)
            ElseIf ds.Tables(0).Rows.Count = 0 Then
                Retorno = ""
            End If
            Cursor.Current = Cursors.Default
        Catch er As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, er.Message, MessageBoxEffects.MessageType.ErrorType)
            My.Application.DoEvents()
        Finally

        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Passes the two integers unquoted and escapes the two strings, treating Nothing as "", before
    ''' running the stored procedure through BDTools.UpdateRegistrosS.
    ''' </summary>
    Public Function CompStock(ByVal Serie As Integer, ByVal Pedido As Integer, ByVal Forma As String, ByVal Tipo As String) As String
        BDTools.UpdateRegistrosS("Call Sp_CompStock(" & Serie & "," & Pedido & " , '" & MySqlHelper.EscapeString(If(Forma, "")) & "','" & MySqlHelper.EscapeString(If(Tipo, "")) & "')")
    End Function

    ''' <summary>
    ''' Emission first requires DeliveryEntrega.AsegurarEntregaParaEmision to succeed, otherwise 0
    ''' is returned without calling the procedure. A single-row result gives the number in its first
    ''' column.
    ''' </summary>
    Public Function ComprobantePedido(ByVal Tipo As String, ByVal Serie As Integer, ByVal Pedido As Integer, ByVal Documento As Integer) As Integer
        Dim dsPed As New DataSet
        If Not DeliveryEntrega.AsegurarEntregaParaEmision(Serie, Pedido) Then
            Return 0
        End If
        dsPed = BDTools.CargaDS("call sp_pedidotofac_V2('" & MySqlHelper.EscapeString(If(Tipo, "")) & "'," & Serie & "," & Pedido & "," & Documento & ")")
        If dsPed.Tables(0).Rows.Count = 1 Then
            Return CInt(dsPed.Tables(0).Rows(0).Item(0).ToString)
        Else
            dsPed.Dispose()
        End If
        ' For an Integer function, Nothing is 0, so 0 means no document was produced here as well.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the number in the first column when sp_guiatoentrega yields exactly one row, and 0
    ''' otherwise.
    ''' </summary>
    Public Function GuiaAentregaAlmacen(ByVal Serie As Integer, ByVal Guia As Integer) As Integer
        Dim dsPed As New DataSet
        dsPed = BDTools.CargaDS("call sp_guiatoentrega(" & Serie & "," & Guia & ")")
        If dsPed.Tables(0).Rows.Count = 1 Then
            Return CInt(dsPed.Tables(0).Rows(0).Item(0).ToString)
        Else
            dsPed.Dispose()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Behaves like BuscarRegistro: one row gives the trimmed first column and a yellow label, zero
    ''' rows give "" and a red label. On error it returns "" directly.
    ''' </summary>
    Public Function ConsultaMySQL(MySQL As String, Lbl As Label) As String
        Dim Da As New MySqlDataAdapter(MySQL, BDTools.cnMySQL)
        Dim ds As New DataSet
        Dim Retorno As String = ""
        Try
            Cursor.Current = Cursors.WaitCursor
            Da.Fill(ds)
            If ds.Tables(0).Rows.Count = 1 Then
                Retorno = Trim(ds.Tables(0).Rows(0).Item(0).ToString)
                Lbl.BackColor = Color.Yellow
            ElseIf ds.Tables(0).Rows.Count = 0 Then
                Retorno = ""
                Lbl.BackColor = Color.Red
            End If
            Cursor.Current = Cursors.Default
        Catch er As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, er.Message, MessageBoxEffects.MessageType.ErrorType)
            Return ""
        Finally

        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Meant for a KeyPress handler. It lets through digits, control keys such as Backspace, and .
    ''' + / * -, and discards every other character.
    ''' </summary>
    Public Sub SoloNumeros(Text As TextBox, sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf CStr(e.KeyChar) = "." Or CStr(e.KeyChar) = "+" Or CStr(e.KeyChar) = "/" Or CStr(e.KeyChar) = "*" Or CStr(e.KeyChar) = "-" Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Checks the 11-digit RUC check digit. The first ten digits are weighted 5,4,3,2,7,6,5,4,3,2
    ''' and summed, and the check digit is 11 minus the sum mod 11, with 10 mapped to 0 and 11 to 1.
    ''' For "10000000006" the sum is 5, and 11-5 = 6 matches the last digit.
    ''' </summary>
    Public Function ValidationRUC(ruc As String) As Boolean
        Try
            ' Non-numeric input or a wrong length is raised as an exception, not returned as
            ' False, so callers must catch it.
            If Not IsNumeric(ruc) Then Throw New Exception("El valor no es numerico")

            If ruc.Length <> 11 Then Throw New Exception("Numero de digitos invalido")

            Dim dig1 As Integer = CInt(ruc.Substring(0, 1)) * 5
            Dim dig2 As Integer = CInt(ruc.Substring(1, 1)) * 4
            Dim dig3 As Integer = CInt(ruc.Substring(2, 1)) * 3
            Dim dig4 As Integer = CInt(ruc.Substring(3, 1)) * 2
            Dim dig5 As Integer = CInt(ruc.Substring(4, 1)) * 7
            Dim dig6 As Integer = CInt(ruc.Substring(5, 1)) * 6
            Dim dig7 As Integer = CInt(ruc.Substring(6, 1)) * 5
            Dim dig8 As Integer = CInt(ruc.Substring(7, 1)) * 4
            Dim dig9 As Integer = CInt(ruc.Substring(8, 1)) * 3
            Dim dig10 As Integer = CInt(ruc.Substring(9, 1)) * 2
            Dim dig11 As Integer = CInt(ruc.Substring(10, 1))

            Dim suma As Integer = dig1 + dig2 + dig3 + dig4 + dig5 + dig6 + dig7 + dig8 + dig9 + dig10
            Dim residuo As Integer = suma Mod 11
            Dim resta As Integer = 11 - residuo

            Dim digChck As Integer
            ' A remainder of 1 gives 10 and a remainder of 0 gives 11, and these are the only two
            ' results that need remapping to a single digit.
            If resta = 10 Then
                digChck = 0
            ElseIf resta = 11 Then
                digChck = 1
            Else
                digChck = resta
            End If

            If dig11 = digChck Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Module
