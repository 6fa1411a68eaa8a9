' Lists and edits the key/value rows of tbl_config_apis_externas. It also shows known keys that
' are not yet in the table as empty rows. CargarLista rebuilds the list from the database, adding
' a row for each table key and then each missing suggested key. The Nuevo, Editar and Eliminar
' handlers write through GuardarClave (update, else insert) or a DELETE, then reload. Ticking a
' check saves "1"/"0" at once. _cargando and _dobleClic keep programmatic or double-click check
' changes from being saved. frmEditarClaveValor is the modal editor; its trimmed Clave and Valor
' are read only after it returns OK.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Data
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

''' <summary>
''' Gestión GENÉRICA de la tabla tbl_config_apis_externas (clave/valor).
''' Muestra TODAS las filas, y además las CLAVES PLACEHOLDER que el sistema
''' conoce pero aún no están en la tabla (se ven vacías). La primera columna es
''' un check que activa/desactiva las claves 1/0 (ej. ticket_qr_activo).
''' Solo escribe en la tabla al guardar en un diálogo (Nuevo/Editar), al
''' eliminar o al cambiar el check.
''' </summary>
Public Class frmConfigApisExternas
    Inherits Form

    Private lv As ListView
    Private btnNuevo As Button, btnEditar As Button, btnEliminar As Button
    Private btnRefrescar As Button, btnCerrar As Button
    Private lblEstado As Label
    ''' <summary>
    ''' True while the list is being filled or reset in code, so OnItemCheck returns without saving.
    ''' </summary>
    Private _cargando As Boolean = False
    ''' <summary>
    ''' Set on the second click of a double-click and cleared on mouse up, so the check toggle
    ''' caused by that click can be cancelled while DoubleClick opens the editor.
    ''' </summary>
    Private _dobleClic As Boolean = False

    ' Descripción de ayuda por clave (para que quede claro para qué sirve).
    Private Shared ReadOnly Descripciones As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"ticket_qr_activo", "QR Comunidad en tickets de pedido (1=activo, 0=inactivo)"},
        {"ticket_qr_url", "URL destino del QR de la Comunidad"},
        {"ticket_qr_api", "Endpoint JSON del texto de campaña (opcional)"},
        {"ticket_qr_resumen", "Texto de respaldo del QR si no hay internet"},
        {"apisnetpe_token", "Token de apis.net.pe (consulta RUC/DNI)"},
        {"schema_repo_url", "URL del repositorio de correctores de esquema"},
        {"app_update_url", "URL del manifiesto de version del EXE (auto-actualizacion)"},
        {"wa_aviso_modo", "Boton WA del POS: wame = abre WhatsApp Web (por defecto); api = envia el aviso por la API de abajo"},
        {"wa_aviso_url", "URL https de la API de aviso por WhatsApp (ej. https://pelbezo.pe/crm-app/api/aviso_prendas.php)"},
        {"wa_aviso_clave", "Clave de la API de WhatsApp (se envia en la cabecera indicada)"},
        {"wa_aviso_cabecera", "Cabecera que lleva la clave (opcional; por defecto X-Api-Key)"},
        {"wa_aviso_plantilla", "Cuerpo JSON con {telefono9} (celular de 9 digitos) o {telefono} (51...), {nombre} y {ticket} (opcional; por defecto el de Nordavik)"},
        {"wa_aviso_timeout", "Segundos de espera de la API de WhatsApp (opcional; 30)"},
        {"wa_chats_clave", "Clave del servicio de chats del CRM. Sin ella no aparece el boton CRM de la barra superior"},
        {"wa_chats_url", "URL del servicio de chats (opcional; por defecto https://pelbezo.pe/crm-app/api/chats.php)"},
        {"wa_crm_url", "Pagina que abre el boton CRM (opcional; por defecto la bandeja del CRM de Nordavik)"}
    }

    ' Claves que en la práctica son interruptores 1/0 (el check las conmuta).
    Private Shared ReadOnly Interruptores As New HashSet(Of String)(
        StringComparer.OrdinalIgnoreCase) From {"ticket_qr_activo"}

    ' Claves "plantilla": solo se añaden como filas vacías si NO están ya.
    Private Shared ReadOnly ClavesSugeridas() As String = {
        "ticket_qr_activo", "ticket_qr_url", "ticket_qr_api", "ticket_qr_resumen",
        "wa_aviso_modo", "wa_aviso_url", "wa_aviso_clave", "wa_aviso_cabecera", "wa_aviso_plantilla", "wa_aviso_timeout",
        "wa_chats_clave", "wa_chats_url", "wa_crm_url"
    }

    ''' <summary>
    ''' The UI must exist before loading, because CargarLista fills lv and writes to lblEstado.
    ''' </summary>
    Public Sub New()
        ConstruirUI()
        CargarLista()
    End Sub

    Private Sub ConstruirUI()
        Me.Text = "Configuración de APIs externas"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Drawing.Size(820, 460)
        Me.MinimumSize = New Drawing.Size(700, 380)
        Me.Font = New Drawing.Font("Segoe UI", 9.0F)
        Me.ShowInTaskbar = False

        ' ── ListView: chequeable (check = interruptor 1/0), Clave | Valor | Descripción ──
        lv = New ListView With {
            .Left = 12, .Top = 12, .Width = 796, .Height = 360,
            .View = View.Details, .FullRowSelect = True, .GridLines = True,
            .CheckBoxes = True, .HideSelection = False,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        }
        ' Column 0 holds only the check box, so the key is subitem 1, the value subitem 2 and the
        ' description subitem 3. The handlers read the value from SubItems(2).
        lv.Columns.Add("Activo", 55)
        lv.Columns.Add("Clave", 210)
        lv.Columns.Add("Valor", 330)
        lv.Columns.Add("Descripción", 250)
        Me.Controls.Add(lv)
        AddHandler lv.MouseDown, Sub(s As Object, ev As MouseEventArgs) _dobleClic = (ev.Clicks > 1)
        AddHandler lv.MouseUp, Sub(s As Object, ev As MouseEventArgs) _dobleClic = False
        AddHandler lv.ItemCheck, AddressOf OnItemCheck
        AddHandler lv.DoubleClick, AddressOf OnEditar

        ' ── Botones (inferior) ──
        Dim yB As Integer = 382
        btnNuevo = New Button With {.Text = "Nuevo", .Left = 12, .Top = yB, .Width = 90, .Height = 30,
                                    .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
        btnEditar = New Button With {.Text = "Editar", .Left = 108, .Top = yB, .Width = 90, .Height = 30,
                                    .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
        btnEliminar = New Button With {.Text = "Eliminar", .Left = 204, .Top = yB, .Width = 90, .Height = 30,
                                    .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
        btnRefrescar = New Button With {.Text = "Refrescar", .Left = 300, .Top = yB, .Width = 90, .Height = 30,
                                    .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
        btnCerrar = New Button With {.Text = "Cerrar", .Left = 718, .Top = yB, .Width = 90, .Height = 30,
                                    .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Me.Controls.AddRange(New Control() {btnNuevo, btnEditar, btnEliminar, btnRefrescar, btnCerrar})

        lblEstado = New Label With {.Left = 12, .Top = yB + 34, .Width = 796, .Height = 20,
            .ForeColor = Color.DimGray,
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        Me.Controls.Add(lblEstado)

        AddHandler btnNuevo.Click, AddressOf OnNuevo
        AddHandler btnEditar.Click, AddressOf OnEditar
        AddHandler btnEliminar.Click, AddressOf OnEliminar
        AddHandler btnRefrescar.Click, Sub() CargarLista()
        AddHandler btnCerrar.Click, Sub() Me.Close()
        Me.CancelButton = btnCerrar
    End Sub

    ''' <summary>
    ''' TryGetValue overwrites d on a miss, so an unknown key gets no description text.
    ''' </summary>
    Private Shared Function DescripcionDe(clave As String) As String
        Dim d As String = ""
        Descripciones.TryGetValue(clave, d)
        Return d
    End Function

    ''' <summary>
    ''' ticket_qr_activo always counts as a switch, even when empty. Any other key counts only if
    ''' its trimmed value is exactly "1" or "0". For example, wa_aviso_timeout with " 0 " is a
    ''' switch, but with "30" it is not.
    ''' </summary>
    Private Shared Function EsInterruptor(clave As String, valor As String) As Boolean
        If Interruptores.Contains((If(clave, "")).Trim()) Then Return True
        Dim v As String = (If(valor, "")).Trim()
        Return v = "1" OrElse v = "0"
    End Function

    Private Sub AgregarFila(clave As String, valor As String)
        Dim it As New ListViewItem("")          ' subitem 0 = check (se pinta via Checked)
        it.SubItems.Add(clave)
        it.SubItems.Add(valor)
        it.SubItems.Add(DescripcionDe(clave))
        ' The key is kept in Tag, and the handlers read it from there rather than from the subitem
        ' text.
        it.Tag = clave
        ' Setting Checked raises ItemCheck, so callers must have _cargando set. The value must not
        ' be Nothing; CargarLista always passes a string.
        it.Checked = EsInterruptor(clave, valor) AndAlso valor.Trim() = "1"
        lv.Items.Add(it)
    End Sub

    Private Sub CargarLista()
        ' Reset in Finally, so a failed query cannot leave check changes permanently ignored.
        _cargando = True
        Try
            lv.Items.Clear()
            ' The comparison ignores case, so a stored "TICKET_QR_URL" stops the "ticket_qr_url"
            ' placeholder from being added twice.
            Dim existentes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
                "SELECT clave, valor FROM tbl_config_apis_externas ORDER BY clave")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim clave As String = Convert.ToString(r("clave"))
                    ' A NULL value is shown as an empty string, the same as a placeholder.
                    Dim valor As String = If(IsDBNull(r("valor")), "", Convert.ToString(r("valor")))
                    AgregarFila(clave, valor)
                    existentes.Add(clave)
                Next
            End If
            ' Claves plantilla conocidas aún no presentes en la tabla → se muestran vacías.
            For Each sug As String In ClavesSugeridas
                ' Placeholders are added after the sorted table rows, in array order.
                If Not existentes.Contains(sug) Then AgregarFila(sug, "")
            Next
            ' The count includes placeholder rows that are not yet stored.
            lblEstado.Text = lv.Items.Count & " clave(s). El check activa/desactiva las claves 1/0 (ej. ticket_qr_activo); el resto se edita con Editar."
        Catch ex As Exception
            ' Rows added before the failure stay in the list.
            lblEstado.Text = "No se pudo cargar: " & ex.Message
        Finally
            _cargando = False
        End Try
    End Sub

    ' ── Conmutar interruptor 1/0 desde el check (persiste al togglearlo) ──────
    Private Sub OnItemCheck(sender As Object, e As ItemCheckEventArgs)
        If _cargando Then Return
        ' A double-click opens the editor and must not toggle the check.
        If _dobleClic Then
            ' Keeps the current state, so the double-click only opens the editor.
            e.NewValue = e.CurrentValue
            ' Mono applies the new check state even so: it is put back once this event is over.
            Dim itDoble As ListViewItem = lv.Items(e.Index)
            Dim estaba As Boolean = (e.CurrentValue = CheckState.Checked)
            ' This runs after the event returns, on the UI thread. Wrapping the assignment in
            ' _cargando makes the ItemCheck it raises return at once without saving.
            BeginInvoke(New MethodInvoker(Sub()
                                              _cargando = True
                                              itDoble.Checked = estaba
                                              _cargando = False
                                          End Sub))
            Return
        End If
        Dim it As ListViewItem = lv.Items(e.Index)
        Dim clave As String = Convert.ToString(it.Tag)
        ' The value comes from the displayed cell, not a fresh database read.
        Dim valor As String = it.SubItems(2).Text
        ' An empty placeholder other than ticket_qr_activo lands here and is left unchanged.
        If Not EsInterruptor(clave, valor) Then
            e.NewValue = e.CurrentValue       ' clave no conmutable → revierte el check
            lblEstado.Text = "La clave '" & clave & "' no es un interruptor 1/0. Use Editar para cambiar su valor."
            Return
        End If
        ' NewValue is the state after the click. Ticking an unchecked ticket_qr_activo gives
        ' Checked, so "1" is saved.
        Dim nuevo As String = If(e.NewValue = CheckState.Checked, "1", "0")
        Try
            ' The save runs first, and the cell is only updated on success, so a failure leaves
            ' the display matching the database.
            GuardarClave(clave, nuevo)
            it.SubItems(2).Text = nuevo
            lblEstado.Text = "'" & clave & "' quedó " & If(nuevo = "1", "ACTIVA", "DESACTIVADA") & "."
        Catch ex As Exception
            e.NewValue = e.CurrentValue       ' no se pudo guardar → revierte el check
            lblEstado.Text = "No se pudo actualizar '" & clave & "': " & ex.Message
        End Try
    End Sub

    Private Function ClaveSeleccionada() As ListViewItem
        If lv.SelectedItems.Count = 0 Then Return Nothing
        ' With several rows selected, only the first one is acted on.
        Return lv.SelectedItems(0)
    End Function

    ' Nuevo: clave en blanco en el diálogo → se guarda (UPDATE o INSERT).
    Private Sub OnNuevo(sender As Object, e As EventArgs)
        ' An empty key opens the dialog in creation mode with the key editable.
        Using dlg As New frmEditarClaveValor("", "", Descripciones)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Try
                    ' Because GuardarClave updates before inserting, typing an existing key
                    ' overwrites its value instead of adding a duplicate row.
                    GuardarClave(dlg.Clave, dlg.Valor)
                    ' The reload places the new row in sorted order and removes the placeholder
                    ' for that key.
                    CargarLista()
                    lblEstado.Text = "Clave '" & dlg.Clave & "' guardada."
                Catch ex As Exception
                    MessageBox.Show(Me, "No se pudo guardar: " & ex.Message, "Configuración",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub

    Private Sub OnEditar(sender As Object, e As EventArgs)
        Dim it As ListViewItem = ClaveSeleccionada()
        If it Is Nothing Then lblEstado.Text = "Seleccione una clave para editar." : Return
        Dim clave As String = Convert.ToString(it.Tag)
        ' For a placeholder, this is "", so the editor opens empty.
        Dim valor As String = it.SubItems(2).Text
        Using dlg As New frmEditarClaveValor(clave, valor, Descripciones)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Try
                    ' Uses the key from Tag; the dialog's key box is read-only in edit mode.
                    GuardarClave(clave, dlg.Valor)
                    CargarLista()
                    lblEstado.Text = "Clave '" & clave & "' actualizada."
                Catch ex As Exception
                    MessageBox.Show(Me, "No se pudo guardar: " & ex.Message, "Configuración",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub

    Private Sub OnEliminar(sender As Object, e As EventArgs)
        Dim it As ListViewItem = ClaveSeleccionada()
        If it Is Nothing Then lblEstado.Text = "Seleccione una clave para eliminar." : Return
        Dim clave As String = Convert.ToString(it.Tag)
        If MessageBox.Show(Me, "¿Eliminar la clave '" & clave & "'?", "Configuración",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            DatabaseHelper.ExecuteNonQuery(
                "DELETE FROM tbl_config_apis_externas WHERE clave=@c",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@c", clave)})
            ' If the deleted key is in ClavesSugeridas, it reappears after the reload as an empty
            ' placeholder.
            CargarLista()
            lblEstado.Text = "Clave '" & clave & "' eliminada."
        Catch ex As Exception
            MessageBox.Show(Me, "No se pudo eliminar: " & ex.Message, "Configuración",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' An UPDATE is tried first. If it reports zero affected rows, the key is treated as missing
    ''' and inserted. The method is Shared and touches no UI, so callers handle errors and
    ''' refreshing.
    ''' </summary>
    Private Shared Sub GuardarClave(clave As String, valor As String)
        Dim rows As Integer = DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_config_apis_externas SET valor=@v WHERE clave=@c",
            New MySqlParameter() {MySqlParameterHelper.CreateParameter("@v", valor),
                                  MySqlParameterHelper.CreateParameter("@c", clave)})
        If rows = 0 Then
            DatabaseHelper.ExecuteNonQuery(
                "INSERT INTO tbl_config_apis_externas (clave, valor) VALUES (@c, @v)",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@c", clave),
                                      MySqlParameterHelper.CreateParameter("@v", valor)})
        End If
    End Sub

End Class

''' <summary>
''' Diálogo para crear o editar una clave de configuración. En edición la clave
''' es de solo lectura; debajo del valor se muestra la descripción de la clave.
''' </summary>
Friend Class frmEditarClaveValor
    Inherits Form

    Private txtClave As TextBox
    Private txtValor As TextBox
    Private lblDesc As Label
    Private btnOk As Button
    Private btnCancel As Button
    ''' <summary>
    ''' True when the dialog was opened with an empty key, meaning create mode.
    ''' </summary>
    Private ReadOnly _esNuevo As Boolean

    Public ReadOnly Property Clave As String
        Get
            ' Trimmed, so a key made only of spaces counts as empty in OnAceptar.
            Return txtClave.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property Valor As String
        Get
            ' Surrounding spaces and line breaks are dropped, so " 1 " followed by a newline is
            ' saved as "1".
            Return txtValor.Text.Trim()
        End Get
    End Property

    Public Sub New(clave As String, valor As String, descripciones As Dictionary(Of String, String))
        ' clave must not be Nothing; OnNuevo passes "".
        _esNuevo = clave.Length = 0
        Me.Text = If(_esNuevo, "Nueva clave de configuración", "Editar configuración")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Drawing.Size(520, 250)
        Me.Font = New Drawing.Font("Segoe UI", 9.0F)

        Dim lblClave As New Label With {.Text = "Clave:", .Left = 16, .Top = 18, .AutoSize = True}
        Me.Controls.Add(lblClave)
        txtClave = New TextBox With {.Left = 16, .Top = 40, .Width = 486, .Text = clave, .ReadOnly = Not _esNuevo}
        Me.Controls.Add(txtClave)

        Dim lblValor As New Label With {.Text = "Valor:", .Left = 16, .Top = 74, .AutoSize = True}
        Me.Controls.Add(lblValor)
        txtValor = New TextBox With {.Left = 16, .Top = 96, .Width = 486, .Height = 70, .Multiline = True,
                                     .Text = valor, .ScrollBars = ScrollBars.Vertical}
        Me.Controls.Add(txtValor)

        lblDesc = New Label With {.Left = 16, .Top = 172, .Width = 486, .Height = 32, .ForeColor = Color.DimGray}
        Me.Controls.Add(lblDesc)

        btnOk = New Button With {.Text = "Aceptar", .Left = 322, .Top = 210, .Width = 90, .Height = 30,
                                 .DialogResult = DialogResult.OK}
        btnCancel = New Button With {.Text = "Cancelar", .Left = 412, .Top = 210, .Width = 90, .Height = 30,
                                     .DialogResult = DialogResult.Cancel}
        Me.Controls.AddRange(New Control() {btnOk, btnCancel})
        Me.AcceptButton = btnOk
        Me.CancelButton = btnCancel

        AddHandler btnOk.Click, AddressOf OnAceptar
        ' The description follows the key as it is typed. The direct call below fills it for an
        ' existing key when the dialog opens.
        AddHandler txtClave.TextChanged, Sub() MostrarDescripcion(descripciones)
        MostrarDescripcion(descripciones)
    End Sub

    Private Sub MostrarDescripcion(descripciones As Dictionary(Of String, String))
        Dim d As String = ""
        ' The lookup uses the trimmed text and whatever comparer the caller's dictionary has. The
        ' form passes its case-insensitive one.
        If descripciones IsNot Nothing Then descripciones.TryGetValue(txtClave.Text.Trim(), d)
        ' A miss leaves d as Nothing, which is shown as an empty label.
        lblDesc.Text = If(String.IsNullOrEmpty(d), "", d)
    End Sub

    ''' <summary>
    ''' The button's DialogResult OK is applied before this Click handler runs. Setting None
    ''' afterwards keeps the dialog open when the key is empty.
    ''' </summary>
    Private Sub OnAceptar(sender As Object, e As EventArgs)
        If Clave.Length = 0 Then
            MessageBox.Show(Me, "Indique la clave.", "Configuración",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.DialogResult = DialogResult.None
        End If
    End Sub

End Class
