' Lists the newest print jobs from tbl_print_jobs and reloads them every three seconds, with a
' per-state count in the summary label. The constructor builds the controls and then loads once. A
' timer started in Construir calls Cargar on each tick until FormClosed stops and disposes it.
' Reintentar puts the selected job back to state 0 with its attempts, error and claim cleared, and
' LimpiarImpresos deletes all state-2 rows; both reload at once instead of waiting for the next
' tick. The state codes 0 to 3 drive both the colours in Cargar and the text from NombreEstado.
Imports System.Data
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

Partial Public Class frmColaImpresion
    Inherits Form

    Public Sub New()
        MyBase.New()
        Construir()
        ' Construir must run first, because Cargar writes into lista and lblResumen, which it
        ' creates.
        Cargar()
    End Sub

    Private Sub Construir()
        Me.Text = "Cola de impresión"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(820, 500)
        Me.BackColor = Color.White
        Me.Font = New Font("Segoe UI", 9.75!)
        Me.MinimumSize = New Size(640, 360)

        lblResumen = New Label() With {.Location = New Point(16, 14), .Size = New Size(788, 22), .Font = New Font("Segoe UI", 10.0!, FontStyle.Bold)}

        ' The list is anchored on all four sides, so it takes up any resizing, while the buttons,
        ' anchored to the bottom, stay below it.
        lista = New ListView() With {.Location = New Point(16, 44), .Size = New Size(788, 400), .View = View.Details, .FullRowSelect = True, .GridLines = False, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        ' Column order must match the order in which Cargar adds SubItems; the id in the first
        ' column is what Reintentar and the selection restore parse back.
        lista.Columns.Add("#", 44, HorizontalAlignment.Right)
        lista.Columns.Add("Tipo", 90)
        lista.Columns.Add("Referencia", 150)
        lista.Columns.Add("Estado", 100)
        lista.Columns.Add("Int.", 44, HorizontalAlignment.Right)
        lista.Columns.Add("Creado", 130)
        lista.Columns.Add("Detalle / error", 220)

        Dim btnReintento As New Button() With {.Text = "Reintentar", .Size = New Size(110, 34), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left, .FlatStyle = FlatStyle.Flat}
        btnReintento.Location = New Point(16, 456)
        AddHandler btnReintento.Click, AddressOf Reintentar

        Dim btnLimpiar As New Button() With {.Text = "Limpiar impresos", .Size = New Size(140, 34), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left, .FlatStyle = FlatStyle.Flat}
        btnLimpiar.Location = New Point(134, 456)
        AddHandler btnLimpiar.Click, AddressOf LimpiarImpresos

        Dim btnCerrar As New Button() With {.Text = "Cerrar", .Size = New Size(90, 34), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .FlatStyle = FlatStyle.Flat}
        btnCerrar.Location = New Point(714, 456)
        AddHandler btnCerrar.Click, Sub(s2, e2) Me.Close()

        Me.Controls.AddRange(New Control() {lblResumen, lista, btnReintento, btnLimpiar, btnCerrar})

        ' refresco is the timer that refresco_Tick handles through Handles, so assigning it here
        ' hooks its Tick event.
        refresco = New Timer() With {.Interval = 3000}
        refresco.Start()
    End Sub

    Private Sub refresco_Tick(sender As Object, e As EventArgs) Handles refresco.Tick
        Cargar()
    End Sub

    Private Sub Cargar()
        Try
            ' Only the newest 200 jobs by id are read, so the summary counts cover those rows and
            ' not the whole table. IFNULL turns null text into empty strings for the Length test
            ' below.
            Dim dt = DatabaseHelper.ExecuteQuery("SELECT id, tipo, IFNULL(referencia,'') referencia, estado, intentos, creado, " &
                                                 " IFNULL(ultimo_error,'') err, IFNULL(claim_maquina,'') maq FROM tbl_print_jobs ORDER BY id DESC LIMIT 200")

            ' Preserva selección
            Dim selId As Integer = -1
            ' Selection is kept by job id rather than by index, because rows shift as new jobs
            ' arrive; if the text does not parse, selId stays -1 and nothing is reselected.
            If lista.SelectedItems.Count > 0 Then Integer.TryParse(lista.SelectedItems(0).Text, selId)

            ' BeginUpdate and EndUpdate stop repainting while the list is cleared and refilled,
            ' which avoids flicker on every three-second reload.
            lista.BeginUpdate()
            lista.Items.Clear()
            Dim cPend As Integer = 0, cImp As Integer = 0, cOk As Integer = 0, cErr As Integer = 0
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim estado As Integer = Convert.ToInt32(r("estado"))
                    Dim li As New ListViewItem(Convert.ToString(r("id")))
                    li.SubItems.Add(Convert.ToString(r("tipo")))
                    li.SubItems.Add(Convert.ToString(r("referencia")))
                    li.SubItems.Add(NombreEstado(estado))
                    li.SubItems.Add(Convert.ToString(r("intentos")))
                    li.SubItems.Add(If(IsDBNull(r("creado")), "", Convert.ToDateTime(r("creado")).ToString("dd/MM HH:mm:ss")))
                    Dim det As String = Convert.ToString(r("err"))
                    ' A state-1 job with no error shows the claiming machine instead; if
                    ' claim_maquina is empty too, the cell reads just "en ".
                    If det.Length = 0 AndAlso estado = 1 Then det = "en " & Convert.ToString(r("maq"))
                    li.SubItems.Add(det)
                    ' A state outside 0 to 3 keeps the default colour, is counted nowhere and
                    ' shows "?" through NombreEstado.
                    Select Case estado
                        Case 0 : cPend += 1 : li.ForeColor = Color.FromArgb(70, 90, 110)
                        Case 1 : cImp += 1 : li.ForeColor = Color.FromArgb(33, 118, 174)
                        Case 2 : cOk += 1 : li.ForeColor = Color.FromArgb(30, 120, 30)
                        Case 3 : cErr += 1 : li.ForeColor = Color.FromArgb(200, 60, 60)
                    End Select
                    lista.Items.Add(li)
                    ' The previously selected job is selected again if it is still among the 200
                    ' rows read.
                    If selId >= 0 AndAlso Convert.ToInt32(r("id")) = selId Then li.Selected = True
                Next
            End If
            lista.EndUpdate()
            lblResumen.Text = $"Pendientes: {cPend}    ·    Imprimiendo: {cImp}    ·    Impresos: {cOk}    ·    Con error: {cErr}"
        Catch ex As Exception
            ' Read errors go to the summary label rather than a dialog, so a failing database does
            ' not pop up a box on every tick.
            lblResumen.Text = "No se pudo leer la cola: " & ex.Message
        End Try
    End Sub

    Private Function NombreEstado(e As Integer) As String
        Select Case e
            Case 0 : Return "Pendiente"
            Case 1 : Return "Imprimiendo"
            Case 2 : Return "Impreso"
            Case 3 : Return "ERROR"
            Case Else : Return "?"
        End Select
    End Function

    Private Sub Reintentar(sender As Object, e As EventArgs)
        If lista.SelectedItems.Count = 0 Then Return
        Dim id As Integer
        ' Only the first selected row is retried, and its id comes from the first column's text.
        If Not Integer.TryParse(lista.SelectedItems(0).Text, id) Then Return
        Try
            ' Setting estado to 0 and clearing claim_maquina and claim_fecha makes the job pending
            ' and unclaimed again, with attempts counting from zero.
            DatabaseHelper.ExecuteNonQuery("UPDATE tbl_print_jobs SET estado=0, intentos=0, ultimo_error=NULL, claim_maquina=NULL, claim_fecha=NULL WHERE id=@id",
                                           MySqlParameterHelper.CreateParameter("@id", id, Nothing))
            Cargar()
        Catch ex As Exception
            MessageBox.Show("No se pudo reintentar: " & ex.Message, "Cola", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub LimpiarImpresos(sender As Object, e As EventArgs)
        Try
            ' This deletes every printed job in the table, including ones beyond the 200 shown.
            DatabaseHelper.ExecuteNonQuery("DELETE FROM tbl_print_jobs WHERE estado=2")
            Cargar()
        Catch ex As Exception
            MessageBox.Show("No se pudo limpiar: " & ex.Message, "Cola", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub frmColaImpresion_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Stopping the timer keeps Tick from calling Cargar after the form closes; any error
            ' here is ignored.
            refresco.Stop() : refresco.Dispose()
        Catch
        End Try
    End Sub

End Class
