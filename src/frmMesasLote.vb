Imports System.Data
Imports System.Windows.Forms

''' <summary>
''' Crear mesas en lote dentro de UN salón.
'''
''' El nombre de cada mesa = [nombre base] + número (número solo si el nombre
''' va vacío). El número se guarda por su cuenta en Numero y ordena la grilla.
'''
''' Los números que ya existen en el salón se OMITEN y se cuentan — así "del 1
''' al 20" puede incluir las 8 mesas que ya había sin duplicar ni romper nada.
'''
''' Mesas nacen siempre en estado 0 = "Libre sin Servicio".
'''
''' Uso:  Dim f As New frmMesasLote(idSalon, "SALA PRINCIPAL")
'''       If f.ShowDialog() = DialogResult.OK Then ' f.Creadas, f.Omitidas
''' </summary>
Public Class frmMesasLote
  Inherits Form

  Private ReadOnly _idSalon As Integer
  Private ReadOnly _nombreSalon As String

  Private _txtPrefijo As TextBox
  Private _numDesde As NumericUpDown
  Private _numHasta As NumericUpDown
  Private _lblVistaPrevia As Label

  ''' <summary>Mesas efectivamente creadas (al terminar).</summary>
  Public Property Creadas As Integer = 0
  ''' <summary>Números que ya existían en el salón y se saltaron.</summary>
  Public Property Omitidas As Integer = 0

  ''' <summary>
  ''' The handlers are attached after each control's initial value is set, so nothing builds the
  ''' preview before _numHasta and _lblVistaPrevia exist. That is why the preview is built
  ''' explicitly here.
  ''' </summary>
  Public Sub New(ByVal idSalon As Integer, ByVal nombreSalon As String)
    _idSalon = idSalon
    _nombreSalon = nombreSalon
    ArmarInterfaz()
    ActualizarVistaPrevia()
  End Sub

  ' ------------------------------------------------------------------
  ' Interfaz
  ' ------------------------------------------------------------------
  Private Sub ArmarInterfaz()
    Text = "Crear mesas en lote"
    FormBorderStyle = FormBorderStyle.FixedDialog
    MaximizeBox = False
    MinimizeBox = False
    StartPosition = FormStartPosition.CenterParent
    ClientSize = New Drawing.Size(430, 215)
    Font = New Drawing.Font("Segoe UI", 9.0F)

    Dim y As Integer = 16
    Const MARGEN As Integer = 18
    Const XCONTROL As Integer = 130

    ' --- Salón (solo informativo: siempre es el de la pestaña activa) ---
    Controls.Add(New Label With {.Text = "Salón: " & _nombreSalon,
                                 .Left = MARGEN, .Top = y, .AutoSize = True,
                                 .Font = New Drawing.Font("Segoe UI", 9.0F, Drawing.FontStyle.Bold),
                                 .ForeColor = Drawing.Color.FromArgb(30, 64, 175)})
    y += 30

    ' --- Nombre base ---
    Controls.Add(Etiqueta("Nombre:", MARGEN, y + 3))
    ' A 40-character base name, a space and up to 4 digits make names of at most 45 characters.
    _txtPrefijo = New TextBox With {.Left = XCONTROL, .Top = y, .Width = 160,
                                    .MaxLength = 40, .Text = "MESA", .CharacterCasing = CharacterCasing.Upper}
    AddHandler _txtPrefijo.TextChanged, Sub() ActualizarVistaPrevia()
    Controls.Add(_txtPrefijo)
    Controls.Add(New Label With {.Text = "+ número", .Left = XCONTROL + 168, .Top = y + 3, .AutoSize = True,
                                 .ForeColor = Drawing.Color.FromArgb(110, 118, 129),
                                 .Font = New Drawing.Font("Segoe UI", 8.25F)})
    y += 34

    ' --- Rango numérico ---
    Controls.Add(Etiqueta("Del número:", MARGEN, y + 3))
    ' The 1–9999 range keeps every number within the 4 characters that the single-table editor
    ' accepts.
    _numDesde = New NumericUpDown With {.Left = XCONTROL, .Top = y, .Width = 64,
                                        .Minimum = 1, .Maximum = 9999, .Value = 1}
    AddHandler _numDesde.ValueChanged, Sub() ActualizarVistaPrevia()
    Controls.Add(_numDesde)
    Controls.Add(New Label With {.Text = "al", .Left = XCONTROL + 72, .Top = y + 3, .AutoSize = True,
                                 .ForeColor = Drawing.Color.FromArgb(55, 65, 81)})
    _numHasta = New NumericUpDown With {.Left = XCONTROL + 94, .Top = y, .Width = 64,
                                        .Minimum = 1, .Maximum = 9999, .Value = 10}
    AddHandler _numHasta.ValueChanged, Sub() ActualizarVistaPrevia()
    Controls.Add(_numHasta)
    y += 34

    ' --- Vista previa ---
    _lblVistaPrevia = New Label With {.Left = MARGEN, .Top = y, .Width = 394, .Height = 34,
                                      .ForeColor = Drawing.Color.FromArgb(90, 100, 112),
                                      .Font = New Drawing.Font("Segoe UI", 8.5F)}
    Controls.Add(_lblVistaPrevia)
    y += 40

    ' --- Botones ---
    Dim btnCrear As New Button With {.Text = "Crear", .Left = 232, .Top = y, .Width = 90, .Height = 30}
    AddHandler btnCrear.Click, Sub() Crear()
    Controls.Add(btnCrear)

    Dim btnCancelar As New Button With {.Text = "Cancelar", .Left = 328, .Top = y, .Width = 86,
                                        .Height = 30, .DialogResult = DialogResult.Cancel}
    Controls.Add(btnCancelar)
    CancelButton = btnCancelar
  End Sub

  Private Function Etiqueta(ByVal t As String, ByVal x As Integer, ByVal y As Integer) As Label
    Return New Label With {.Text = t, .Left = x, .Top = y, .AutoSize = True,
                           .ForeColor = Drawing.Color.FromArgb(55, 65, 81)}
  End Function

  ' ------------------------------------------------------------------
  ' Vista previa: deja a la vista QUÉ se va a crear antes de tocar BD
  ' ------------------------------------------------------------------
  Private Sub ActualizarVistaPrevia()
    Dim desde As Integer = CInt(_numDesde.Value)
    Dim hasta As Integer = CInt(_numHasta.Value)
    Dim prefijo As String = _txtPrefijo.Text.Trim()

    ' The two spinners are independent, so the range can be inverted. The preview only warns, and
    ' Crear refuses to run.
    If hasta < desde Then
      _lblVistaPrevia.Text = "El número final tiene que ser mayor o igual al inicial."
      _lblVistaPrevia.ForeColor = Drawing.Color.FromArgb(180, 95, 6)
      Return
    End If

    ' The total counts the whole range, including numbers that already exist. The preview does not
    ' query the database, so fewer tables may actually be created. For example, 1 to 10 shows 10.
    Dim total As Integer = hasta - desde + 1
    ' With base "MESA" and 1, the name is "MESA 1". With an empty base it is just "1".
    Dim ejemplo1 As String = If(prefijo.Length = 0, desde.ToString(), prefijo & " " & desde.ToString())
    Dim ejemploN As String = If(prefijo.Length = 0, hasta.ToString(), prefijo & " " & hasta.ToString())

    _lblVistaPrevia.Text = If(total = 1,
                              String.Format("Se creará 1 mesa: «{0}».", ejemplo1),
                              String.Format("Se crearán {0} mesas, de «{1}» a «{2}».", total, ejemplo1, ejemploN))
    _lblVistaPrevia.ForeColor = Drawing.Color.FromArgb(90, 100, 112)
  End Sub

  ' ------------------------------------------------------------------
  ' Crear el lote — salta los números que ya existan en el salón
  ' ------------------------------------------------------------------
  Private Sub Crear()
    Dim desde As Integer = CInt(_numDesde.Value)
    Dim hasta As Integer = CInt(_numHasta.Value)
    Dim prefijo As String = _txtPrefijo.Text.Trim()

    If hasta < desde Then
      MessageBox.Show(Me, "El número final tiene que ser mayor o igual al inicial.", "Mesas",
                      MessageBoxButtons.OK, MessageBoxIcon.Warning)
      Exit Sub
    End If
    If hasta > 9999 Then
      MessageBox.Show(Me, "El número máximo es 9999.", "Mesas",
                      MessageBoxButtons.OK, MessageBoxIcon.Warning)
      Exit Sub
    End If

    Try
      ' Números ya ocupados en ESTE salón (trim → "8" y "8 " son el mismo)
      Dim usados As New HashSet(Of String)()
      Dim ds As DataSet = BDTools.CargaDS("SELECT TRIM(Numero) n FROM tbl_mesas " &
                                          "WHERE id_area = " & _idSalon)
      If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
        For Each r As DataRow In ds.Tables(0).Rows
          usados.Add(r("n").ToString().Trim())
        Next
      End If

      ' The counters are reset on every attempt, so a retry after an error starts from zero.
      Creadas = 0
      Omitidas = 0
      Dim valores As New List(Of String)()
      ' For example, with range 1–20 and tables 1–8 already in the room, Omitidas is 8 and Creadas
      ' is 12.
      For n As Integer = desde To hasta
        Dim numero As String = n.ToString()
        If usados.Contains(numero) Then
          Omitidas += 1
        Else
          Dim nombre As String = If(prefijo.Length = 0, numero, prefijo & " " & numero)
          Dim NombreSql As String = nombre.Replace("'", "''")
          ' Estado 0 = "Libre sin Servicio"
          valores.Add(String.Format("('{0}', '{1}', {2}, 0)", NombreSql, numero, _idSalon))
          Creadas += 1
        End If
      Next

      ' When everything is skipped there is no INSERT and the dialog stays open. Omitidas still
      ' holds the count.
      If Creadas = 0 Then
        MessageBox.Show(Me, "Todos esos números ya existen en el salón. No hay nada que crear.", "Mesas",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
        Exit Sub
      End If

      ' A single INSERT statement with all the rows writes the whole batch in one round trip.
      BDTools.UpdateRegistrosS("INSERT INTO tbl_mesas (Descripcion, Numero, id_Area, Estado) VALUES " &
                               String.Join(", ", valores))
      DialogResult = DialogResult.OK
      Close()
    Catch ex As Exception
      ' The log records the room and the requested range, so a failed batch can be identified.
      EventLogHelper.LogError("frmMesasLote.Crear", ex, "salon=" & _idSalon & " " & desde & "-" & hasta)
      MessageBox.Show(Me, "No se pudieron crear las mesas: " & ex.Message, "Mesas",
                      MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ' ------------------------------------------------------------------
  Private Sub frmMesasLote_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
    If e.KeyCode = Keys.Escape Then Close()
  End Sub

End Class
