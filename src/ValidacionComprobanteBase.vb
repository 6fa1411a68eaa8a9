Option Strict On
Option Explicit On

Imports MySql.Data.MySqlClient

Public Module ValidacionComprobanteBase
    ' Resultado de consultar el monitor local por un comprobante ya emitido.
    Private Enum Situacion
        Aceptado
        EnTramite
        Rechazado
        DadoDeBaja
        NoEncontrado
    End Enum

    ''' <summary>
    ''' String states default to "", so callers can compare or display them without checking for
    ''' Nothing.
    ''' </summary>
    Private Class EstadoBase
        Public Property Situacion   As Situacion
        Public Property EstadoEnvio As String = ""
        Public Property EstadoRespuesta As String = ""
        Public Property EstadoComprobante As String = ""
        Public Property EstadoBaja As String = ""
        Public Property FechaEmision As Date?
    End Class

    ' Candado previo a emitir una Nota de Crédito o de Débito contra un comprobante
    ' elegido. Si el documento todavía no fue Aceptado por SUNAT, SUNAT rechaza la
    ' nota con el código 2121 y el documento queda atascado en el monitor.
    ' Esta validación bloquea la emisión o advierte mientras el comprobante siga en trámite.
    Public Function PuedeEmitirNota(owner As Form, tipo As String, serie As String, numero As String, Optional esNotaDebito As Boolean = False) As Boolean
        Dim etiqueta As String = If(esNotaDebito, "Nota de Débito", "Nota de Crédito")
        Dim doc As String = $"{tipo}-{serie}-{numero}"

        ' Una Transferencia Gratuita tiene total 0.00 ante SUNAT: la nota se emitirá
        ' por monto cero, igual que su comprobante, y no genera movimiento de cobranza.
        If EsTransferenciaGratuita(tipo, serie, numero) Then
            Dim respuesta As DialogResult = MessageBox.Show(owner,
                $"El comprobante {doc} es una Transferencia Gratuita: su total ante SUNAT es 0.00." & vbCrLf & vbCrLf &
                $"La {etiqueta} se emitirá por MONTO CERO, con sus líneas declaradas como " &
                "transferencia gratuita. No genera nota de abono ni movimiento de cobranza." & vbCrLf & vbCrLf &
                "Si el comprobante todavía está dentro del plazo, la Comunicación de Baja " &
                "es el camino más limpio para anularlo." & vbCrLf & vbCrLf &
                $"¿Continuar con la {etiqueta}?",
                "Transferencia Gratuita", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            If respuesta = DialogResult.No Then Return False
        End If

        Dim estado As EstadoBase
        ' A failed lookup does not block by itself. It is logged, and the user decides whether to
        ' go ahead.
        Try
            estado = ConsultarEstado(tipo, serie, numero)
        Catch ex As Exception
            EventLogHelper.LogError("ValidacionComprobanteBase.PuedeEmitirNota", ex, doc)
            Dim ans As DialogResult = MessageBox.Show(owner,
                $"No se pudo verificar el estado del comprobante {doc} ante SUNAT." & vbCrLf & vbCrLf &
                "Si el comprobante no fue aceptado, SUNAT va a rechazar la nota con el código 2121 y el documento quedará atascado en el monitor." & vbCrLf & vbCrLf &
                "¿Continuar de todas formas?",
                "No se pudo validar el comprobante base",
                MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            Return (ans = DialogResult.Yes)
        End Try

        Select Case estado.Situacion
            Case Situacion.Aceptado
                ' The age notice is shown only for accepted invoices and never changes the result.
                AdvertirAntiguedad(owner, doc, estado.FechaEmision, etiqueta)
                Return True

            Case Situacion.EnTramite
                MessageBox.Show(owner,
                    $"El comprobante {doc} aún no ha sido aceptado por SUNAT " &
                    $"(estado actual: {estado.EstadoEnvio}/{estado.EstadoComprobante})." & vbCrLf & vbCrLf &
                    $"Espere a que SUNAT confirme antes de emitir una {etiqueta}." & vbCrLf & vbCrLf &
                    "Si emite ahora, SUNAT rechazará la nota y quedará un documento atascado en el monitor.",
                    $"No se puede emitir la {etiqueta}",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False

            Case Situacion.DadoDeBaja
                MessageBox.Show(owner,
                    $"El comprobante {doc} ya fue dado de baja previamente ante SUNAT." & vbCrLf & vbCrLf &
                    $"No se pueden emitir {etiqueta}s sobre comprobantes anulados.",
                    "Comprobante dado de baja",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False

            Case Situacion.Rechazado
                MessageBox.Show(owner,
                    $"El comprobante {doc} fue RECHAZADO por SUNAT, así que no existe en su registro." & vbCrLf & vbCrLf &
                    $"No corresponde emitir una {etiqueta} ni una Comunicación de Baja: no se puede " &
                    "anular algo que para SUNAT nunca llegó a existir." & vbCrLf & vbCrLf &
                    "Lo que corresponde es corregir el motivo del rechazo y volver a emitir el comprobante." & vbCrLf &
                    $"Motivo informado por SUNAT: {If(estado.EstadoRespuesta = "", "(sin detalle)", estado.EstadoRespuesta)}",
                    "Comprobante rechazado por SUNAT",
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False

            ' Every other Situacion value is handled above, so this branch is reached only for
            ' NoEncontrado.
            Case Else ' NoEncontrado
                Dim ans As DialogResult = MessageBox.Show(owner,
                    $"El comprobante {doc} no existe en el monitor local de SUNAT." & vbCrLf & vbCrLf &
                    "Puede tratarse de un documento migrado o emitido en otro sistema. " &
                    "Verifique manualmente que SUNAT lo haya aceptado antes de continuar." & vbCrLf & vbCrLf &
                    "¿Continuar de todas formas?",
                    "Comprobante no encontrado en el monitor",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                Return (ans = DialogResult.Yes)
        End Select
    End Function

    ' Una Transferencia Gratuita tiene total 0.00 ante SUNAT: su nota se emite por
    ' MONTO CERO y no genera movimiento de cobranza. Se detecta por el Id_condPago = 3
    ' de la venta (solo facturas y boletas).
    Friend Const CONDPAGO_TRANSFERENCIA_GRATUITA As Integer = 3
    Public Function EsTransferenciaGratuita(tipo As String, serie As String, numero As String) As Boolean
        Try
            ' Only types 01 and 03 can be free transfers. Any other type returns False without
            ' querying.
            If tipo <> "01" AndAlso tipo <> "03" Then Return False
            ' The serie maps to id_terminal and the numero to id_venta of the sale header.
            Dim v As String = Conexion.BuscarDato(
                "SELECT IFNULL(Id_condPago, 0) FROM tbl_ventah " &
                $"WHERE id_terminal = {CInt(Val(serie))}" &
                $"   AND id_venta    = {CInt(Val(numero))}" &
                $"   AND tipdoc      = '{tipo}'", 0)
            Dim condPago As Integer = 0
            ' An empty or non-numeric result counts as not a free transfer.
            If Not Integer.TryParse(v, condPago) Then Return False
            Return condPago = CONDPAGO_TRANSFERENCIA_GRATUITA
        Catch ex As Exception
            EventLogHelper.LogError("ValidacionComprobanteBase.EsTransferenciaGratuita", ex,
                                    $"{tipo}-{serie}-{numero}")
            ' On any error the invoice is treated as an ordinary one, so PuedeEmitirNota goes on
            ' to the normal status check.
            Return False
        End Try
    End Function

    ' Lee el estado más reciente del comprobante emitido en el monitor local, considerando
    ' los estados reportados por SUNAT (envío, respuesta, comprobante) y si ya existe
    ' una Comunicación de Baja aceptada.
    Private Function ConsultarEstado(tipo As String, serie As String, numero As String) As EstadoBase
        Dim estado As New EstadoBase With {.Situacion = Situacion.NoEncontrado}

        Dim sql As String =
            "SELECT UPPER(TRIM(IFNULL(estado_envio_sunat,'')))  AS envio, " &
            "       UPPER(TRIM(IFNULL(estado_respuesta,'')))    AS respuesta, " &
            "       UPPER(TRIM(IFNULL(estado_comprobante,'')))  AS comprobante, " &
            "       UPPER(TRIM(IFNULL(estado_baja,'')))         AS baja, " &
            "       fecha_emision " &
            "  FROM tbl_monitor_sunat_pe " &
            " WHERE tipo_documento = @tipo " &
            "   AND CAST(serie  AS UNSIGNED) = CAST(@serie  AS UNSIGNED) " &
            "   AND CAST(numero AS UNSIGNED) = CAST(@numero AS UNSIGNED) " &
            " ORDER BY id DESC LIMIT 1"

        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(sql,
            New MySqlParameter("@tipo", tipo),
            New MySqlParameter("@serie", serie),
            New MySqlParameter("@numero", numero))

        ' With no row, the default NoEncontrado set above is returned, and FechaEmision stays
        ' Nothing.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return estado

        Dim r As DataRow = dt.Rows(0)
        estado.EstadoEnvio       = r("envio").ToString()
        estado.EstadoRespuesta   = r("respuesta").ToString()
        estado.EstadoComprobante = r("comprobante").ToString()
        estado.EstadoBaja        = r("baja").ToString()

        ' A NULL issue date leaves FechaEmision empty, which makes AdvertirAntiguedad skip the age
        ' warning.
        If Not r.IsNull("fecha_emision") Then estado.FechaEmision = Convert.ToDateTime(r("fecha_emision"))

        ' Order matters here. An accepted voiding wins even when the send and document states also
        ' read ACCEPTED. Acceptance then needs all three states to agree. Anything not accepted or
        ' rejected, including empty or unknown values, falls through to EnTramite.
        If estado.EstadoBaja = "ACEPTADO" Then
            estado.Situacion = Situacion.DadoDeBaja
        ElseIf estado.EstadoEnvio = "ACEPTADO" AndAlso estado.EstadoRespuesta = "PROCESADO" AndAlso estado.EstadoComprobante = "ACEPTADO" Then
            estado.Situacion = Situacion.Aceptado
        ElseIf estado.EstadoEnvio = "RECHAZADO" OrElse estado.EstadoComprobante = "RECHAZADO" OrElse estado.EstadoEnvio = "ERROR" Then
            ' Rechazado o con error de emisión: el documento no designa ningún registro
            ' válido en la base de SUNAT. Bloqueamos tanto la nota como la baja porque
            ' no hay nada legítimo que anular contra el comprobante.
            estado.Situacion = Situacion.Rechazado
        Else
            estado.Situacion = Situacion.EnTramite
        End If

        Return estado
    End Function

    ' Si el documento base tiene 12 meses o más, se avisa que la nota podría ya no
    ' corresponder. Este aviso no bloquea, solo informa.
    Private Sub AdvertirAntiguedad(owner As Form, doc As String, fechaEmision As Date?, etiquetaNota As String)
        If Not fechaEmision.HasValue Then Return
        ' DateDiff with DateInterval.Month counts month boundaries crossed, not whole months
        ' elapsed. An invoice dated on the last day of a month and checked on the first day of the
        ' month twelve months later gives 12 and warns, even though it is barely eleven months
        ' old.
        Dim meses As Integer = CInt(DateDiff(DateInterval.Month, fechaEmision.Value, Date.Today))
        If meses < 12 Then Return
        MessageBox.Show(owner,
            $"El comprobante {doc} fue emitido hace {meses} meses ({fechaEmision.Value:dd/MM/yyyy})." & vbCrLf & vbCrLf &
            $"SUNAT admite hasta 12 meses para emitir una {etiquetaNota} por error, y solo 7 días " &
            "para las de descuento global. Verifique que el motivo de la nota siga siendo válido.",
            "Comprobante base antiguo", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ' Candado previo a enviar una Comunicación de Baja. Mismo criterio que la nota:
    ' solo corresponde dar de baja comprobantes que SUNAT efectivamente recibió.
    '   - Aceptado             : baja permitida.
    '   - DadoDeBaja/Rechazado/EnTramite: se informa y no se comunica la baja.
    '   - NoEncontrado         : se advierte y se pide confirmación.
    '   - yaAnuladoLocalmente  : los avisos aclaran que el documento ya quedó anulado
    '     en el sistema y que solo no se envía la comunicación a SUNAT.
    Public Function PuedeComunicarBaja(owner As Form, tipo As String, serie As String,
                                       numero As String, Optional yaAnuladoLocalmente As Boolean = False) As Boolean
        Dim doc As String = $"{tipo}-{serie}-{numero}"
        Dim estado As EstadoBase
        ' This extra text is appended only to the rejected and in-progress messages. It stays
        ' empty unless the document was already voided locally.
        Dim matiz As String = If(yaAnuladoLocalmente,
            Environment.NewLine & Environment.NewLine &
            $"El documento {doc} SÍ quedó anulado en el sistema (se revirtieron stock y cuentas). " &
            "Lo único que no se envía es la comunicación a SUNAT.", "")

        ' As with notes, a failed status lookup is logged and left to the user to confirm.
        Try
            estado = ConsultarEstado(tipo, serie, numero)
        Catch ex As Exception
            EventLogHelper.LogError("ValidacionComprobanteBase.PuedeComunicarBaja", ex, doc)
            Dim ans As DialogResult = MessageBox.Show(owner,
                $"No se pudo verificar el estado del comprobante {doc} ante SUNAT." & Environment.NewLine & Environment.NewLine &
                "¿Continuar con la Comunicación de Baja de todas formas?",
                "No se pudo validar el comprobante", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            Return (ans = DialogResult.Yes)
        End Try

        Select Case estado.Situacion
            Case Situacion.Aceptado
                ' Unlike the note path, voiding an accepted invoice shows no age warning.
                Return True

            Case Situacion.DadoDeBaja
                MessageBox.Show(owner,
                    $"El comprobante {doc} ya fue dado de baja ante SUNAT.",
                    "Comprobante ya anulado", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False

            Case Situacion.Rechazado
                MessageBox.Show(owner,
                    $"El comprobante {doc} fue RECHAZADO por SUNAT, así que no figura en su registro." &
                    Environment.NewLine & Environment.NewLine &
                    "No hay nada que dar de baja: la Comunicación de Baja retira comprobantes que SUNAT aceptó, y este nunca llegó a existir para ellos." &
                    matiz,
                    "No se comunica a SUNAT: comprobante rechazado",
                    MessageBoxButtons.OK, If(yaAnuladoLocalmente, MessageBoxIcon.Information, MessageBoxIcon.Error))
                Return False

            Case Situacion.EnTramite
                MessageBox.Show(owner,
                    $"El comprobante {doc} todavía no tiene respuesta de SUNAT " &
                    $"(estado actual: {estado.EstadoEnvio}/{estado.EstadoComprobante})." &
                    Environment.NewLine & Environment.NewLine &
                    "No se comunica la baja todavía: si SUNAT termina rechazándolo no habrá nada que anular, y si lo acepta habrá que comunicarla recién entonces." &
                    matiz,
                    "No se comunica a SUNAT: comprobante en trámite",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False

            ' This branch is reached only for NoEncontrado, and the user must confirm before the
            ' voiding notice is sent.
            Case Else ' NoEncontrado
                Dim ans As DialogResult = MessageBox.Show(owner,
                    $"El comprobante {doc} no existe en el monitor local de SUNAT." &
                    Environment.NewLine & Environment.NewLine &
                    "Verifique manualmente que SUNAT lo haya aceptado antes de comunicar su baja." &
                    Environment.NewLine & Environment.NewLine &
                    "¿Continuar de todas formas?",
                    "Comprobante no encontrado en el monitor",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                Return (ans = DialogResult.Yes)
        End Select
    End Function

End Module
