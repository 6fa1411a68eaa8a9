Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Sheets.v4
Imports Google.Apis.Sheets.v4.Data
Imports Google.Apis.Services
Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports Google.Apis.Util.Store
Imports MySql.Data.MySqlClient

''' <summary>
''' Copies order data from a Google Sheets spreadsheet into MySQL tables and marks a sheet row as
''' downloaded in the spreadsheet. InitializeGoogleSheets must run first: the SheetsService it
''' returns is passed to every other call, and all of them use the module-level spreadsheetId.
''' ProcesarCabecera reads columns A:AD, keeps rows whose column E is "PASAR PEDIDO" and sends them
''' to InsertarCabecera. ProcesarDetalle reads columns A:O, keeps the rows of one sale ID and sends
''' them to InsertarDetalle. Each insert pads every row with Rellenar and runs one parameterized
''' INSERT per row. InvocarActualizarEstado finds a sale by column A and has ActualizarEstado write
''' "DESCARGADO" into that row's column E with one batch update.
''' </summary>
Module GoogleSheetsToDatabase
    ' Configuración de Google Sheets
    Dim spreadsheetId As String = "SPREADSHEET_ID_AQUI" ' ID del Spreadsheet
    ''' <summary>
    ''' Resolved against the application folder. The file must hold OAuth client secrets, because
    ''' InitializeGoogleSheets reads it with GoogleClientSecrets.FromStream.
    ''' </summary>
    Dim credPath As String = Path.Combine(My.Application.Info.DirectoryPath, "Certificados\googlesheetscredenciales.json") ' Ruta del archivo JSON

    ''' <summary>
    ''' Blocks on AuthorizeAsync(...).Result. The token is kept under the key "user" in a
    ''' FileDataStore folder named token.json. Because fullPath is True, that folder is relative to
    ''' the working directory, not the user profile. On the first run a browser consent is needed.
    ''' Later runs reuse the stored token. The Spreadsheets scope gives write access, which
    ''' ActualizarEstado needs.
    ''' </summary>
    Public Function InitializeGoogleSheets() As SheetsService
        ' Cargar credenciales desde el archivo JSON
        Dim credential As GoogleClientSecrets
        ' FileMode.Open throws if the credentials file is missing, so no service is created.
        Using stream As New FileStream(credPath, FileMode.Open, FileAccess.Read)
            credential = GoogleClientSecrets.FromStream(stream)
        End Using

        ' Crear el token de usuario
        Dim userCredential = GoogleWebAuthorizationBroker.AuthorizeAsync(
        credential.Secrets,
        {SheetsService.Scope.Spreadsheets},
        "user",
        CancellationToken.None,
        New FileDataStore("token.json", True)).Result

        ' Inicializar el SheetsService
        Dim initializer As New BaseClientService.Initializer() With {
        .HttpClientInitializer = userCredential,
        .ApplicationName = "Google Sheets API VB.NET"
    }

        ' The returned service is the one every other method in this module expects as its first
        ' argument.
        Return New SheetsService(initializer)
    End Function
    ' Leer una hoja específica y filtrar filas según el criterio de PASAR PEDIDO
    Public Sub ProcesarCabecera(service As SheetsService, sheetName As String, tableName As String)
        ' A:AD spans 30 columns, which matches Rellenar(fila, 30) in InsertarCabecera, so indexes
        ' 0 to 29 always exist.
        Dim range = $"{sheetName}!A:AD" ' Rango de columnas hasta la AD
        Dim request = service.Spreadsheets.Values.Get(spreadsheetId, range)
        ' Sheets omits trailing empty cells, so the returned rows can have different lengths. The
        ' header row, if the sheet has one, is included.
        Dim response = request.Execute()
        Dim values = response.Values

        ' An empty tab only logs to the console, and InsertarCabecera is never called.
        If values Is Nothing OrElse values.Count = 0 Then
            Console.WriteLine($"No se encontraron datos en la pestaña {sheetName}.")
            Return
        End If

        ' The match is exact and case-sensitive on column E. Rows shorter than 5 cells have no
        ' column E and are dropped before row(4) is read.
        Dim filteredData = values.Where(Function(row) row.Count >= 5 AndAlso row(4).ToString() = "PASAR PEDIDO").ToList()

        ' Insertar datos filtrados en la tabla correspondiente
        InsertarCabecera(filteredData, tableName)
    End Sub

    ''' <summary>
    ''' IdVentas is compared to column B as text. With the default empty string, only rows whose
    ''' column B cell is present but empty match.
    ''' </summary>
    Public Sub ProcesarDetalle(service As SheetsService, sheetName As String, tableName As String, Optional IdVentas As String = "")
        ' A:O is 15 columns, which matches Rellenar(fila, 15) in InsertarDetalle.
        Dim range = $"{sheetName}!A:O" ' Rango de columnas hasta la 15
        Dim request = service.Spreadsheets.Values.Get(spreadsheetId, range)
        Dim response = request.Execute()
        Dim values = response.Values

        If values Is Nothing OrElse values.Count = 0 Then
            Console.WriteLine($"No se encontraron datos en la pestaña {sheetName}.")
            Return
        End If

        ' Filtrar filas cuyo valor en la columna 2 sea igual a IdVentas
        Dim filteredData = values.Where(Function(row) row.Count >= 2 AndAlso row(1).ToString() = IdVentas).ToList()

        ' Insertar datos filtrados en la tabla de detalle
        InsertarDetalle(filteredData, tableName)
    End Sub

    ''' <summary>
    ''' Each row gets its own ExecuteNonQuery call, so rows inserted before a failure stay inserted.
    ''' After padding, an empty column A is sent as the four-letter text "NULL". tableName is placed
    ''' into the SQL text, and only the values are parameters.
    ''' </summary>
    Public Sub InsertarCabecera(data As IList(Of IList(Of Object)), tableName As String)
        For Each fila In data
            ' The padding makes every index up to 29 readable, however many trailing cells Sheets
            ' left out.
            Dim row = Rellenar(fila, 30)
            ' Verifica nulos en cada columna

            Dim IDventas As String = If(String.IsNullOrEmpty(row(0).ToString()), "NULL", row(0).ToString())
            ' CDate parses with the current culture, and the time part is dropped by the format.
            ' An unparseable date throws here, outside the Try, which ends the loop, so no later
            ' rows are inserted.
            Dim FechaHora As String = Format(If(String.IsNullOrEmpty(row(1).ToString()), Date.Now, CDate(row(1).ToString())), "yyyy-MM-dd")
            ' Escanear and Producto use Nothing when empty. The text columns that follow use "" as
            ' their default instead.
            Dim Escanear As String = If(String.IsNullOrEmpty(row(2).ToString()), Nothing, row(2).ToString())
            Dim Producto As String = If(String.IsNullOrEmpty(row(3).ToString()), Nothing, row(3).ToString())
            Dim Estado As String = If(String.IsNullOrEmpty(row(4).ToString()), "", row(4).ToString())
            Dim CLIENTE As String = If(String.IsNullOrEmpty(row(5).ToString()), "", row(5).ToString())
            Dim Nombre_del_cliente As String = If(String.IsNullOrEmpty(row(6).ToString()), "", row(6).ToString())
            Dim DireccionCliente As String = If(String.IsNullOrEmpty(row(7).ToString()), "", row(7).ToString())
            Dim Tipo_Cliente As String = If(String.IsNullOrEmpty(row(8).ToString()), "", row(8).ToString())
            Dim FECHA As String = If(String.IsNullOrEmpty(row(9).ToString()), "", row(9).ToString())
            Dim HORA As String = Format(If(String.IsNullOrEmpty(row(10).ToString()), Date.Now, CDate(row(10).ToString())), "yyyy-MM-dd")

            ' Keeps only the time of day. For example, "3:45 PM" parses under the current culture
            ' and becomes "15:45:00", while a date like "2/3/2024" yields "00:00:00".
            Dim HoraReci As String
            If Not String.IsNullOrEmpty(row(11).ToString()) Then
                Dim horaDateTime As DateTime
                If DateTime.TryParse(row(11).ToString(), horaDateTime) Then
                    HoraReci = horaDateTime.ToString("HH:mm:ss") ' Solo la hora real
                Else
                    HoraReci = "00:00:00" ' Valor predeterminado si no es válido
                End If
            Else
                HoraReci = "00:00:00" ' Valor predeterminado si está vacía
            End If

            ' The cash value is passed through as the sheet's text. Only an empty cell becomes
            ' "0".
            Dim Efectivo_Recibido As String = If(Not IsDBNull(row(12)) AndAlso Not String.IsNullOrEmpty(row(12).ToString()), row(12).ToString(), "0")
            ' CDbl reads the cell with the current culture and writes it back with a dot. For
            ' example, "1500,5" under a comma-decimal culture becomes "1500.5". Non-numeric text
            ' throws outside the Try.
            Dim Devueltas As String = If(Not IsDBNull(row(13)) AndAlso Not String.IsNullOrEmpty(row(13).ToString()), CDbl(row(13)).ToString(CultureInfo.InvariantCulture), "0")
            ' Column O (index 14) is never read. The conductor parameter is always an empty
            ' string.
            Dim Conductor As String = ""
            Dim Icon As String = If(String.IsNullOrEmpty(row(15).ToString()), "", row(15).ToString())
            ' Direccion, Porcentaje_de_propina, BANCO and TOTAL_INPUT fall back to "0" when empty,
            ' the same way as Efectivo_Recibido.
            Dim Direccion As String = If(Not IsDBNull(row(16)) AndAlso Not String.IsNullOrEmpty(row(16).ToString()), row(16).ToString(), "0")
            Dim Costo_del_Domicilio As String = If(String.IsNullOrEmpty(row(17).ToString()), "", row(17).ToString())
            Dim Porcentaje_de_propina As String = If(Not IsDBNull(row(18)) AndAlso Not String.IsNullOrEmpty(row(18).ToString()), row(18).ToString(), "0")
            Dim Propina As String = If(String.IsNullOrEmpty(row(19).ToString()), "", row(19).ToString())
            Dim Medio_de_pago As String = If(String.IsNullOrEmpty(row(20).ToString()), "", row(20).ToString())
            Dim BANCO As String = If(Not IsDBNull(row(21)) AndAlso Not String.IsNullOrEmpty(row(21).ToString()), row(21).ToString(), "0")
            Dim Valor_de_transferencia As String = If(String.IsNullOrEmpty(row(22).ToString()), "", row(22).ToString())
            Dim Pedido As String = If(String.IsNullOrEmpty(row(23).ToString()), "", row(23).ToString())
            Dim AGREGAR_PRODUCTOS As String = If(String.IsNullOrEmpty(row(24).ToString()), "", row(24).ToString())
            ' Usuario, Numero_telefono, Mensaje and tipoDocumento fall back to fixed DEFAULT_
            ' placeholder texts rather than empty strings.
            Dim Usuario As String = If(String.IsNullOrEmpty(row(25).ToString()), "DEFAULT_USUARIODNI", row(25).ToString())
            Dim Numero_telefono As String = If(String.IsNullOrEmpty(row(26).ToString()), "DEFAULT_TELEFONO", row(26).ToString())
            Dim Mensaje As String = If(String.IsNullOrEmpty(row(27).ToString()), "DEFAULT_MENSAJE", row(27).ToString())
            Dim TOTAL_INPUT As String = If(Not IsDBNull(row(28)) AndAlso Not String.IsNullOrEmpty(row(28).ToString()), row(28).ToString(), "0")
            Dim tipoDocumento As String = If(String.IsNullOrEmpty(row(29).ToString()), "DEFAULT_TIPODOCUMENTO", row(29).ToString())

            ' Each placeholder below has a matching MySqlParameter in the call after Try. Keep the
            ' two lists in step when adding or renaming a parameter.
            Dim Queryy As String =
            $"INSERT INTO {tableName} (
                                    IDventas, Fecha_y_hora, Escanear, Producto, Estado, CLIENTE, Nombre_del_cliente,
                                    IdDireccion, DireccionCliente, Tipo_Cliente, FECHA, HORA, Efectivo_Recibido, Devueltas,
                                    Icon, Direccion, Costo_del_Domicilio, Porcentaje_de_propina, Propina, Medio_de_pago, BANCO,
                                    Valor_de_transferencia, Pedido, AGREGAR_PRODUCTOS, Usuario, UsuarioDni, Numero_telefono,
                                    Mensaje, TOTAL_INPUT, tipoDocumento
                                ) VALUES (
                                    @IDventas, @FechaHora, @Escanear, @Producto, @Estado,
                                    @CLIENTE, @Nombre_del_cliente, @DireccionCliente, @Tipo_Cliente, @FECHA,
                                    @HORA, @HoraReci, @Efectivo_Recibido, @Devueltas,
                                    @Conductor, @Icon, @Direccion, @Costo_del_Domicilio, @Porcentaje_de_propina, @Propina, @Medio_de_pago,
                                    @BANCO, @Valor_de_transferencia, @Pedido, @AGREGAR_PRODUCTOS, @Usuario, @Numero_telefono,
                                    @Mensaje, @TOTAL_INPUT, @tipoDocumento
)
"
            ' Only the database call is guarded. Parsing errors in the conversions above are not
            ' caught per row.
            Try
                DatabaseHelper.ExecuteNonQuery(Queryy,
                    New MySqlParameter("@IDventas", IDventas), New MySqlParameter("@FechaHora", FechaHora), New MySqlParameter("@Escanear", Escanear), New MySqlParameter("@Producto", Producto), New MySqlParameter("@Estado", Estado),
                    New MySqlParameter("@CLIENTE", CLIENTE), New MySqlParameter("@Nombre_del_cliente", Nombre_del_cliente), New MySqlParameter("@DireccionCliente", DireccionCliente), New MySqlParameter("@Tipo_Cliente", Tipo_Cliente), New MySqlParameter("@FECHA", FECHA),
                    New MySqlParameter("@HORA", HORA), New MySqlParameter("@HoraReci", HoraReci), New MySqlParameter("@Efectivo_Recibido", Efectivo_Recibido), New MySqlParameter("@Devueltas", Devueltas),
                    New MySqlParameter("@Conductor", Conductor), New MySqlParameter("@Icon", Icon), New MySqlParameter("@Direccion", Direccion), New MySqlParameter("@Costo_del_Domicilio", Costo_del_Domicilio), New MySqlParameter("@Porcentaje_de_propina", Porcentaje_de_propina), New MySqlParameter("@Propina", Propina), New MySqlParameter("@Medio_de_pago", Medio_de_pago),
                    New MySqlParameter("@BANCO", BANCO), New MySqlParameter("@Valor_de_transferencia", Valor_de_transferencia), New MySqlParameter("@Pedido", Pedido), New MySqlParameter("@AGREGAR_PRODUCTOS", AGREGAR_PRODUCTOS), New MySqlParameter("@Usuario", Usuario), New MySqlParameter("@Numero_telefono", Numero_telefono),
                    New MySqlParameter("@Mensaje", Mensaje), New MySqlParameter("@TOTAL_INPUT", TOTAL_INPUT), New MySqlParameter("@tipoDocumento", tipoDocumento))
            Catch ex As Exception
                ' As UpdateRegistrosS did: the failed row is logged and shown, and the next rows go on.
                EventLogHelper.LogError("SQL", ex, Queryy)
                ' This reports one message per failing row on the main form's label.
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Works the same way as InsertarCabecera, with one INSERT per row and a separate catch for
    ''' each row, but it fills 15 columns.
    ''' </summary>
    Public Sub InsertarDetalle(data As IList(Of IList(Of Object)), tableName As String)
        For Each fila In data
            ' The padding guarantees indexes 0 to 14, the width of the A:O range.
            Dim row = Rellenar(fila, 15)

            ' An empty cell is sent as Nothing here, rather than the "" or "NULL" used in the
            ' header insert.
            Dim IPosicion As String = If(String.IsNullOrEmpty(row(0).ToString()), Nothing, row(0).ToString())
            Dim IDventas As String = If(String.IsNullOrEmpty(row(1).ToString()), Nothing, row(1).ToString())
            Dim Categoria As String = If(String.IsNullOrEmpty(row(2).ToString()), Nothing, row(2).ToString())
            Dim Usuario As String = If(String.IsNullOrEmpty(row(3).ToString()), Nothing, row(3).ToString())
            Dim UsuarioDni As String = If(String.IsNullOrEmpty(row(4).ToString()), Nothing, row(4).ToString())
            Dim Nombre As String = If(String.IsNullOrEmpty(row(5).ToString()), Nothing, row(5).ToString())
            Dim Cantidad As Decimal = 0
            ' Commas become dots before an invariant parse, so "12,5" gives 12.5. Text that still
            ' fails, such as "1.500,25" which becomes "1.500.25", leaves the value at 0.
            Decimal.TryParse(row(6).ToString().Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture, Cantidad)
            Dim Precio As Decimal = 0
            Decimal.TryParse(row(7).ToString().Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture, Precio)
            Dim PrecioTotal As Decimal = 0
            Decimal.TryParse(row(8).ToString().Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture, PrecioTotal)
            Dim Estado As String = If(String.IsNullOrEmpty(row(9).ToString()), Nothing, row(9).ToString())
            Dim Comentarios As String = If(String.IsNullOrEmpty(row(10).ToString()), Nothing, row(10).ToString())
            Dim Imagen As String = If(String.IsNullOrEmpty(row(11).ToString()), Nothing, row(11).ToString())
            ' Same parsing as the header dates: an empty cell gives today, and unparseable text
            ' throws outside the Try.
            Dim Fecha As String = Format(If(String.IsNullOrEmpty(row(12).ToString()), Date.Now, CDate(row(12).ToString())), "yyyy-MM-dd")
            Dim Cliente As String = If(String.IsNullOrEmpty(row(13).ToString()), Nothing, row(13).ToString())
            Dim TipoDocumento As String = If(String.IsNullOrEmpty(row(14).ToString()), Nothing, row(14).ToString())

            ' Query de inserción en la tabla detalle
            Dim Queryy =
                $"INSERT INTO {tableName} (
                                idPosicion, IDventas, Categoria, Usuario, UsuarioDni, Nombre, 
                                Cantidad, Precio, PrecioTotal, Estado, Comentarios, Imagen, Fecha, Cliente, TipoDocumento
                            ) VALUES (
                                @IPosicion, @IDventas, @Categoria, @Usuario, @UsuarioDni, @Nombre, 
                                @Cantidad, @Precio, @PrecioTotal, @Estado, @Comentarios, @Imagen, 
                                @Fecha, @Cliente, @TipoDocumento
                            )"
            ' As in the header insert, only the INSERT itself is inside the Try.
            Try
                DatabaseHelper.ExecuteNonQuery(Queryy,
                    New MySqlParameter("@IPosicion", IPosicion), New MySqlParameter("@IDventas", IDventas), New MySqlParameter("@Categoria", Categoria), New MySqlParameter("@Usuario", Usuario), New MySqlParameter("@UsuarioDni", UsuarioDni), New MySqlParameter("@Nombre", Nombre),
                    New MySqlParameter("@Cantidad", Cantidad), New MySqlParameter("@Precio", Precio), New MySqlParameter("@PrecioTotal", PrecioTotal), New MySqlParameter("@Estado", Estado), New MySqlParameter("@Comentarios", Comentarios), New MySqlParameter("@Imagen", Imagen),
                    New MySqlParameter("@Fecha", Fecha), New MySqlParameter("@Cliente", Cliente), New MySqlParameter("@TipoDocumento", TipoDocumento))
            Catch ex As Exception
                ' As UpdateRegistrosS did: the failed row is logged and shown, and the next rows go on.
                EventLogHelper.LogError("SQL", ex, Queryy)
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' A row's position in data is taken as its sheet row. Every non-Nothing entry produces one
    ''' request that sets column E to "DESCARGADO". Each request calls GetSheetId, which costs one
    ''' extra spreadsheet read per row.
    ''' </summary>
    Public Sub ActualizarEstado(service As SheetsService, sheetName As String, data As IList(Of IList(Of Object)))
        Dim requests As New List(Of Request)
        For Each Row In data
            ' InvocarActualizarEstado relies on this skip. It passes a list where every row except
            ' the target is Nothing.
            If Row Is Nothing Then Continue For
            ' Obtener el índice de la fila en la Hoja 1
            Dim rowIndex As Integer = data.IndexOf(Row) + 1 ' Ajuste a indexación de Sheets (comienza desde 1)

            ' Actualizar la celda en la Hoja 1, columna E
            requests.Add(New Request With {
            .UpdateCells = New UpdateCellsRequest With {
                              .Range = New GridRange With {
                                  .SheetId = GetSheetId(service, sheetName), ' Obtiene el ID de la pestaña
                                  .StartRowIndex = rowIndex - 1, ' Índice de inicio (fila en Sheets)
                                  .EndRowIndex = rowIndex,       ' Índice fin exclusivo
                                  .StartColumnIndex = 4,         ' Columna E (índice 4)
                                  .EndColumnIndex = 5            ' Columna E (índice 5 exclusivo)
                              },
                              .Fields = "userEnteredValue", ' Solo actualiza el valor ingresado por el usuario
                              .Rows = New List(Of RowData) From {
                                  New RowData With {
                                      .Values = New List(Of CellData) From {
                                          New CellData With {
                                              .UserEnteredValue = New ExtendedValue With {
                                                  .StringValue = "DESCARGADO"
                                              }
                                          }
                                      }
                                  }
                              }
                          }
        })
        Next

        ' Crear la solicitud de batch update
        Dim batchUpdateRequest As New BatchUpdateSpreadsheetRequest With {
        .Requests = requests
    }

        ' All the cell updates built above are sent in one BatchUpdate call.
        service.Spreadsheets.BatchUpdate(batchUpdateRequest, spreadsheetId).Execute()
    End Sub

    ''' <summary>
    ''' Re-reads the whole tab, so the positions in data match current sheet rows. Only the first
    ''' row whose column A equals idVentaBuscar is marked.
    ''' </summary>
    Public Sub InvocarActualizarEstado(service As SheetsService, sheetName As String, idVentaBuscar As String)
        Dim data = ObtenerDatosDeLaHoja(service, sheetName)

        ' Buscar la fila que contiene el IDVenta
        For Each Row In data
            ' Exact, case-sensitive text comparison against column A.
            Dim idVenta As String = Row(0).ToString() ' Columna A
            If idVenta = idVentaBuscar Then
                ' The list has the same length as data, with every row except the match replaced
                ' by Nothing. ActualizarEstado then builds a single request, and IndexOf still
                ' reports the row's original position.
                ActualizarEstado(service, sheetName, data.Select(Function(r) If(r Is Row, r, Nothing)).ToList())
                Return
            End If
        Next

        ' When nothing matches, the sheet is left untouched and only the console is told.
        Console.WriteLine("IDVenta no encontrado.")
    End Sub

    Public Function ObtenerDatosDeLaHoja(service As SheetsService, sheetName As String) As IList(Of IList(Of Object))
        ' A bare sheet name as the range returns the tab's whole used area, not a fixed set of
        ' columns.
        Dim request = service.Spreadsheets.Values.Get(spreadsheetId, sheetName)
        Dim response = request.Execute()
        Return response.Values
    End Function

    ''' <summary>
    ''' Fetches the spreadsheet metadata on every call and matches the tab title exactly.
    ''' </summary>
    Public Function GetSheetId(service As SheetsService, sheetName As String) As Integer
        Dim spreadsheet = service.Spreadsheets.Get(spreadsheetId).Execute()
        Dim sheet = spreadsheet.Sheets.FirstOrDefault(Function(s) s.Properties.Title = sheetName)
        ' Both branches are Integer?, and .Value unwraps the result. A title that is not found
        ' yields -1.
        Return If(sheet IsNot Nothing, sheet.Properties.SheetId, New Integer?(-1)).Value
    End Function

    ''' <summary>
    ''' Returns a new list, so the row lists from the API response are left unchanged. Rows already
    ''' at least columnas long are copied as they are and never cut.
    ''' </summary>
    Private Function Rellenar(fila As IList(Of Object), columnas As Integer) As IList(Of Object)
        Dim copia As New List(Of Object)(fila)
        ' Appends "" cells, so the callers' row(i).ToString() calls see an empty string instead of
        ' an index error.
        While copia.Count < columnas
            copia.Add("")
        End While
        Return copia
    End Function
End Module
