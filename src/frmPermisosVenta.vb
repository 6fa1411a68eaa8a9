' Edits which document types and which series each active seller may use. The constructor fills
' the seller combo, then fills the two checklists from the database. Choosing a seller clears
' every check and re-checks the ids stored for that seller in tbl_permiso_tipodoc and
' tbl_permiso_serie, matched through each KV item's Id. Saving replaces that seller's rows in both
' tables with whatever is checked at that moment. The checklists hold KV objects: Id is the stored
' value and Texto is only the on-screen label.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data

Public Class frmPermisosVenta
    Inherits Form

    Private _cboVendedor As ComboBox
    Private _clbTipos As CheckedListBox
    Private _clbSeries As CheckedListBox
    Private _btnGuardar As Button
    Private _lblInfo As Label

    ''' <summary>
    ''' Pairs the value written to the database (Id) with the label shown in the lists. ToString
    ''' returns Texto because ComboBox and CheckedListBox display each item through its ToString.
    ''' </summary>
    Private Class KV
        Public Property Id As String
        Public Property Texto As String
        Public Sub New(i As String, t As String)
            Id = i : Texto = t
        End Sub
        Public Overrides Function ToString() As String
            Return Texto
        End Function
    End Class

    ''' <summary>
    ''' Order matters here. The SelectedIndexChanged handler is attached inside InicializarUI, and
    ''' CargarVendedores then sets SelectedIndex to 0. That runs CargarPermisosVendedor while both
    ''' checklists are still empty, and it returns early on the placeholder's empty Id, so no
    ''' permissions are read before the catalogs load.
    ''' </summary>
    Public Sub New()
        InicializarUI()
        CargarVendedores()
        CargarCatalogos()
    End Sub

    Private Sub InicializarUI()
        Me.Text = "Permisos de series y tipos de documento por vendedor"
        Me.Size = New Size(560, 560)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.Font = New Font("Segoe UI", 9)

        Dim lbl As New Label() With {
            .Text = "Vendedor:",
            .Left = 16, .Top = 18, .Width = 70,
            .Font = New Font("Segoe UI", 9, FontStyle.Bold)
        }

        _cboVendedor = New ComboBox() With {
            .Left = 90, .Top = 14, .Width = 440,
            .DropDownStyle = ComboBoxStyle.DropDownList
        }
        _cboVendedor.DropDownHeight = 320
        ' Every change of seller reloads the checks, so unsaved marks for the previous seller are
        ' discarded.
        AddHandler _cboVendedor.SelectedIndexChanged, AddressOf CargarPermisosVendedor

        ' The form itself stores only checked items. Saving with a block left empty leaves the
        ' seller with no rows in that block's table.
        _lblInfo = New Label() With {
            .Left = 16, .Top = 46, .Width = 520, .Height = 32,
            .Text = "Marca lo que el vendedor puede usar. Si no marcas nada en un bloque, podra usar todo ese bloque.",
            .ForeColor = Color.FromArgb(90, 90, 90)
        }

        Dim lblT As New Label() With {
            .Text = "TIPOS DE DOCUMENTO", .Left = 16, .Top = 84, .Width = 250,
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(71, 85, 105)
        }
        _clbTipos = New CheckedListBox() With {
            .Left = 16, .Top = 104, .Width = 520, .Height = 150,
            .CheckOnClick = True, .BorderStyle = BorderStyle.FixedSingle
        }

        Dim lblS As New Label() With {
            .Text = "SERIES", .Left = 16, .Top = 266, .Width = 250,
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(71, 85, 105)
        }
        _clbSeries = New CheckedListBox() With {
            .Left = 16, .Top = 286, .Width = 520, .Height = 150,
            .CheckOnClick = True, .BorderStyle = BorderStyle.FixedSingle
        }

        _btnGuardar = New Button() With {
            .Text = "Guardar", .Left = 436, .Top = 452, .Width = 100, .Height = 34
        }
        _btnGuardar.BackColor = Color.FromArgb(56, 73, 103)
        _btnGuardar.ForeColor = Color.White
        _btnGuardar.FlatStyle = FlatStyle.Flat
        AddHandler _btnGuardar.Click, AddressOf Guardar

        Me.Controls.AddRange(New Control() {
            lbl, _cboVendedor, _lblInfo, lblT, _clbTipos, lblS, _clbSeries, _btnGuardar
        })
    End Sub

    Private Sub CargarVendedores()
        _cboVendedor.Items.Clear()
        ' The placeholder at index 0 has an empty Id. VendedorSel returns "" for it, and both
        ' loading and saving treat that as no seller chosen.
        _cboVendedor.Items.Add(New KV("", "— Selecciona un vendedor —"))
        Dim ds As DataSet = BDTools.CargaDS(
            "SELECT id, Nombres FROM tbl_vendedores WHERE Estado=1 ORDER BY Nombres")
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                ' The label shows the name followed by the id in brackets, while Id keeps the bare
                ' id. For example, a seller with id 12 ends in "(12)" and has Id "12".
                _cboVendedor.Items.Add(New KV(dr("id").ToString(),
                    dr("Nombres").ToString() & "  (" & dr("id").ToString() & ")"))
            Next
        End If
        _cboVendedor.SelectedIndex = 0
    End Sub

    Private Sub CargarCatalogos()
        ' Tipos de documento (facturacion=2)
        _clbTipos.Items.Clear()
        Dim dsT As DataSet = BDTools.CargaDS(
            "SELECT id, Descripcion FROM tbl_tipcomp WHERE facturacion=2 ORDER BY Descripcion")
        If dsT IsNot Nothing Then
            For Each dr As DataRow In dsT.Tables(0).Rows
                ' The label puts the id first so the user sees the stored code. Only tbl_tipcomp
                ' rows with facturacion=2 are offered.
                _clbTipos.Items.Add(New KV(dr("id").ToString(),
                    dr("id").ToString() & " - " & dr("Descripcion").ToString()))
            Next
        End If
        ' Series (tipdoc='PD'). La etiqueta muestra el id con 3 digitos
        ' aunque el valor guardado sea numerico.
        _clbSeries.Items.Clear()
        Dim dsS As DataSet = BDTools.CargaDS(
            "SELECT id, Descripcion FROM tbl_terminales WHERE tipdoc='PD' AND Estado=1 ORDER BY id")
        If dsS IsNot Nothing Then
            For Each dr As DataRow In dsS.Tables(0).Rows
                ' Only the label is padded. Id 7 shows as "007 - ..." but its Id stays "7", which
                ' is the form MarcarPorId compares against and Guardar converts with CInt.
                _clbSeries.Items.Add(New KV(dr("id").ToString(),
                    dr("id").ToString().PadLeft(3, "0"c) & " - " & dr("Descripcion").ToString()))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the selected seller's Id, or an empty string when nothing or the placeholder is
    ''' selected.
    ''' </summary>
    Private Function VendedorSel() As String
        Dim k = TryCast(_cboVendedor.SelectedItem, KV)
        Return If(k Is Nothing, "", k.Id)
    End Function

    Private Sub CargarPermisosVendedor(sender As Object, e As EventArgs)
        Dim idV As String = VendedorSel()
        ' Both lists are unchecked first so marks from the previous seller never carry over,
        ' including when the placeholder is chosen.
        For i As Integer = 0 To _clbTipos.Items.Count - 1
            _clbTipos.SetItemChecked(i, False)
        Next
        For i As Integer = 0 To _clbSeries.Items.Count - 1
            _clbSeries.SetItemChecked(i, False)
        Next
        If String.IsNullOrEmpty(idV) Then Return

        ' Escaped once and reused in both queries below.
        Dim idVS As String = EscaparLiteral(idV)

        Dim dsT As DataSet = BDTools.CargaDS(
            $"SELECT tipdoc FROM tbl_permiso_tipodoc WHERE id_vendedor='{idVS}'")
        If dsT IsNot Nothing Then
            For Each dr As DataRow In dsT.Tables(0).Rows
                ' A stored id with no matching catalog item is ignored and never shown, for
                ' example a type outside facturacion=2 or an inactive terminal.
                MarcarPorId(_clbTipos, dr("tipdoc").ToString())
            Next
        End If

        Dim dsS As DataSet = BDTools.CargaDS(
            $"SELECT id_terminal FROM tbl_permiso_serie WHERE id_vendedor='{idVS}'")
        If dsS IsNot Nothing Then
            For Each dr As DataRow In dsS.Tables(0).Rows
                MarcarPorId(_clbSeries, dr("id_terminal").ToString())
            Next
        End If
    End Sub

    ''' <summary>
    ''' Doubles backslashes first, then single quotes, so the value fits inside a quoted SQL
    ''' literal. For example, O'Neil becomes O''Neil and a\b becomes a\\b.
    ''' </summary>
    Private Shared Function EscaparLiteral(valor As String) As String
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Linear search comparing Id as text. It checks the first match and stops, so a duplicate
    ''' stored id only checks the same item again.
    ''' </summary>
    Private Sub MarcarPorId(clb As CheckedListBox, id As String)
        For i As Integer = 0 To clb.Items.Count - 1
            Dim k = TryCast(clb.Items(i), KV)
            If Not k Is Nothing AndAlso k.Id = id Then
                clb.SetItemChecked(i, True)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works as delete-then-insert. Both permission tables lose every row of the seller, then one
    ''' row is inserted per checked item, so unchecking an item removes its permission. The first
    ''' exception stops the loops and is shown in a message box.
    ''' </summary>
    Private Sub Guardar(sender As Object, e As EventArgs)
        Dim idV As String = VendedorSel()
        If String.IsNullOrEmpty(idV) Then
            MessageBox.Show(Me, "Selecciona un vendedor.", "Permisos",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim idVS As String = EscaparLiteral(idV)

        Try
            BDTools.UpdateRegistrosS($"DELETE FROM tbl_permiso_tipodoc WHERE id_vendedor='{idVS}'")
            BDTools.UpdateRegistrosS($"DELETE FROM tbl_permiso_serie WHERE id_vendedor='{idVS}'")

            ' Re-insertar lo marcado
            For i As Integer = 0 To _clbTipos.Items.Count - 1
                If Me._clbTipos.GetItemChecked(i) Then
                    ' Every item in these lists was added as a KV by CargarCatalogos, so the
                    ' direct cast matches what is stored.
                    Dim k = CType(_clbTipos.Items(i), KV)
                    BDTools.UpdateRegistrosS(
                        $"INSERT INTO tbl_permiso_tipodoc (id_vendedor, tipdoc) VALUES ('{idVS}','{EscaparLiteral(k.Id)}')")
                End If
            Next
            For i As Integer = 0 To _clbSeries.Items.Count - 1
                If _clbSeries.GetItemChecked(i) Then
                    Dim k = CType(_clbSeries.Items(i), KV)
                    ' id_terminal en tbl_permiso_serie es numérico (int). Convertimos.
                    BDTools.UpdateRegistrosS(
                        $"INSERT INTO tbl_permiso_serie (id_vendedor, id_terminal) VALUES ('{idVS}',{CInt(k.Id)})")
                End If
            Next

            ' Shown only when every delete and insert above completed without throwing.
            MessageBox.Show(Me, "Permisos guardados.", "Permisos",
                MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Me, "Error al guardar: " & ex.Message, "Permisos",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
