Imports System.Management

Public Module ImpresoraHelper

#Region "Sustituciones silenciosas (sesión)"

    ' Impresoras que el usuario ya redireccionó en esta sesión.
    Private ReadOnly _reemplazos As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

#End Region

#Region "Descubrimiento (PrinterSettings)"

    ''' <summary>
    ''' Any failure yields "", which callers treat as no printer.
    ''' </summary>
    Public Function ImpresoraPorDefecto() As String
        Try
            Return New Drawing.Printing.PrinterSettings().PrinterName
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A blank name or a failed enumeration gives False.
    ''' </summary>
    Public Function ImpresoraInstalada(ByVal nombre As String) As Boolean
        If String.IsNullOrWhiteSpace(nombre) Then Return False
        Try
            For Each p As String In Drawing.Printing.PrinterSettings.InstalledPrinters
                If String.Equals(p, nombre, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        Catch
        End Try
        Return False
    End Function

    ''' <summary>Mapa nombre -> WorkOffline (True = fuera de línea). Una sola consulta WMI.</summary>
    Friend Function MapaOffline() As Dictionary(Of String, Boolean)
        ' Keys ignore case so installed-printer names match WMI names in any casing. An unreadable
        ' WorkOffline counts as online, and any WMI failure returns an empty map.
        Dim mapa As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Try
            Using s As New Management.ManagementObjectSearcher("SELECT Name, WorkOffline FROM Win32_Printer")
                For Each o As Management.ManagementObject In s.Get()
                    Dim nom As String = Convert.ToString(o("Name"))
                    If String.IsNullOrEmpty(nom) Then Continue For
                    Dim off As Boolean = False
                    Try : off = Convert.ToBoolean(o("WorkOffline")) : Catch : End Try
                    mapa(nom) = off
                Next
            End Using
        Catch
        End Try
        Return mapa
    End Function

    ''' <summary>Instalada Y en línea (no fuera de línea).</summary>
    Public Function ImpresoraEnLinea(ByVal nombre As String) As Boolean
        If Not ImpresoraInstalada(nombre) Then Return False
        ' Each call runs a fresh WMI query.
        Return EnLineaSegun(MapaOffline(), nombre)
    End Function

    Friend Function EnLineaSegun(ByVal mapa As Dictionary(Of String, Boolean), ByVal nombre As String) As Boolean
        ' An empty map means the WMI query failed or found nothing, so every printer counts as
        ' online rather than blocking printing. A printer absent from a non-empty map also counts
        ' as online.
        If mapa Is Nothing OrElse mapa.Count = 0 Then Return True ' No se pudo consultar: no bloquear
        Dim off As Boolean
        If mapa.TryGetValue(nombre, off) Then Return Not off
        Return True
    End Function

#End Region

#Region "Documento → impresora (tbl_imprinters, por serie y terminal)"

    Friend Function EtiquetaTD(ByVal td As String) As String
        ' Null becomes empty and the code is trimmed and upper-cased, so " pd" matches "PD".
        ' Unknown codes keep their raw text, e.g. "12" gives "Documento 12".
        Select Case (If(td, "")).Trim.ToUpperInvariant
            Case "01" : Return "Factura"
            Case "03" : Return "Boleta"
            Case "07" : Return "Nota de crédito"
            Case "08" : Return "Nota de débito"
            Case "09" : Return "Guía / OC"
            Case "PD" : Return "Pedido / precuenta"
            Case "" : Return "Documento"
            Case Else : Return "Documento " & td
        End Select
    End Function

    Private Function EscSql(ByVal s As String) As String
        Return (If(s, "")).Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>TDs configurados para una serie+terminal. Cada fila: {TD, Impresora}.</summary>
    Friend Function DocumentosConfigurados(ByVal serie As Integer, ByVal terminal As String) As List(Of String())
        Dim lista As New List(Of String())
        Dim ds As DataSet
        Try
            ' A NULL Impresora comes back as "", so callers only test for blank.
            ds = BDTools.CargaDS("SELECT TD, IFNULL(Impresora,'') AS Imp FROM tbl_imprinters " &
                                 "WHERE Serie=" & serie & " AND Terminal='" & EscSql(terminal) & "' ORDER BY TD")
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each r As DataRow In ds.Tables(0).Rows
                    lista.Add(New String() {Convert.ToString(r("TD")), Convert.ToString(r("Imp"))})
                Next
            End If
        Catch
        End Try
        ' Query errors are swallowed, giving the same empty list as no rows.
        Return lista
    End Function

    ' True when the last call to GuardarImpresoraDocumento hit a database error.
    Private _guardadoFallido As Boolean

    ''' <summary>Upsert puntual de un TD. Si no existe la fila, la crea copiando formato de la serie.</summary>
    Friend Sub GuardarImpresoraDocumento(ByVal td As String, ByVal serie As Integer, ByVal terminal As String, ByVal impresora As String)
        ' Nothing is saved without a TD, a series above zero and a terminal. Preview calls with
        ' serie=0 therefore never write.
        _guardadoFallido = False
        If String.IsNullOrWhiteSpace(td) OrElse serie <= 0 OrElse String.IsNullOrWhiteSpace(terminal) Then Exit Sub
        Dim tdE As String = EscSql(td), teE As String = EscSql(terminal), imE As String = EscSql(impresora)
        Try
            Dim n As Integer = CInt(Val(Convert.ToString(Conexion.BuscarDato(
                "SELECT COUNT(*) FROM tbl_imprinters WHERE TD='" & tdE & "' AND Serie=" & serie & " AND Terminal='" & teE & "'", 0))))
            If n > 0 Then
                If Not BDTools.UpdateRegistrosS("UPDATE tbl_imprinters SET Impresora='" & imE & "' WHERE TD='" & tdE &
                                         "' AND Serie=" & serie & " AND Terminal='" & teE & "'") Then _guardadoFallido = True
            Else
                ' Crear la fila copiando el formato (papel/driver/preview) de la serie
                Dim tipo As Integer = 2, papel As Integer = 3, drv As Integer = 0, prev As Integer = 0
                ' Defaults 2/3/0/0 apply when the series has no row on this terminal or the read
                ' fails. A Tipo or Papel of zero or less falls back to the same default, while
                ' Driver and Preview keep whatever Val returns.
                Try
                    Dim ds As DataSet = BDTools.CargaDS("SELECT Tipo, Papel, Driver, Preview FROM tbl_imprinters WHERE Serie=" & serie & " AND Terminal='" & teE & "' LIMIT 1")
                    If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                        Dim r As DataRow = ds.Tables(0).Rows(0)
                        tipo = CInt(Val(Convert.ToString(r("Tipo")))) : papel = CInt(Val(Convert.ToString(r("Papel")))) : drv = CInt(Val(Convert.ToString(r("Driver")))) : prev = CInt(Val(Convert.ToString(r("Preview"))))
                        If papel <= 0 Then papel = 3
                        If tipo <= 0 Then tipo = 2
                    End If
                Catch
                End Try
                ' If this insert hits a duplicate key, only Impresora is overwritten and the
                ' copied format values are not applied.
                If Not BDTools.UpdateRegistrosS("INSERT INTO tbl_imprinters (TD, Serie, Terminal, Impresora, Tipo, Papel, Driver, Preview) VALUES ('" & tdE & "', " & serie & ", '" & teE & "', '" & imE & "', " & tipo & ", " & papel & ", " & drv & ", " & prev & ") ON DUPLICATE KEY UPDATE Impresora='" & imE & "'") Then _guardadoFallido = True
            End If
        Catch ex As Exception
            _guardadoFallido = True
            ' Logging is wrapped so a failing logger cannot raise out of the save.
            Try : EventLogHelper.LogError("ImpresoraHelper.GuardarImpresoraDocumento", ex, "td=" & td & " serie=" & serie) : Catch : End Try
        End Try
    End Sub

#End Region

#Region "Punto único de acceso"

    ''' <summary>
    ''' Devuelve la impresora a usar y, si es inviable, la sustituye SILENCIOSAMENTE por
    ''' la predeterminada (o por la que el usuario ya eligió en esta sesión). Solo cuando no
    ''' hay reemplazo posible aparece el selector modal (SelectorImpresoras), desde el que
    ''' se puede reasignar la impresora directamente. Devuelve "" si el usuario cancela.
    ''' Para preview/exportación (PDF) úsala con terminal="" y serie=0: el guardado en BD salta.
    ''' </summary>
    ''' <param name="titulo">Título del diálogo de impresión.</param>
    Public Function ResolverImpresora(ByVal impresoraConfig As String, Optional ByVal td As String = "",
                                      Optional ByVal serie As Integer = 0, Optional ByVal terminal As String = "",
                                      Optional ByVal titulo As String = "Imprimir") As String
        ' A blank terminal becomes the machine name, which is the Terminal value rows are saved
        ' under.
        If String.IsNullOrWhiteSpace(terminal) Then terminal = My.Computer.Name
        ' A blank setting means the default printer. If there is no default either, objetivo stays
        ' "" and the flow reaches the selector.
        Dim objetivo As String = If(String.IsNullOrWhiteSpace(impresoraConfig), ImpresoraPorDefecto(), impresoraConfig.Trim)

        ' 1) Objetivo disponible y en línea → silencioso.
        If ImpresoraInstalada(objetivo) AndAlso ImpresoraEnLinea(objetivo) Then Return objetivo

        ' 2) Sustitución de sesión → silencioso.
        If Not String.IsNullOrWhiteSpace(objetivo) AndAlso _reemplazos.ContainsKey(objetivo) Then
            Dim sust As String = _reemplazos(objetivo)
            ' A saved substitute is used only while it is installed and online. Otherwise the
            ' dialog appears again and its choice replaces the entry.
            If ImpresoraInstalada(sust) AndAlso ImpresoraEnLinea(sust) Then Return sust
        End If

        ' 3) No hay salida disponible → selector modal.
        Dim permitirGuardar As Boolean = (BDTools.ModoTrabajo = 0 AndAlso serie > 0 AndAlso Not String.IsNullOrWhiteSpace(td))
        Dim elegida As String = SelectorImpresoras.Elegir(objetivo, titulo, td, serie, terminal, permitirGuardar)
        ' The choice is remembered against the original target for the rest of the session, so
        ' later jobs for that printer skip the dialog. A blank target is never remembered.
        If Not String.IsNullOrWhiteSpace(elegida) AndAlso Not String.IsNullOrWhiteSpace(objetivo) Then _reemplazos(objetivo) = elegida
        Return elegida
    End Function

    ''' <summary>
    ''' Garantiza que el TD (+serie+terminal) tenga impresora configurada. Si ya la tiene
    ''' no interviene; si no, abre el selector modal para asignarla. Devuelve True si el TD
    ''' queda con impresora. Úsala antes de imprimir/previsualizar un documento.
    ''' </summary>
    Public Function AsegurarImpresoraDocumento(ByVal td As String, ByVal serie As Integer,
                                              Optional ByVal terminal As String = "",
                                              Optional ByVal titulo As String = "Seleccionar impresora") As Boolean
        If String.IsNullOrWhiteSpace(td) OrElse serie <= 0 Then Return False
        If String.IsNullOrWhiteSpace(terminal) Then terminal = My.Computer.Name
        ' Leer directo (siempre fresco).
        Try
            Dim imp As String = Convert.ToString(Conexion.BuscarDato(
                "SELECT IFNULL(Impresora,'') FROM tbl_imprinters WHERE TD='" & EscSql(td) & "' AND Serie=" & serie & " AND Terminal='" & EscSql(terminal) & "' LIMIT 1", 0))
            ' Only a non-blank printer counts as configured. A read error falls through to the
            ' dialog.
            If Not String.IsNullOrWhiteSpace(imp) Then Return True
        Catch
        End Try
        ' Sin impresora asignada → pedirla.
        Dim permitirGuardar As Boolean = (BDTools.ModoTrabajo = 0)
        Dim elegida As String = SelectorImpresoras.Elegir("", titulo, td, serie, terminal, permitirGuardar)
        If String.IsNullOrWhiteSpace(elegida) Then Return False
        ' This saves even if the current TD was unchecked in the checklist or the checklist was
        ' not shown. The TD therefore ends up with the chosen printer unless the save fails.
        GuardarImpresoraDocumento(td, serie, terminal, elegida)
        If _guardadoFallido Then Return False
        Return True
    End Function

#End Region

End Module
