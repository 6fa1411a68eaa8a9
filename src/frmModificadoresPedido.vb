' Builds, at construction time, a dialog of modifier choices for one ordered line identified by
' terminal, sale and sequence position, and writes the ticked options back to
' tbl_pedidod_modificadores. The constructor lays out the controls, then loads the article's
' active groups and their options, pre-ticking those already saved for that position. Each group's
' controls are kept in a GrupoUI so Guardar can check required groups and read the choices. Saving
' replaces every stored row for the position inside one transaction, and TieneModificadores and
' HayGrupos let a caller skip the dialog when there is nothing to answer.
Imports MySql.Data.MySqlClient

''' <summary>
''' Ventana de modificadores para una línea ya comandada. Pinta dentro los grupos
''' que aplican al producto pedido y solo pide tocar el botón de cada modificador;
''' al aceptar deja las opciones elegidas en la comanda, para que viajen a cocina.
''' </summary>
Public Class frmModificadoresPedido
    Inherits Form

    ''' <summary>
    ''' Terminal, sale and sequence together key the saved answers: they filter the pre-tick read
    ''' and the delete and insert in Guardar.
    ''' </summary>
    Private ReadOnly _terminal As Integer
    Private ReadOnly _venta As Integer
    Private ReadOnly _secuencia As Integer
    ''' <summary>
    ''' Article code used to find the applicable groups, and shown as the title when the description
    ''' is empty.
    ''' </summary>
    Private ReadOnly _articulo As String

    ''' <summary>
    ''' Filled by CargarGrupos in database order. HayGrupos and Guardar read it, so it must be
    ''' complete before either runs.
    ''' </summary>
    Private ReadOnly _grupos As New List(Of GrupoUI)
    Private _lienzo As Panel
    Private _lblExtra As Label

    Public Sub New(ByVal terminal As Integer, ByVal venta As Integer, ByVal secuencia As Integer, ByVal articulo As String, ByVal descripcion As String)
        _terminal = terminal
        _venta = venta
        _secuencia = secuencia
        _articulo = articulo
        ' The whole interface, including the database loads, is built here, so HayGrupos already
        ' has its final value once the constructor returns.
        ArmarInterfaz(descripcion)
    End Sub

    ''' <summary>Verifica, antes de abrir la ventana, si el producto tiene modificadores.</summary>
    Public Shared Function TieneModificadores(ByVal articulo As String) As Boolean
        Try
            Dim c = DatabaseHelper.ExecuteScalar(
                "SELECT COUNT(*) FROM vw_articulo_modificadores v " &
                "INNER JOIN tbl_modificador_grupos g ON g.id = v.id_grupo AND g.activo = 1 " &
                "WHERE v.id_articulo = @a",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@a", articulo)})
            ' Only active groups count, so an article linked only to inactive groups gives False.
            ' A null or DBNull scalar is also treated as having no modifiers.
            Return c IsNot Nothing AndAlso Not IsDBNull(c) AndAlso Convert.ToInt32(c) > 0
        Catch ex As Exception
            EventLogHelper.LogError("Modificadores: no se pudo verificar el artículo", ex)
            ' A failed check is logged and reported as False, so the caller simply doesn't open
            ' the dialog.
            Return False
        End Try
    End Function

    Private Sub ArmarInterfaz(ByVal descripcion As String)
        Text = "Modificadores"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        BackColor = Color.White
        Font = New Drawing.Font("Segoe UI", 9.0F)
        ClientSize = New Drawing.Size(430, 520)

        ' An empty description falls back to the article code.
        Controls.Add(New Label() With {
            .Text = If(descripcion.Length > 0, descripcion, _articulo),
            .Left = 18, .Top = 14, .Width = 394, .Height = 26,
            .Font = New Drawing.Font("Segoe UI Semibold", 12.0F),
            .ForeColor = Color.FromArgb(31, 39, 51)
        })
        Controls.Add(New Label() With {
            .Text = $"Posición {_secuencia} · lo que se marque acá viaja en la comanda a cocina",
            .Left = 18, .Top = 40, .Width = 394, .Height = 18,
            .ForeColor = Color.FromArgb(107, 118, 132)
        })

        ' Scrollable area that receives every group title and option panel. Its content can grow
        ' taller than the 366 px shown.
        _lienzo = New Panel() With {
            .Left = 14, .Top = 66, .Width = 402, .Height = 366,
            .AutoScroll = True, .BackColor = Color.White
        }
        Controls.Add(_lienzo)

        ' Starts empty and is only filled in CargarGrupos when some option carries an extra price.
        _lblExtra = New Label() With {
            .Text = "", .Left = 18, .Top = 440, .Width = 394, .Height = 30,
            .ForeColor = Color.FromArgb(150, 100, 20),
            .Font = New Drawing.Font("Segoe UI", 8.25F)
        }
        Controls.Add(_lblExtra)

        Dim btnOk As New Button() With {
            .Text = "Guardar", .Left = 214, .Top = 478, .Width = 100, .Height = 30,
            .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(13, 110, 106),
            .ForeColor = Color.White
        }
        btnOk.FlatAppearance.BorderSize = 0
        ' The Save button has no DialogResult, so a click doesn't close the form by itself.
        ' Guardar closes it only after validation and the save succeed, which keeps the dialog
        ' open when a required group is unanswered.
        AddHandler btnOk.Click, Sub() Guardar()
        ' Cancel closes the dialog through its DialogResult without touching the database.
        Dim btnCancel As New Button() With {
            .Text = "Cancelar", .Left = 322, .Top = 478, .Width = 90, .Height = 30,
            .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.Cancel,
            .BackColor = Color.FromArgb(240, 242, 245),
            .ForeColor = Color.FromArgb(90, 100, 112)
        }
        btnCancel.FlatAppearance.BorderSize = 0
        Controls.Add(btnOk)
        Controls.Add(btnCancel)
        AcceptButton = btnOk
        CancelButton = btnCancel

        ' Runs last because it fills _lienzo and _lblExtra, which must already exist.
        CargarGrupos()
    End Sub

    Private Sub CargarGrupos()
        ' Filled with the option ids already stored for this position.
        Dim yaElegidos = New HashSet(Of Integer)()
        Try
            Dim prev = DatabaseHelper.ExecuteQuery(
                "SELECT id_opcion FROM tbl_pedidod_modificadores WHERE id_terminal = @t AND id_venta = @v AND secuencia = @s",
                New MySqlParameter() {
                    MySqlParameterHelper.CreateParameter("@t", _terminal),
                    MySqlParameterHelper.CreateParameter("@v", _venta),
                    MySqlParameterHelper.CreateParameter("@s", _secuencia)})
            ' Ids already saved for this terminal, sale and position, used to pre-tick options. If
            ' this read fails, no groups are loaded, so HayGrupos returns False and the stored
            ' answers are left untouched.
            If prev IsNot Nothing Then
                For Each fila As DataRow In prev.Rows
                    If Not IsDBNull(fila("id_opcion")) Then yaElegidos.Add(Convert.ToInt32(fila("id_opcion")))
                Next
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Modificadores: no se pudieron leer las respuestas guardadas", ex)
            Return
        End Try

        Dim dtGrupos As DataTable
        Try
            dtGrupos = DatabaseHelper.ExecuteQuery(
                "SELECT g.id, g.nombre, IFNULL(g.seleccion,'VARIAS') AS seleccion, IFNULL(g.obligatorio,0) AS obligatorio " &
                "  FROM vw_articulo_modificadores v " &
                " INNER JOIN tbl_modificador_grupos g ON g.id = v.id_grupo AND g.activo = 1 " &
                " WHERE v.id_articulo = @a " &
                " ORDER BY IFNULL(g.orden, g.id)",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@a", _articulo)})
        Catch ex As Exception
            EventLogHelper.LogError("Modificadores: no se pudieron cargar los grupos", ex)
            Return
        End Try

        ' Running vertical offset inside _lienzo. Each group adds 24 for its title plus its option
        ' panel height plus a 10 px gap.
        Dim y As Integer = 4
        Dim hayConExtra As Boolean = False
        For Each fila As DataRow In dtGrupos.Rows
            Dim grupo = New GrupoUI() With {
                .Id = Convert.ToInt32(fila("id")),
                .Nombre = Convert.ToString(fila("nombre")),
                .UnaSola = String.Equals(Convert.ToString(fila("seleccion")).Trim(), "UNA", StringComparison.OrdinalIgnoreCase),
                .Obligatorio = (Convert.ToInt32(fila("obligatorio")) = 1)
            }
            Dim titulo As String = grupo.Nombre & If(grupo.Obligatorio, "  (obligatorio)", "")
            _lienzo.Controls.Add(New Label() With {
                .Text = titulo, .Left = 4, .Top = y, .Width = 370, .Height = 20,
                .Font = New Drawing.Font("Segoe UI Semibold", 9.5F),
                .ForeColor = If(grupo.Obligatorio, Color.FromArgb(163, 45, 45),
                                                   Color.FromArgb(55, 65, 81))
            })
            y += 24

            Dim panelOpciones = New Panel() With {
                .Left = 4, .Top = y, .Width = 372, .AutoSize = False
            }
            Dim dtOpciones = DatabaseHelper.ExecuteQuery(
                "SELECT id, nombre, IFNULL(precio_extra,0) AS precio_extra FROM tbl_pos_modificadores " &
                "WHERE id_grupo = @g AND activo = 1 ORDER BY IFNULL(orden, id)",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@g", grupo.Id)})

            Dim posY As Integer = 0
            ' Optional single-choice groups get a leading "(sin elegir)" radio with Tag 0. It
            ' starts checked so the group can be left unanswered, and its Tag of 0 keeps it from
            ' being validated or saved.
            If grupo.UnaSola AndAlso Not grupo.Obligatorio Then
                Dim ninguno As New RadioButton() With {
                    .Text = "(sin elegir)", .Left = 6, .Top = posY, .Width = 350,
                    .Height = 30, .ForeColor = Color.FromArgb(130, 138, 150), .Tag = 0,
                    .Checked = True
                }
                panelOpciones.Controls.Add(ninguno)
                grupo.Controles.Add(ninguno)
                posY += 30
            End If
            For Each filaO As DataRow In dtOpciones.Rows
                Dim idOpcion As Integer = Convert.ToInt32(filaO("id"))
                Dim nombreOpc As String = Convert.ToString(filaO("nombre"))
                ' Null prices arrive as 0. Only amounts above zero are shown, with two decimals,
                ' and trigger the warning label.
                Dim precioExtra As Decimal = Convert.ToDecimal(filaO("precio_extra"))
                Dim texto As String = nombreOpc & If(precioExtra > 0,
                                                     $"   (+ S/ {precioExtra:N2})", "")
                If precioExtra > 0 Then hayConExtra = True
                Dim ctrl As Control
                If grupo.UnaSola Then
                    Dim rb As New RadioButton() With {
                        .Text = texto, .Left = 6, .Top = posY, .Width = 350, .Height = 30,
                        .Tag = idOpcion, .Checked = yaElegidos.Contains(idOpcion)
                    }
                    ctrl = rb
                Else
                    Dim cb As New CheckBox() With {
                        .Text = texto, .Left = 6, .Top = posY, .Width = 350, .Height = 30,
                        .Tag = idOpcion, .Checked = yaElegidos.Contains(idOpcion)
                    }
                    ctrl = cb
                End If
                panelOpciones.Controls.Add(ctrl)
                grupo.Controles.Add(ctrl)
                posY += 30
            Next
            ' Worked example: an optional single-choice group with 3 options gives posY = 30 +
            ' 3·30 = 120, so y advances 24 + 120 + 10 = 154. A group with no active options still
            ' gets a 10 px panel.
            panelOpciones.Height = Math.Max(posY, 10)
            _lienzo.Controls.Add(panelOpciones)
            y += panelOpciones.Height + 10
            _grupos.Add(grupo)
        Next

        If hayConExtra Then
            _lblExtra.Text = "Las opciones con importe quedan registradas, pero todavía NO se suman a la cuenta: cóbrelas aparte si corresponde."
        End If
    End Sub

    ''' <summary>True si hay al menos un grupo que se pueda responder.</summary>
    Public ReadOnly Property HayGrupos As Boolean
        Get
            Return _grupos.Count > 0
        End Get
    End Property

    Private Sub Guardar()
        For Each grupo In _grupos
            If Not grupo.Obligatorio Then Continue For
            ' A required group counts as answered when at least one control with a positive Tag is
            ' checked. A required single-choice group has no placeholder and starts with nothing
            ' ticked unless a saved answer matched.
            Dim respondio As Boolean = grupo.Controles.Any(
                Function(c)
                    If CInt(c.Tag) <= 0 Then Return False
                    Return (TypeOf c Is RadioButton AndAlso DirectCast(c, RadioButton).Checked) _
                        OrElse (TypeOf c Is CheckBox AndAlso DirectCast(c, CheckBox).Checked)
                End Function)
            If Not respondio Then
                MessageBox.Show(Me, $"Falta responder «{grupo.Nombre}».",
                                "Modificadores", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Stops at the first unanswered required group, so the dialog stays open and
                ' nothing is written.
                Return
            End If
        Next

        Dim tx As MySqlTransaction = Nothing
        Try
            tx = DatabaseHelper.BeginTransaction()
            ' Every stored row for this position is deleted first, then the checked options are
            ' inserted. Unticked options and groups no longer shown thus disappear, and both steps
            ' commit or roll back together.
            DatabaseHelper.ExecuteNonQuery(tx,
                "DELETE FROM tbl_pedidod_modificadores WHERE id_terminal = @t AND id_venta = @v AND secuencia = @s",
                New MySqlParameter() {
                    MySqlParameterHelper.CreateParameter("@t", _terminal),
                    MySqlParameterHelper.CreateParameter("@v", _venta),
                    MySqlParameterHelper.CreateParameter("@s", _secuencia)})
            For Each grupo In _grupos
                For Each c In grupo.Controles
                    Dim idOpcion As Integer = CInt(c.Tag)
                    If idOpcion <= 0 Then Continue For
                    Dim elegido As Boolean =
                        (TypeOf c Is RadioButton AndAlso DirectCast(c, RadioButton).Checked) _
                        OrElse (TypeOf c Is CheckBox AndAlso DirectCast(c, CheckBox).Checked)
                    If Not elegido Then Continue For
                    ' The option's name and price are copied from the catalog at save time, so
                    ' later catalog edits don't change what was recorded. If the id is no longer
                    ' in tbl_pos_modificadores, the SELECT yields no row and nothing is inserted.
                    DatabaseHelper.ExecuteNonQuery(tx,
                        "INSERT INTO tbl_pedidod_modificadores (id_terminal, id_venta, secuencia, id_opcion, nombre, precio_extra) " &
                        "SELECT @t, @v, @s, o.id, o.nombre, IFNULL(o.precio_extra,0)  " &
                        "  FROM tbl_pos_modificadores o WHERE o.id = @o",
                        New MySqlParameter() {
                            MySqlParameterHelper.CreateParameter("@t", _terminal),
                            MySqlParameterHelper.CreateParameter("@v", _venta),
                            MySqlParameterHelper.CreateParameter("@s", _secuencia),
                            MySqlParameterHelper.CreateParameter("@o", idOpcion)})
                Next
            Next
            DatabaseHelper.CommitTransaction(tx)
            ' Cleared after commit so the catch block never tries to roll back a committed
            ' transaction if closing the form throws.
            tx = Nothing
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            If tx IsNot Nothing Then
                ' Rollback errors are swallowed so the original exception is the one logged and
                ' shown.
                Try : DatabaseHelper.RollbackTransaction(tx) : Catch : End Try
            End If
            EventLogHelper.LogError("Modificadores: no se pudieron guardar", ex)
            MessageBox.Show(Me, "No se pudieron guardar los modificadores: " & ex.Message,
                            "Modificadores", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Holds one group's settings plus its option controls, including the "(sin elegir)" radio when
    ''' there is one.
    ''' </summary>
    Private Class GrupoUI
        Public Id As Integer
        Public Nombre As String = ""
        Public UnaSola As Boolean
        Public Obligatorio As Boolean
        Public Controles As New List(Of Control)
    End Class
End Class
