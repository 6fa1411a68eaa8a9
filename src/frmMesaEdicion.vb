' Shows a fixed-size dialog that inserts or updates one row of tbl_mesas. The constructor builds
' every control in code, fills the salon and estado combos with Opcion items holding an id and a
' caption, and then either reads the existing row or preselects a salon. Only the Ids of the
' selected Opcion items are written back. Guardar checks the inputs and refuses a number already
' used in the same salon. It then runs a single INSERT or UPDATE and, only if that succeeds, sets
' NombreMesa and closes with OK.
Imports System.Data
Imports System.Windows.Forms

''' <summary>
''' Alta/edición de UNA mesa: nombre, número, salón y estado.
'''
''' Los combos NO se llenan a mano aquí: se leen de las mismas tablas
''' que usa la configuración (tbl_areas tipo=1 para salones, tbl_mesasestado
''' para estados). Así no se divergen los catálogos.
'''
''' Uso:
'''   Nueva: Dim f As New frmMesaEdicion(0, 0)
'''   Editar:   Dim f As New frmMesaEdicion(10, 0)
''' Tras ShowDialog, si DialogResult = OK  →  f.NombreMesa trae el nombre
''' (para seleccionar la fila creada/editada en la grilla al volver).
''' </summary>
Public Class frmMesaEdicion
  Inherits Form

  ' 0 = mesa nueva
  Private ReadOnly _id As Integer
  ' salón por defecto (el de la pestaña activa); 0 = sin sugerencia
  Private ReadOnly _salonSugerido As Integer

  Private _txtNombre As TextBox
  Private _txtNumero As TextBox
  Private _cboSalon As ComboBox
  Private _cboEstado As ComboBox
  Private _lblAviso As Label

  Public Property NombreMesa As String = ""

  ''' <summary>
  ''' The order of these calls matters. The controls must exist before CargarCombos fills them, and
  ''' the combos must be filled before Cargar or PreseleccionarSalon can select items in them. Any
  ''' id of 0 or less takes the new-mesa path.
  ''' </summary>
  Public Sub New(ByVal id As Integer, ByVal salonSugerido As Integer)
    _id = id
    _salonSugerido = salonSugerido
    ArmarInterfaz()
    CargarCombos()
    If _id > 0 Then
      Cargar()
    Else
      PreseleccionarSalon()
    End If
  End Sub

  ' ------------------------------------------------------------------
  ' Interfaz (coordinada a mano)
  ' ------------------------------------------------------------------
  Private Sub ArmarInterfaz()
    ' The same _id test as the constructor, so the title always matches the path taken: Editar or
    ' Nueva.
    Text = If(_id > 0, "Editar mesa", "Nueva mesa")
    FormBorderStyle = FormBorderStyle.FixedDialog
    MaximizeBox = False
    MinimizeBox = False
    StartPosition = FormStartPosition.CenterParent
    ClientSize = New Drawing.Size(440, 240)
    Font = New Drawing.Font("Segoe UI", 9.0F)

    ' y advances after each row, so rows can be reordered by moving their blocks; XCONTROL keeps
    ' every input in one column.
    Dim y As Integer = 20
    Const MARGEN As Integer = 18
    Const XCONTROL As Integer = 130
    Const ANCHOCONTROL As Integer = 284

    ' --- Nombre ---
    Controls.Add(Etiqueta("Nombre:", MARGEN, y + 3))
    _txtNombre = New TextBox With {.Left = XCONTROL, .Top = y, .Width = ANCHOCONTROL,
                                   .MaxLength = 60, .CharacterCasing = CharacterCasing.Upper}
    Controls.Add(_txtNombre)
    y += 34

    ' --- Número ---
    Controls.Add(Etiqueta("Número:", MARGEN, y + 3))
    ' With MaxLength 4 and Upper casing, a number such as "12a" is stored as "12A"; letters are
    ' allowed because Numero is text.
    _txtNumero = New TextBox With {.Left = XCONTROL, .Top = y, .Width = 70,
                                   .MaxLength = 4, .CharacterCasing = CharacterCasing.Upper}
    Controls.Add(_txtNumero)
    Controls.Add(New Label With {.Text = "hasta 4 caracteres · ordena la lista",
                                 .Left = XCONTROL + 78, .Top = y + 3, .AutoSize = True,
                                 .ForeColor = Drawing.Color.FromArgb(110, 118, 129),
                                 .Font = New Drawing.Font("Segoe UI", 8.25F)})
    y += 34

    ' --- Salón ---
    Controls.Add(Etiqueta("Salón:", MARGEN, y + 3))
    ' DropDownList blocks free typing, so SelectedItem is either Nothing or an Opcion, which is
    ' what the CType casts in Guardar rely on.
    _cboSalon = New ComboBox With {.Left = XCONTROL, .Top = y, .Width = ANCHOCONTROL,
                                   .DropDownStyle = ComboBoxStyle.DropDownList}
    Controls.Add(_cboSalon)
    y += 34

    ' --- Estado ---
    Controls.Add(Etiqueta("Estado:", MARGEN, y + 3))
    _cboEstado = New ComboBox With {.Left = XCONTROL, .Top = y, .Width = 150,
                                    .DropDownStyle = ComboBoxStyle.DropDownList}
    Controls.Add(_cboEstado)
    y += 30

    ' --- Aviso (salón no disponible / vacío) ---
    _lblAviso = New Label With {.Left = XCONTROL, .Top = y, .Width = ANCHOCONTROL, .Height = 30,
                                .ForeColor = Drawing.Color.FromArgb(180, 95, 6),
                                .Font = New Drawing.Font("Segoe UI", 8.25F)}
    Controls.Add(_lblAviso)
    y += 34

    ' --- Botones ---
    Dim btnGuardar As New Button With {.Text = "Guardar", .Left = XCONTROL + 102, .Top = y, .Width = 90, .Height = 30}
    ' Guardar is attached as a plain handler rather than a DialogResult. If validation fails, the
    ' dialog stays open, and OK is only set after the write succeeds.
    AddHandler btnGuardar.Click, Sub() Guardar()
    Controls.Add(btnGuardar)

    Dim btnCancelar As New Button With {.Text = "Cancelar", .Left = XCONTROL + 198, .Top = y, .Width = 86,
                                        .Height = 30, .DialogResult = DialogResult.Cancel}
    Controls.Add(btnCancelar)
    ' CancelButton makes Escape press Cancel, which closes with DialogResult.Cancel.
    CancelButton = btnCancelar
  End Sub

  Private Function Etiqueta(ByVal t As String, ByVal x As Integer, ByVal y As Integer) As Label
    Return New Label With {.Text = t, .Left = x, .Top = y, .AutoSize = True,
                           .ForeColor = Drawing.Color.FromArgb(55, 65, 81)}
  End Function

  ' ------------------------------------------------------------------
  ' Combos — LOS CATÁLOGOS DEL SISTEMA, no listas propias
  ' ------------------------------------------------------------------
  Private Sub CargarCombos()
    ' Any failure here is only logged. The combos may be left empty or partly filled, and Guardar
    ' then stops on the missing salon.
    Try
      ' Salones = áreas con tipo=1 y activo=1 (las mismas de la config Salones y canales)
      Dim ds As DataSet = BDTools.CargaDS("SELECT id, Descripcion " &
                                          "FROM tbl_areas WHERE tipo=1 AND activo=1 " &
                                          "ORDER BY IFNULL(orden,id)")
      If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
        For Each r As DataRow In ds.Tables(0).Rows
          ' Val reads the leading number of the text, so a NULL id (empty text) becomes 0.
          _cboSalon.Items.Add(New Opcion(CInt(Val(r("id").ToString())),
                                         r("Descripcion").ToString().Trim()))
        Next
      End If

      ' Estados — exactamente los de la configuración Estados
      Dim ds2 As DataSet = BDTools.CargaDS("SELECT id, Estado FROM tbl_mesasestado ORDER BY id")
      If ds2 IsNot Nothing AndAlso ds2.Tables.Count > 0 Then
        For Each r As DataRow In ds2.Tables(0).Rows
          _cboEstado.Items.Add(New Opcion(CInt(Val(r("id").ToString())),
                                          r("Estado").ToString().Trim()))
        Next
      End If

      ' The default estado is the first by id. A new mesa therefore gets the lowest estado id
      ' unless the user changes it, and Cargar later overrides this choice.
      If _cboEstado.Items.Count > 0 Then _cboEstado.SelectedIndex = 0
    Catch ex As Exception
      EventLogHelper.LogError("frmMesaEdicion.CargarCombos", ex, Nothing)
    End Try
  End Sub

  Private Sub PreseleccionarSalon()
    ' If the suggested salon is not in the list (for example, it is inactive), Seleccionar falls
    ' back to the first item.
    If _salonSugerido > 0 Then
      Seleccionar(_cboSalon, _salonSugerido)
    ElseIf _cboSalon.Items.Count > 0 Then
      _cboSalon.SelectedIndex = 0
    End If
  End Sub

  Private Sub Seleccionar(ByVal cbo As ComboBox, ByVal id As Integer)
    For i As Integer = 0 To cbo.Items.Count - 1
      If CType(cbo.Items(i), Opcion).Id = id Then
        cbo.SelectedIndex = i
        Return
      End If
    Next
    ' The fallback only applies when nothing is selected yet, so a selection made earlier (such as
    ' estado index 0 from CargarCombos) survives an id that is not found.
    If cbo.Items.Count > 0 AndAlso cbo.SelectedIndex < 0 Then cbo.SelectedIndex = 0
  End Sub

  ' ------------------------------------------------------------------
  ' Cargar la mesa a editar
  ' ------------------------------------------------------------------
  Private Sub Cargar()
    Try
      ' LEFT JOIN al área: si el salón de la mesa está apagado o fue borrado,
      ' sigue apareciendo y se avisa — nunca se "apaga" una mesa sin querer
      Dim ds As DataSet = BDTools.CargaDS("SELECT m.Descripcion, m.Numero, m.id_area, m.Estado, " &
                                          "       IFNULL(a.Descripcion,'') salon, IFNULL(a.activo,0) salon_activo " &
                                          "  FROM tbl_mesas m LEFT JOIN tbl_areas a ON a.id=m.id_area AND a.tipo=1 " &
                                          " WHERE m.id = " & _id)
      ' If the row is missing, the method returns with no message, leaving the fields blank and
      ' the dialog in edit mode.
      If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub

      Dim r As DataRow = ds.Tables(0).Rows(0)
      _txtNombre.Text = r("Descripcion").ToString().Trim()
      _txtNumero.Text = r("Numero").ToString().Trim()

      ' Example: the mesa has id_area 7, area 7 is "TERRAZA" with activo=0. It is not in the
      ' combo, so "TERRAZA (inactivo)" with id 7 is appended and selected, keeping the mesa in its
      ' salon when saved. If area 7 is gone or not tipo 1, the join gives '' and the item reads
      ' "(salón 7, ya no existe)".
      Dim idArea As Integer = CInt(Val(r("id_area").ToString()))
      If idArea > 0 AndAlso Not ExisteEnCombo(_cboSalon, idArea) Then
        Dim nombre As String = r("salon").ToString().Trim()
        If nombre.Length = 0 Then
          nombre = "(salón " & idArea & ", ya no existe)"
        Else
          nombre &= " (inactivo)"
        End If
        _cboSalon.Items.Add(New Opcion(idArea, nombre))
        _lblAviso.Text = "El salón de esta mesa está inactivo o fue eliminado."
      End If
      ' An id_area of 0 matches no item and falls back to the first salon.
      Seleccionar(_cboSalon, idArea)
      Seleccionar(_cboEstado, CInt(Val(r("Estado").ToString())))
    Catch ex As Exception
      EventLogHelper.LogError("frmMesaEdicion.Cargar", ex, "id=" & _id)
      ' A read failure leaves the dialog open with whatever was filled so far.
      MessageBox.Show(Me, "No se pudo leer la mesa:" & vbCrLf & vbCrLf & ex.Message,
                      "Mesas", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Private Function ExisteEnCombo(ByVal cbo As ComboBox, ByVal id As Integer) As Boolean
    ' Every item was added as an Opcion, so this typed loop never meets another kind.
    For Each o As Opcion In cbo.Items
      If o.Id = id Then Return True
    Next
    Return False
  End Function

  Private Sub Guardar()
    Dim nombre As String = _txtNombre.Text.Trim()
    Dim numero As String = _txtNumero.Text.Trim()

    If nombre.Length = 0 Then
      MessageBox.Show(Me, "La mesa necesita un nombre.", "Mesas",
                      MessageBoxButtons.OK, MessageBoxIcon.Warning)
      _txtNombre.Focus()
      Exit Sub
    End If
    If _cboSalon.SelectedItem Is Nothing Then
      MessageBox.Show(Me, "Elija el salón al que pertenece la mesa." & vbCrLf & vbCrLf &
                      "Si no hay ninguno, créelo primero en Salones y canales.", "Mesas",
                      MessageBoxButtons.OK, MessageBoxIcon.Warning)
      _cboSalon.Focus()
      Exit Sub
    End If

    Dim idSalon As Integer = CType(_cboSalon.SelectedItem, Opcion).Id
    ' With no estado selected (empty catalog), Estado is written as 0.
    Dim idEstado As Integer = If(_cboEstado.SelectedItem IsNot Nothing,
                                 CType(_cboEstado.SelectedItem, Opcion).Id, 0)

    ' Each backslash and single quote is doubled so the text can sit inside the '...' literals
    ' built below. NombreMesa receives the unaltered nombre.
    Dim NombreSql As String = nombre.Replace("\", "\\").Replace("'", "''")
    Dim NumeroSql As String = numero.Replace("\", "\\").Replace("'", "''")

    Try
      ' Dos mesas en el mismo salón con el mismo número confunden al camarero:
      ' se avisa aquí mismo, con el número exacto, antes de guardar.
      If numero.Length > 0 Then
        ' The count covers only this salon and excludes the mesa itself, so re-saving mesa 10 with
        ' its own number "5" finds 0. For a new mesa _id is 0, which excludes no real row. TRIM on
        ' both sides makes "5 " equal "5". An empty number skips the check, so several mesas can
        ' share a blank number.
        Dim dup As Integer = CInt(Val(Conexion.BuscarDato(
                                      "SELECT COUNT(*) FROM tbl_mesas " &
                                      "WHERE id_area=" & idSalon &
                                      " AND id <> " & _id &
                                      " AND TRIM(Numero) = TRIM('" & NumeroSql & "')", 0)))
        If dup > 0 Then
          MessageBox.Show(Me, String.Format("En ese salón ya hay una mesa con el número {0}.", numero),
                          "Mesas", MessageBoxButtons.OK, MessageBoxIcon.Warning)
          _txtNumero.Focus()
          Exit Sub
        End If
      End If

      Dim sSql As String
      If _id > 0 Then
        ' LIMIT 1 caps the update at the single row whose id is _id.
        sSql = String.Format("UPDATE tbl_mesas SET Descripcion='{0}', Numero='{1}', ", NombreSql, NumeroSql)
        sSql &= String.Format(" id_Area={0}, Estado={1} WHERE id={2} LIMIT 1",
                              idSalon, idEstado, _id)
      Else
        sSql = "INSERT INTO tbl_mesas (Descripcion, Numero, id_Area, Estado) "
        sSql &= String.Format("VALUES ('{0}', '{1}', {2}, {3})", NombreSql, NumeroSql, idSalon, idEstado)
      End If
      BDTools.UpdateRegistrosS(sSql)

      ' NombreMesa is set before closing, so the caller can find the saved row in its grid.
      NombreMesa = nombre
      DialogResult = DialogResult.OK
      Close()
    Catch ex As Exception
      EventLogHelper.LogError("frmMesaEdicion.Guardar", ex, "id=" & _id & " nombre=" & nombre)
      MessageBox.Show(Me, "No se pudo guardar: " & ex.Message, "Mesas",
                      MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ' ------------------------------------------------------------------
  Private Sub frmMesaEdicion_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
    ' Escape closes without saving. DialogResult is never OK on this path.
    If e.KeyCode = Keys.Escape Then Close()
  End Sub

  ' Opción de combo: muestra texto, guarda clave
  Private Class Opcion
    ''' <summary>
    ''' ToString returns Nombre, so the ComboBox shows the caption while Id carries the key used in
    ''' the queries.
    ''' </summary>
    Public ReadOnly Id As Integer
    Public ReadOnly Nombre As String
    Public Sub New(ByVal id As Integer, ByVal nombre As String)
      Me.Id = id
      Me.Nombre = nombre
    End Sub
    Public Overrides Function ToString() As String
      Return Nombre
    End Function
  End Class

End Class
