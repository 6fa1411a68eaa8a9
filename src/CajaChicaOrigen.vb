Imports MySql.Data.MySqlClient

''' <summary>
''' "Caja chica" como origen de las cajas (core del rediseño).
'''
''' En lugar de declarar un aporte, la directora <b>deposita</b> efectivo en
''' una caja chica abierta (<see cref="ViewItemCajaChica"/>): al cerrar la caja
''' del día (<see cref="ViewItemCajaH"/>) ese efectivo se <b>transfiere</b> a la
''' caja chica. Es un traslado interno que deja su rastro <b>por partes</b>:
'''
'''   • egreso (desembolso) en el arqueo de la caja del día: un movimiento
'''     <see cref="TIPO_CAJAD"/> con el medio <see cref="MEDIO_ENTREGA"/> y
'''     monto negativo, acotado como rubro interno (se excluye de ventas/gastos
'''     por <see cref="ExcluirEntregas"/>);
'''   • asignación en el ledger de caja chica (<c>tbl_cajachica_asignaciones</c>),
'''     enlazada a la caja del día que la originó (id_cajah), a la caja chica
'''     (id_caja) y al movimiento del egreso (caja_serie/cajad_sec).
'''
''' Anular el depósito revierte ambas partes.
''' </summary>
Public Module CajaChicaOrigen

    ''' <summary>Medio «rubro interno» que rotula la entrega a caja chica.</summary>
    Public Const MEDIO_ENTREGA As String = "ENTREGA A CAJA CHICA"

    ''' <summary>tbl_cajad.Tipo del egreso de caja del día hacia caja chica.</summary>
    Public Const TIPO_CAJAD As String = "CC"

    ''' <summary>Columna de tbl_empresa con la configuración.</summary>
    Public Const COL_CONFIG As String = "CapturaEfectivoCC"

    ''' <summary>
    ''' Caches live for the whole process. _idMedio 0 means not yet resolved.
    ''' </summary>
    Private _idMedio As Integer = 0
    Private _configVerificada As Boolean = False
    Private _configExiste As Boolean = False

    ''' <summary>
    ''' La directora transfiere lo que queda de la caja del día a caja chica al
    ''' cerrar, en vez de declarar un aporte.
    ''' Falso por defecto o si la columna no existe aún.
    ''' </summary>
    Public Function CapturaAlCierreActiva() As Boolean
        Try
            ' The information_schema lookup runs once per process. AsegurarColumnaConfig sets both
            ' flags directly.
            If Not _configVerificada Then
                _configExiste = ExisteColumna("tbl_empresa", COL_CONFIG)
                _configVerificada = True
            End If
            If Not _configExiste Then Return False

            ' Only the first active empresa row is read, and only the value 1 enables capture.
            Dim r = DatabaseHelper.ExecuteScalar(
                "SELECT IFNULL(" & COL_CONFIG & ", 0) FROM tbl_empresa WHERE Estado = 1 LIMIT 1")
            Return r IsNot Nothing AndAlso Not IsDBNull(r) AndAlso Convert.ToInt32(r) = 1
        Catch ex As Exception
            EventLogHelper.LogError("CajaChicaOrigen: no se pudo leer la configuración de captura", ex)
            ' Any error reads as disabled, so the close runs without capture.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Garantiza el esquema completo de tbl_cajachica_asignaciones. Si la
    ''' tabla legacy ya existía sin las columnas id_caja / id_cajah / caja_serie /
    ''' cajad_sec, las agrega. Es seguro invocarlo más de una vez.
    ''' </summary>
    Public Sub AsegurarEsquemaAsignaciones()
        ' CREATE TABLE IF NOT EXISTS leaves an existing table untouched, which is why the column
        ' checks below follow it.
        DatabaseHelper.ExecuteNonQuery(
            "CREATE TABLE IF NOT EXISTS tbl_cajachica_asignaciones (" &
            "id INT NOT NULL AUTO_INCREMENT," &
            " id_caja INT NULL," &
            " fecha DATETIME NOT NULL," &
            " monto DECIMAL(18,2) NOT NULL," &
            " tipo VARCHAR(50) NULL," &
            " descripcion TEXT NULL," &
            " usuario VARCHAR(100) NULL," &
            " saldoPrevio DECIMAL(18,2) NULL," &
            " saldoPosterior DECIMAL(18,2) NULL," &
            " id_cajah INT NULL," &
            " caja_serie INT NULL," &
            " cajad_sec INT NULL," &
            " PRIMARY KEY(id)," &
            " INDEX idx_fecha (fecha)," &
            " INDEX idx_caja (id_caja)," &
            " INDEX idx_cajah (id_cajah)" &
            " ) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;")
        If Not ExisteColumna("tbl_cajachica_asignaciones", "id_caja") Then
            DatabaseHelper.ExecuteNonQuery(
                "ALTER TABLE tbl_cajachica_asignaciones ADD COLUMN id_caja INT NULL, ADD INDEX idx_caja (id_caja)")
        End If
        ' The three link columns are added together, so the presence of id_cajah is taken to mean
        ' caja_serie and cajad_sec exist as well.
        If Not ExisteColumna("tbl_cajachica_asignaciones", "id_cajah") Then
            DatabaseHelper.ExecuteNonQuery(
                "ALTER TABLE tbl_cajachica_asignaciones ADD COLUMN id_cajah INT NULL, " &
                "ADD COLUMN caja_serie INT NULL, ADD COLUMN cajad_sec INT NULL, " &
                "ADD INDEX idx_cajah (id_cajah)")
        End If
    End Sub

    ''' <summary>
    ''' Garantiza que tbl_empresa tenga la columna <see cref="COL_CONFIG"/>.
    ''' </summary>
    Public Sub AsegurarColumnaConfig()
        If Not ExisteColumna("tbl_empresa", COL_CONFIG) Then
            DatabaseHelper.ExecuteNonQuery(
                $"ALTER TABLE tbl_empresa ADD COLUMN {COL_CONFIG} INT(1) NOT NULL DEFAULT 0")
        End If
        _configVerificada = True
        _configExiste = True
    End Sub

    Private Function ExisteColumna(tabla As String, columna As String) As Boolean
        ' DATABASE() limits the lookup to the schema of the current connection.
        Dim r = DatabaseHelper.ExecuteScalar(
            "SELECT COUNT(*) FROM information_schema.columns " &
            "WHERE table_schema = DATABASE() AND table_name = @t AND column_name = @c",
            MySqlParameterHelper.CreateParameter("@t", tabla),
            MySqlParameterHelper.CreateParameter("@c", columna))
        Return r IsNot Nothing AndAlso Not IsDBNull(r) AndAlso Convert.ToInt64(r) > 0
    End Function

    ''' <summary>
    ''' Método «rubro interno» donde rotula la entrega. Si no existe lo crea.
    ''' Cacheado para la sesión.
    ''' </summary>
    Public Function IdMedioEntrega() As Integer
        ' Only a positive id is cached; 0 makes every call query again.
        If _idMedio > 0 Then Return _idMedio
        Dim r = DatabaseHelper.ExecuteScalar(
            "SELECT id FROM tbl_metodos WHERE descripcion = @d ORDER BY id LIMIT 1",
            MySqlParameterHelper.CreateParameter("@d", MEDIO_ENTREGA))
        If r Is Nothing OrElse IsDBNull(r) Then
            ' After the insert, the id is read back by description; ORDER BY id LIMIT 1 picks the
            ' oldest row if duplicates exist.
            DatabaseHelper.ExecuteNonQuery(
                "INSERT INTO tbl_metodos (descripcion, grupo, Estado) VALUES (@d, 1, 1)",
                MySqlParameterHelper.CreateParameter("@d", MEDIO_ENTREGA))
            r = DatabaseHelper.ExecuteScalar(
                "SELECT id FROM tbl_metodos WHERE descripcion = @d ORDER BY id LIMIT 1",
                MySqlParameterHelper.CreateParameter("@d", MEDIO_ENTREGA))
        End If
        ' 0 signals that no id could be obtained; the caller then skips the transfer.
        _idMedio = If(r Is Nothing OrElse IsDBNull(r), 0, Convert.ToInt32(r))
        Return _idMedio
    End Function

    ''' <summary>
    ''' Fragmento SQL que excluye el movimiento puente de los arqueos de
    ''' ventas/gastos. Alias de tbl_metodos por defecto <c>m</c>.
    ''' </summary>
    Public Function ExcluirEntregas(Optional metodos As String = "m") As String
        ' The MEDIO_ENTREGA literal is embedded in the SQL, so it must never contain a quote.
        ' IFNULL keeps rows without a method: NULL <> 'x' yields NULL and would drop them.
        Return $" AND IFNULL({metodos}.descripcion, '') <> '{MEDIO_ENTREGA}'"
    End Function

    ''' <summary>Cajas del día (tbl_cajah) disponibles como origen del traslado.</summary>
    Public Function CajasAbiertas() As DataTable
        Return DatabaseHelper.ExecuteQuery(
            "SELECT id, serie, Usuario, Fecha FROM tbl_cajah WHERE Estado = 0 ORDER BY serie, id")
    End Function

    ''' <summary>
    ''' Efectivo disponible en la caja del día: suma de sus movimientos con
    ''' id_tipmov = 1 o id_medio = 1.
    ''' </summary>
    Public Function EfectivoDisponible(idCajah As Integer) As Decimal
        ' tbl_cajad.id is the caja header id; movements are keyed by (id, sec). Negative
        ' movements, including earlier CC egresos, are summed too, so the result is net. A row
        ' matching both conditions counts once.
        Dim r = DatabaseHelper.ExecuteScalar(
            "SELECT IFNULL(SUM(d.Monto), 0) FROM tbl_cajad d " &
            "WHERE d.id = @id AND (d.id_tipmov = 1 OR d.id_medio = 1)",
            MySqlParameterHelper.CreateParameter("@id", idCajah))
        If r Is Nothing OrElse IsDBNull(r) Then Return 0D
        Return Convert.ToDecimal(r)
    End Function

    ''' <summary>
    ''' Aporte declarado como apertura de la caja (movimientos tipo AP): el
    ''' «fondo de apertura». Ese efectivo NO se traslada a caja chica: queda
    ''' en la gaveta para abrir la caja del día siguiente (a la caja chica solo
    ''' pasa lo ganado del turno).
    ''' </summary>
    Public Function FondoApertura(idCajah As Integer) As Decimal
        Dim r = DatabaseHelper.ExecuteScalar(
            "SELECT IFNULL(SUM(d.Monto), 0) FROM tbl_cajad d " &
            "WHERE d.id = @id AND d.Tipo = 'AP'",
            MySqlParameterHelper.CreateParameter("@id", idCajah))
        If r Is Nothing OrElse IsDBNull(r) Then Return 0D
        Return Convert.ToDecimal(r)
    End Function

    ''' <summary>
    ''' Registra el egreso del traslado en la caja del día. Se ejecuta dentro
    ''' de la transacción que crea el depósito; exige que la caja siga abierta
    ''' (un cierre concurrente hace fallar el ingreso y se cancela todo).
    ''' Retorna el sec del movimiento de caja generado.
    ''' </summary>
    Public Function RegistrarEgreso(tx As MySqlTransaction, idCajah As Integer,
                                    idMedio As Integer, idCajaChica As Integer,
                                    idAsignacion As Integer, monto As Decimal,
                                    referencia As String, usuario As String) As Integer
        ' FOR UPDATE locks the caja header row until commit or rollback, so a concurrent close
        ' waits. Estado 0 means open; any other value aborts the whole transaction through the
        ' exception.
        Dim st = DatabaseHelper.ExecuteScalar(tx,
            "SELECT Estado FROM tbl_cajah WHERE id = @id FOR UPDATE",
            MySqlParameterHelper.CreateParameter("@id", idCajah))
        If st Is Nothing OrElse IsDBNull(st) Then
            Throw New InvalidOperationException($"La caja {idCajah} no existe.")
        End If
        If Convert.ToInt32(st) <> 0 Then
            Throw New InvalidOperationException(
                "Esa caja ya está cerrada. Elija una caja abierta u otro origen.")
        End If

        ' MAX(sec)+1 is read while the header lock is held, so two transfers on the same caja
        ' cannot get the same sec. For a caja with no movements the first sec is 1.
        Dim secE = Convert.ToInt32(DatabaseHelper.ExecuteScalar(tx,
            "SELECT IFNULL(MAX(sec), 0) + 1 FROM tbl_cajad WHERE id = @id",
            MySqlParameterHelper.CreateParameter("@id", idCajah)))
        ' A null reference becomes empty text, and longer text is cut to 200 characters.
        If referencia Is Nothing Then referencia = ""
        If referencia.Length > 200 Then referencia = referencia.Substring(0, 200)

        ' id_tipmov 1 makes EfectivoDisponible count this row, and the amount is always stored
        ' negative whatever sign is passed, so it lowers the cash total. Serie holds the caja
        ' chica id and Documento the asignación id, as text.
        DatabaseHelper.ExecuteNonQuery(tx,
            "INSERT INTO tbl_cajad (id, sec, id_tipmov, Tipo, Serie, Documento, Monto, " &
            "id_medio, Referencia, usuario_creacion) " &
            "VALUES (@id, @sec, 1, @tipo, @serie, @doc, @monto, @medio, @ref, @usr)",
            MySqlParameterHelper.CreateParameter("@id", idCajah),
            MySqlParameterHelper.CreateParameter("@sec", secE),
            MySqlParameterHelper.CreateParameter("@tipo", TIPO_CAJAD),
            MySqlParameterHelper.CreateParameter("@serie", idCajaChica.ToString()),
            MySqlParameterHelper.CreateParameter("@doc", idAsignacion.ToString()),
            MySqlParameterHelper.CreateDecimalParameter("@monto", -Math.Abs(monto)),
            MySqlParameterHelper.CreateParameter("@medio", idMedio),
            MySqlParameterHelper.CreateParameter("@ref", referencia),
            MySqlParameterHelper.CreateParameter("@usr", If(usuario, "")))
        ' The caller stores this sec in the asignación's cajad_sec so that AnularEgreso can find
        ' the egreso.
        Return secE
    End Function

    ''' <summary>
    ''' Cajas chicas abiertas (Estado 0): los destinos posibles del traslado.
    ''' </summary>
    Public Function CajasChicasAbiertas() As DataTable
        Return DatabaseHelper.ExecuteQuery(
            "SELECT id, Fecha, IFNULL(id_Usuario,'') id_Usuario, " &
            "IFNULL(Gestor,'') Gestor, IFNULL(MontoEntregado,0) MontoEntregado " &
            "FROM tbl_cajachicah WHERE Estado = @e ORDER BY id DESC",
            MySqlParameterHelper.CreateParameter("@e", CajaChicaEstados.EST_BORRADOR))
    End Function

    ''' <summary>
    ''' Captura el efectivo en caja al cerrar la caja del día. Lo trasladable no
    ''' es la gaveta física entera sino <b>efectivo en gaveta − fondo de
    ''' apertura</b>: el aporte de apertura (tipo AP) queda en la gaveta para
    ''' abrir mañana (a la caja chica solo pasa lo ganado del turno).
    ''' El movimiento genera el egreso «ENTREGA A CAJA CHICA» en el arqueo de
    ''' esta caja y la asignación en la caja chica de destino.
    '''   • Retorna False si el usuario cancela el cierre; True en todos los
    '''     demás casos (continuar a la defensa de cierre normal).
    ''' Falla "suave": si no se puede preparar/completar el traslado no bloquea
    ''' el cierre; avisa y la directora lo registra a mano desde Caja Chica.
    ''' </summary>
    Public Function CapturarEfectivoAlCierre(owner As IWin32Window, idCajah As Integer) As Boolean
        Dim serieCaja = 0
        Dim usuarioCaja = ""
        Dim efectivo As Decimal
        Dim fondoAperturaCaja As Decimal
        Try
            ' The schema is ensured before the insert that uses id_cajah and caja_serie. A failure
            ' here only skips the transfer and does not block the close.
            AsegurarEsquemaAsignaciones()
            Dim cab = DatabaseHelper.ExecuteQuery(
                "SELECT serie, IFNULL(Usuario,'') Usuario FROM tbl_cajah WHERE id = @id",
                MySqlParameterHelper.CreateParameter("@id", idCajah))
            ' An unknown caja has nothing to transfer, so the close continues.
            If cab.Rows.Count = 0 Then Return True
            serieCaja = Convert.ToInt32(cab.Rows(0)("serie"))
            usuarioCaja = Convert.ToString(cab.Rows(0)("Usuario"))
            efectivo = EfectivoDisponible(idCajah)
            fondoAperturaCaja = FondoApertura(idCajah)
        Catch ex As Exception
            EventLogHelper.LogError("CajaChicaOrigen: no se pudo preparar la captura al cierre", ex)
            Return True
        End Try

        ' Se traslada solo lo ganado del turno: el fondo de apertura queda en gaveta
        Dim trasladoTurno As Decimal = efectivo - fondoAperturaCaja

        ' Sin ganancia en efectivo que trasladar
        If trasladoTurno <= 0D Then Return True

        ' The gestor name is the user name before '@', trimmed and uppercased, e.g. "caja1@tienda"
        ' gives "CAJA1". An empty result falls back to the session user.
        Dim gestorCaja = usuarioCaja.Split("@"c)(0).Trim().ToUpper()
        If gestorCaja.Length = 0 Then gestorCaja = IdentidadSesion.UsuarioActual.ToUpper()

        ' If listing fails, cajasChicas stays Nothing and the dialog offers only the "new caja
        ' chica" entry.
        Dim cajasChicas As DataTable = Nothing
        Try
            cajasChicas = CajasChicasAbiertas()
        Catch ex As Exception
            EventLogHelper.LogError("CajaChicaOrigen: no se pudieron listar cajas chicas", ex)
        End Try

        ' La directora confirma el traslado y elige el destino: por defecto la
        ' caja chica abierta del mismo gestor; la combo permite elegir otra o
        ' crear una nueva.
        Dim frmDecision As New Form() With {
            .Text = $"Cierre de caja nro {serieCaja} — efectivo a caja chica",
            .Size = New Size(470, 250),
            .FormBorderStyle = FormBorderStyle.FixedDialog,
            .StartPosition = FormStartPosition.CenterParent,
            .MaximizeBox = False, .MinimizeBox = False,
            .Font = New Font("Segoe UI", 9)}
        Dim lblTitulo As New Label() With {
            .Text = $"Efectivo en gaveta: S/ {Format(efectivo, "##,##0.00")}" &
                    $"    (fondo S/ {Format(fondoAperturaCaja, "##,##0.00")} queda para mañana)",
            .Location = New Point(16, 14), .Size = New Size(440, 22),
            .Font = New Font("Segoe UI", 10, FontStyle.Bold),
            .ForeColor = Color.FromArgb(31, 39, 51)}
        Dim lblMonto As New Label() With {.Text = "Se traslada:",
            .Location = New Point(16, 50), .Size = New Size(100, 20),
            .TextAlign = ContentAlignment.MiddleRight}
        ' Solo lectura: se calcula (efectivo − fondo), no se captura
        Dim txtMonto As New TextBox() With {
            .Location = New Point(122, 48), .Size = New Size(120, 22),
            .Text = Format(trasladoTurno, "0.00"),
            .TextAlign = HorizontalAlignment.Right,
            .ReadOnly = True, .TabStop = False,
            .BackColor = Color.FromArgb(240, 242, 245),
            .Font = New Font("Segoe UI", 10, FontStyle.Bold)}
        Dim lblDestino As New Label() With {.Text = "A caja chica:",
            .Location = New Point(16, 80), .Size = New Size(100, 20),
            .TextAlign = ContentAlignment.MiddleRight}
        Dim cboDestino As New ComboBox() With {.Location = New Point(122, 78),
            .Size = New Size(320, 22), .DropDownStyle = ComboBoxStyle.DropDownList}
        ' Poblar: primero las cajas chicas abiertas, luego la opción de crear una nueva
        Dim dtDest As New DataTable()
        dtDest.Columns.Add("id", GetType(Integer))
        dtDest.Columns.Add("texto", GetType(String))
        Dim idxDefault = -1
        If cajasChicas IsNot Nothing Then
            For Each row As DataRow In cajasChicas.Rows
                Dim idCC = Convert.ToInt32(row("id"))
                Dim gestorCC = Convert.ToString(row("Gestor"))
                Dim fechaCC = If(IsDBNull(row("Fecha")), "",
                    Format(Convert.ToDateTime(row("Fecha")), "dd/MM"))
                dtDest.Rows.Add(idCC,
                    $"Caja chica #{idCC} — {gestorCC} ({fechaCC}) · entregado S/ {Format(Convert.ToDecimal(row("MontoEntregado")), "##,##0.00")}")
                ' A caja chica is taken as the user's own if its id_Usuario equals the caja user
                ' or its Gestor equals the derived gestor name, ignoring case.
                Dim esSuya = String.Equals(Convert.ToString(row("id_Usuario")), usuarioCaja,
                        StringComparison.OrdinalIgnoreCase) OrElse
                    String.Equals(gestorCC.Trim(), gestorCaja,
                        StringComparison.OrdinalIgnoreCase)
                ' Only the first match is kept. With rows ordered by id descending, that is the
                ' newest open caja chica of this gestor.
                If idxDefault < 0 AndAlso esSuya Then idxDefault = dtDest.Rows.Count - 1
            Next
        End If
        ' With no match, the default is the newest open caja chica rather than a new one.
        If idxDefault < 0 AndAlso dtDest.Rows.Count > 0 Then idxDefault = 0
        ' The "new caja chica" entry, with id 0, is always present and always last.
        dtDest.Rows.Add(0, $"Nueva caja chica a nombre de {gestorCaja}")
        If idxDefault < 0 Then idxDefault = dtDest.Rows.Count - 1
        cboDestino.DisplayMember = "texto"
        cboDestino.ValueMember = "id"
        cboDestino.DataSource = dtDest
        ' An index below the last row means an existing caja chica; otherwise the "new" entry is
        ' selected. SelectedValue is set after DataSource because it needs the bound list.
        If idxDefault >= 0 AndAlso idxDefault < dtDest.Rows.Count - 1 Then
            cboDestino.SelectedValue = dtDest.Rows(idxDefault)("id")
        Else
            cboDestino.SelectedValue = 0
        End If
        Dim lblNota As New Label() With {
            .Text = "A caja chica va solo lo ganado del turno (ventas en efectivo − gastos). " &
                    "El fondo de apertura NO se traslada: queda en la gaveta para abrir mañana. " &
                    "El movimiento queda como egreso «ENTREGA A CAJA CHICA» en el arqueo de esta caja.",
            .Location = New Point(16, 110), .Size = New Size(440, 46),
            .ForeColor = Color.FromArgb(107, 118, 132)}
        Dim btnOk As New Button() With {.Text = "Trasladar todo y cerrar",
            .Location = New Point(160, 160), .Size = New Size(160, 30),
            .BackColor = Color.FromArgb(40, 167, 69), .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat}
        Dim btnCancel As New Button() With {.Text = "Cancelar cierre",
            .Location = New Point(326, 160), .Size = New Size(128, 30),
            .DialogResult = DialogResult.Cancel, .FlatStyle = FlatStyle.Flat}
        btnOk.FlatAppearance.BorderSize = 0
        btnCancel.FlatAppearance.BorderSize = 0
        frmDecision.Controls.AddRange(New Control() {lblTitulo, lblMonto, txtMonto,
            lblDestino, cboDestino, lblNota, btnOk, btnCancel})
        frmDecision.AcceptButton = btnOk
        frmDecision.CancelButton = btnCancel
        ' El monto a asignar se fija al total del turno al pulsar
        ' «Trasladar todo y cerrar».
        Dim montoAsignar As Decimal = 0D
        ' montoAsignar is set only here, and Enter reaches this through AcceptButton. A dialog
        ' closed any other way leaves it at 0.
        AddHandler btnOk.Click, Sub()
                                    montoAsignar = trasladoTurno
                                    frmDecision.DialogResult = DialogResult.OK
                                    frmDecision.Close()
                                End Sub

        ' Destino elegido: caja chica existente (itemCC>0) o nueva (0)
        Dim itemCC = 0
        Try
            Select Case frmDecision.ShowDialog(owner)
                Case DialogResult.Cancel
                    Return False
                Case DialogResult.OK
                    Dim rowSel = TryCast(cboDestino.SelectedItem, DataRowView)
                    ' If nothing is selected, itemCC stays 0 and a new caja chica is created.
                    If rowSel IsNot Nothing Then itemCC = Convert.ToInt32(rowSel("id"))
                Case Else
                    Return True
            End Select
        Finally
            Dim fuentes As Font() = {frmDecision.Font, lblTitulo.Font, txtMonto.Font}
            frmDecision.Dispose()
            For Each f As Font In fuentes
                f.Dispose()
            Next
        End Try

        ' Resolver el rubro interno donde se rotula la entrega (fuera de la tx)
        Dim idMedioRubro = IdMedioEntrega()
        ' Without a medio id the egreso cannot be labelled or excluded from reports, so no
        ' transfer is attempted.
        If idMedioRubro = 0 Then
            MessageBox.Show(owner, "No se pudo obtener el medio «" & MEDIO_ENTREGA &
                "» en tbl_metodos. La caja se cierra sin trasladar.", "Caja chica",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return True
        End If

        Dim usuario = If(IdentidadSesion.UsuarioActual.Length > 0,
            IdentidadSesion.UsuarioActual, gestorCaja)
        Dim tx As MySqlTransaction = Nothing
        Try
            tx = DatabaseHelper.BeginTransaction()
            ' A new caja chica is created inside the transaction so that a rollback removes it
            ' too. LAST_INSERT_ID is per connection, so it returns this transaction's insert.
            If itemCC = 0 Then
                DatabaseHelper.ExecuteNonQuery(tx,
                    "INSERT INTO tbl_cajachicah (Fecha, id_Usuario, id_Moneda, Gestor, Motivo, " &
                    "MontoEntregado, MontoGastado, SaldoaDevolver, Estado) " &
                    "VALUES (CURDATE(), @u, 1, @g, @m, 0, 0, 0, @e)",
                    MySqlParameterHelper.CreateParameter("@u", usuarioCaja),
                    MySqlParameterHelper.CreateParameter("@g", gestorCaja),
                    MySqlParameterHelper.CreateParameter("@m", $"EFECTIVO CAPTURADO AL CIERRE DE CAJA NRO {serieCaja}"),
                    MySqlParameterHelper.CreateParameter("@e", CajaChicaEstados.EST_BORRADOR))
                itemCC = Convert.ToInt32(DatabaseHelper.ExecuteScalar(tx, "SELECT LAST_INSERT_ID()"))
            End If

            ' cajad_sec stays NULL here because the egreso needs this row's id for its Documento,
            ' and this row needs the egreso's sec. The insert-then-update below closes that loop
            ' inside the same transaction.
            DatabaseHelper.ExecuteNonQuery(tx,
                "INSERT INTO tbl_cajachica_asignaciones " &
                "(id_caja, fecha, monto, tipo, descripcion, usuario, id_cajah, caja_serie) VALUES " &
                "(@cc, NOW(), @monto, 'Asignación', @desc, @usr, @cajah, @serie)",
                MySqlParameterHelper.CreateParameter("@cc", itemCC),
                MySqlParameterHelper.CreateDecimalParameter("@monto", montoAsignar),
                MySqlParameterHelper.CreateParameter("@desc",
                    $"Efectivo capturado al cierre de caja nro {serieCaja} del {Date.Today:dd/MM/yyyy}"),
                MySqlParameterHelper.CreateParameter("@usr", usuario),
                MySqlParameterHelper.CreateParameter("@cajah", idCajah),
                MySqlParameterHelper.CreateParameter("@serie", serieCaja))
            Dim idAsigNueva = Convert.ToInt32(DatabaseHelper.ExecuteScalar(tx, "SELECT LAST_INSERT_ID()"))

            ' If the caja was closed meanwhile, this throws, and the rollback also discards the
            ' asignación and any caja chica created above.
            Dim secCajad = RegistrarEgreso(tx, idCajah, idMedioRubro, itemCC, idAsigNueva, montoAsignar,
                $"ENTREGA A CAJA CHICA #{itemCC} {gestorCaja}: CIERRE DE CAJA NRO {serieCaja}", usuario)
            DatabaseHelper.ExecuteNonQuery(tx,
                "UPDATE tbl_cajachica_asignaciones SET cajad_sec = @sec WHERE id = @id",
                MySqlParameterHelper.CreateParameter("@sec", secCajad),
                MySqlParameterHelper.CreateParameter("@id", idAsigNueva))

            ' El consolidado se recalcula desde las asignaciones (suma por caja
            ' más los saldos de las otras cajas del mismo gestor en estado 3).
            Dim sumaAsig = Convert.ToDecimal(DatabaseHelper.ExecuteScalar(tx,
                "SELECT IFNULL(SUM(monto),0) FROM tbl_cajachica_asignaciones WHERE id_caja = @id",
                MySqlParameterHelper.CreateParameter("@id", itemCC)))
            ' The gestor is read from the destination row rather than taken from gestorCaja,
            ' because the user may have picked another gestor's caja chica.
            Dim gestorCC = Convert.ToString(DatabaseHelper.ExecuteScalar(tx,
                "SELECT IFNULL(Gestor,'') FROM tbl_cajachicah WHERE id = @id",
                MySqlParameterHelper.CreateParameter("@id", itemCC)))
            Dim otrosFondos = Convert.ToDecimal(DatabaseHelper.ExecuteScalar(tx,
                "SELECT IFNULL(SUM(SaldoaDevolver),0) FROM tbl_cajachicah " &
                "WHERE Gestor = @g AND Estado = @e AND id <> @id",
                MySqlParameterHelper.CreateParameter("@g", gestorCC),
                MySqlParameterHelper.CreateParameter("@e", CajaChicaEstados.EST_CERRADA),
                MySqlParameterHelper.CreateParameter("@id", itemCC)))
            DatabaseHelper.ExecuteNonQuery(tx,
                "UPDATE tbl_cajachicah SET MontoEntregado = @t WHERE id = @id",
                MySqlParameterHelper.CreateDecimalParameter("@t", sumaAsig + otrosFondos),
                MySqlParameterHelper.CreateParameter("@id", itemCC))

            DatabaseHelper.CommitTransaction(tx)
            ' Clearing tx ensures that nothing failing after the commit triggers a rollback
            ' attempt on a committed transaction.
            tx = Nothing
            ' Logging errors are swallowed so that a committed transfer is never reported to the
            ' user as failed.
            Try
                EventLogHelper.LogInfo("CajaChica: efectivo transferido al cierre",
                    $"caja_nro={serieCaja} id_cajah={idCajah} caja_chica=#{itemCC} " &
                    $"transferido={montoAsignar:N2} " &
                    $"(solo ventas; fondo S/ {fondoAperturaCaja:N2} queda en gaveta; gaveta física S/ {efectivo:N2}) " &
                    $"usuario={usuario}")
            Catch
            End Try
        Catch ex As Exception
            ' Rollback errors are swallowed so that the original exception is the one logged and
            ' shown.
            If tx IsNot Nothing Then
                Try
                    DatabaseHelper.RollbackTransaction(tx)
                Catch
                End Try
            End If
            EventLogHelper.LogError("CajaChicaOrigen: falló la captura de efectivo al cierre", ex)
            MessageBox.Show(owner,
                "No se pudo trasladar el efectivo a caja chica: " & ex.Message &
                vbCrLf & vbCrLf & "La caja se cerrará sin el traslado; regístrelo a mano desde Caja Chica.",
                "Caja chica", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' Reached on success and on failure alike: once the dialog is accepted, the close always
        ' proceeds.
        Return True
    End Function

    ''' <summary>
    ''' Revierte el egreso del traslado cuando se anula el depósito de caja
    ''' chica. Exige que la caja siga abierta. Retorna True si se anuló o la
    ''' caja no existe, False si la caja ya está cerrada.
    ''' </summary>
    Public Function AnularEgreso(tx As MySqlTransaction, idCajah As Integer, sec As Integer) As Boolean
        Dim st = DatabaseHelper.ExecuteScalar(tx,
            "SELECT Estado FROM tbl_cajah WHERE id = @id FOR UPDATE",
            MySqlParameterHelper.CreateParameter("@id", idCajah))
        ' With no caja header there is nothing to reverse, so this counts as success.
        If st Is Nothing OrElse IsDBNull(st) Then Return True
        ' A closed caja keeps its egreso and reports False.
        If Convert.ToInt32(st) <> 0 Then Return False
        ' The Tipo filter limits the delete to a CC movement. If no row matches, nothing is
        ' deleted and True is still returned.
        DatabaseHelper.ExecuteNonQuery(tx,
            "DELETE FROM tbl_cajad WHERE id = @id AND sec = @sec AND Tipo = @tipo",
            MySqlParameterHelper.CreateParameter("@id", idCajah),
            MySqlParameterHelper.CreateParameter("@sec", sec),
            MySqlParameterHelper.CreateParameter("@tipo", TIPO_CAJAD))
        Return True
    End Function

End Module
