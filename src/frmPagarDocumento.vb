''' <summary>
''' Shows a dialog listing pending or partially paid purchase documents from the accounts-payable
''' view, ordered by due date, and lets the user pick one. On load, the columns are set up first and
''' then Cargar fills both a master item list and the visible ListView. Typing in the filter box
''' rebuilds the visible list from the master list. Confirming a row parses its cells back into the
''' selection fields and closes with OK. MonedaFiltro must be set before the form loads, and the
''' selection properties are meaningful only after ShowDialog returns OK.
''' </summary>
Public Class frmPagarDocumento

    ' ── Resultado de la selección (leer después de ShowDialog) ─────────────
    Private _IdCompraSeleccionado As Integer = 0
    Private _NombreProveedorSeleccionado As String = ""
    Private _MontoSaldoSeleccionado As Decimal = 0D
    Private _DocumentoSeleccionado As String = ""

    ' Filtro de moneda opcional (vacío = mostrar todas)
    Public Property MonedaFiltro As String = ""

    ' Lista trabajo para el filtro de texto
    Private _todosLosItems As List(Of ListViewItem) = New List(Of ListViewItem)

    ''' <summary>
    ''' Stays 0 unless a row was confirmed, so callers should check the dialog result first.
    ''' </summary>
    Public ReadOnly Property IdCompraSeleccionado As Integer
        Get
            Return _IdCompraSeleccionado
        End Get
    End Property

    Public ReadOnly Property NombreProveedorSeleccionado As String
        Get
            Return _NombreProveedorSeleccionado
        End Get
    End Property

    Public ReadOnly Property MontoSaldoSeleccionado As Decimal
        Get
            Return _MontoSaldoSeleccionado
        End Get
    End Property

    Public ReadOnly Property DocumentoSeleccionado As String
        Get
            Return _DocumentoSeleccionado
        End Get
    End Property

    ' ─────────────────────────────────────────────────────────────────────────

    Private Sub frmPagarDocumento_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Columns must exist before Cargar, because subitems are added by position.
        ConfigurarColumnas()
        Cargar()
    End Sub

    Private Sub ConfigurarColumnas()
        LstDocumentos.Columns.Clear()
        ' Width 0 hides the ID column, but item.Text still carries the id that ConfirmarSeleccion
        ' reads.
        LstDocumentos.Columns.Add("ID", 0)
        LstDocumentos.Columns.Add("Proveedor", 200)
        LstDocumentos.Columns.Add("Documento", 110)
        LstDocumentos.Columns.Add("F. Emisión", 90)
        LstDocumentos.Columns.Add("F. Vencimiento", 100)
        LstDocumentos.Columns.Add("Mon.", 45)
        LstDocumentos.Columns.Add("Total", 90)
        LstDocumentos.Columns.Add("Saldo", 90)
        LstDocumentos.Columns.Add("Alerta", 80)
    End Sub

    Private Sub Cargar()
        Try
            ' Construir SQL con filtro de moneda opcional de la BD
            Dim sql = "SELECT id, razon_social, documento, fecha_emision, fecha_vencimiento, moneda, total, saldo, alerta " &
                      "FROM vw_cuentas_por_pagar " &
                      "WHERE estado IN ('PENDIENTE','PARCIAL') "

            ' Only PEN, USD or EUR add a currency clause and change the title; any other value,
            ' including empty, lists every currency.
            If MonedaFiltro IsNot Nothing AndAlso (MonedaFiltro = "PEN" OrElse MonedaFiltro = "USD" OrElse MonedaFiltro = "EUR") Then
                sql &= "AND moneda = '" & MonedaFiltro & "' "
                Me.Text = "Pagar documento de compra — moneda " & MonedaFiltro
            End If
            sql &= "ORDER BY fecha_vencimiento ASC"

            ' Only the first table of the returned DataSet is read.
            Dim dtCompras = BDTools.CargaDS(sql)

            ' Both lists are cleared so that a reload does not duplicate rows.
            _todosLosItems.Clear()
            LstDocumentos.Items.Clear()

            If dtCompras IsNot Nothing AndAlso dtCompras.Tables.Count > 0 Then
                For Each r As DataRow In dtCompras.Tables(0).Rows
                    Dim item As New ListViewItem(r("id").ToString())
                    item.SubItems.Add(r("razon_social").ToString())
                    item.SubItems.Add(r("documento").ToString())
                    item.SubItems.Add(If(IsDBNull(r("fecha_emision")), "", Format(CDate(r("fecha_emision")), "dd/MM/yyyy")))
                    ' A missing due date shows "Sin fecha", while a missing issue date is left
                    ' blank.
                    item.SubItems.Add(If(IsDBNull(r("fecha_vencimiento")), "Sin fecha", Format(CDate(r("fecha_vencimiento")), "dd/MM/yyyy")))
                    item.SubItems.Add(r("moneda").ToString())
                    ' The pattern turns 1234.5 into "1,234.50" when the culture groups with
                    ' commas; ConfirmarSeleccion relies on this text.
                    item.SubItems.Add(Format(Convert.ToDecimal(r("total")), "##,##0.00"))
                    item.SubItems.Add(Format(Convert.ToDecimal(r("saldo")), "##,##0.00"))
                    Dim alerta = r("alerta").ToString()
                    item.SubItems.Add(alerta)

                    ' Any other alert value keeps the default background.
                    Select Case alerta
                        Case "VENCIDO"
                            item.BackColor = Color.FromArgb(255, 205, 205)
                        Case "POR VENCER"
                            item.BackColor = Color.FromArgb(255, 243, 200)
                    End Select

                    ' The same instance goes into both lists, so filtering re-adds already
                    ' coloured items without rebuilding them.
                    _todosLosItems.Add(item)
                    LstDocumentos.Items.Add(item)
                Next
            End If

        Catch ex As Exception
            ' On failure the dialog stays open with whatever rows were added before the error.
            MessageBox.Show("Error al cargar documentos pendientes: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub txtFiltro_TextChanged(sender As Object, e As EventArgs) Handles txtFiltro.TextChanged
        ' Both sides are uppercased, so matching ignores case; an empty filter restores every
        ' item.
        Dim filtro = txtFiltro.Text.Trim().ToUpper()
        LstDocumentos.Items.Clear()
        For Each item As ListViewItem In _todosLosItems
            ' Matches on supplier name (column 1) or document number (column 2) only.
            If filtro.Length = 0 OrElse item.SubItems(1).Text.ToUpper().Contains(filtro) OrElse item.SubItems(2).Text.ToUpper().Contains(filtro) Then
                LstDocumentos.Items.Add(item)
            End If
        Next
    End Sub

    Private Sub LstDocumentos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDocumentos.SelectedIndexChanged
        ' The button is enabled only while a row is selected, mirroring the guard in
        ' ConfirmarSeleccion.
        btnSeleccionar.Enabled = LstDocumentos.SelectedItems.Count > 0
    End Sub

    Private Sub LstDocumentos_DoubleClick(sender As Object, e As EventArgs) Handles LstDocumentos.DoubleClick
        If LstDocumentos.SelectedItems.Count > 0 Then ConfirmarSeleccion()
    End Sub

    Private Sub btnSeleccionar_Click(sender As Object, e As EventArgs) Handles btnSeleccionar.Click
        ConfirmarSeleccion()
    End Sub

    Private Sub ConfirmarSeleccion()
        If LstDocumentos.SelectedItems.Count = 0 Then Return
        Dim item = LstDocumentos.SelectedItems(0)
        ' Columnas: 0=ID,1=Proveedor,2=Documento,3=F.Emisión,4=F.Vencimiento,5=Moneda,6=Total,7=Saldo,8=Alerta
        _IdCompraSeleccionado = Convert.ToInt32(item.Text)
        _NombreProveedorSeleccionado = item.SubItems(1).Text
        ' Recovers the balance from the displayed text by stripping thousands separators, e.g.
        ' "1,234.50" becomes 1234.50.
        _MontoSaldoSeleccionado = Convert.ToDecimal(item.SubItems(7).Text.Replace(",", ""))
        _DocumentoSeleccionado = item.SubItems(2).Text
        ' Setting DialogResult is what lets the caller of ShowDialog see OK and read the
        ' properties.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
