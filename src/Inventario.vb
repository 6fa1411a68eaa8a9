' A docked form that edits one inventory voucher, keyed by warehouse, movement class and voucher
' number, with its header in tbl_inventah and its lines in tbl_inventad, using SQL built from the
' form's controls. With Tag "Nuevo", Load fills the class and warehouse combos, class selection
' fills movement types and proposes the next voucher from the warehouse counters, and the first
' NuevoItem reserves that number by writing it back. CargaDocumento instead restores an existing
' header and locks its key fields. Lines are edited through the RegInventarioItem dialog,
' CargarDetalle refreshes the list and subtotal, and Guardar writes the header. VoucherActual
' supplies the voucher part of the key to every query.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Diagnostics.Process
Imports WeifenLuo.WinFormsUI.Docking
Public Class Inventario
    Inherits DockContent
    Dim oDTP As New DateTimePicker
    ''' <summary>
    ''' Holds the "warehouse/voucher" key last written to the tbl_almacenes counters. NuevoItem
    ''' compares against it so a number is reserved once per pair, and DtClase_LostFocus sets it
    ''' too.
    ''' </summary>
    Dim voucherReservado As String = ""

    ''' <summary>
    ''' Enables the destination combo only when the chosen movement type is active, belongs to the
    ''' current class and has transferencia = 1. The destination list leaves out the source
    ''' warehouse.
    ''' </summary>
    Private Sub DtTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DtTipo.SelectedIndexChanged
        ' Each of the three guard blocks clears and disables the destination combo and the import
        ' button, so a missing, non-numeric or non-positive type leaves neither usable.
        If DtTipo.SelectedValue Is Nothing OrElse String.IsNullOrEmpty(DtClase.Text) Then
            DtDest.DataSource = Nothing
            DtDest.Enabled = False
            btnImportacion.Enabled = False
            Exit Sub
        End If
        Dim idTipo As Integer
        If Not Integer.TryParse(DtTipo.SelectedValue.ToString(), idTipo) Then
            DtDest.DataSource = Nothing
            DtDest.Enabled = False
            btnImportacion.Enabled = False
            Exit Sub
        End If
        If idTipo <= 0 Then
            DtDest.DataSource = Nothing
            DtDest.Enabled = False
            btnImportacion.Enabled = False
            Exit Sub
        End If

        Try
            ' Exactly one row is expected. Zero or several matching rows are treated as not a
            ' transfer.
            Dim ds As DataSet = BDTools.CargaDS("select transferencia from tbl_tipmov where id=" & idTipo & " and clase='" & DtClase.Text.Replace("'", "''") & "' and estado=1")
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                Dim t As Object = ds.Tables(0).Rows(0).Item(0)
                ' The value is compared as text "1", so it matches whether the column comes back
                ' as a number or as a string.
                If t IsNot Nothing AndAlso Not IsDBNull(t) AndAlso t.ToString() = "1" Then
                    DtDest.Enabled = True
                    ' Without a source warehouse the combo is enabled but keeps whatever list it
                    ' already had.
                    If DtAlm.SelectedValue IsNot Nothing Then
                        Conexion.Cargar_Combo(DtDest, "Select id, Descripcion from tbl_almacenes where estado=1 and id not in(" & DtAlm.SelectedValue & ")")
                    End If
                Else
                    DtDest.DataSource = Nothing
                    DtDest.Enabled = False
                End If
            Else
                DtDest.DataSource = Nothing
                DtDest.Enabled = False
            End If
            If ds IsNot Nothing Then ds.Dispose()
        Catch ex As Exception
            ' En caso de error desactivar el combo y el botón de importación
            DtDest.DataSource = Nothing
            DtDest.Enabled = False
            btnImportacion.Enabled = False
        End Try
        ' botón de importación sólo para ingresos y tipo 1
        If DtClase.Text = "Ingreso" AndAlso DtTipo.SelectedValue IsNot Nothing AndAlso DtTipo.SelectedValue.ToString() = "1" Then
            btnImportacion.Enabled = True
        Else
            btnImportacion.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected line by warehouse, class, voucher and the sequence shown in the list's
    ''' first column, fills RegInventarioItem and opens it modally.
    ''' </summary>
    Private Sub Editar()
        ' Also reached by double-click, so a disabled edit button blocks editing from the list
        ' too.
        If Not CmdEditar.Enabled Then Exit Sub
        If LstDetalle.SelectedItems.Count = 0 Then
            MsgBox("Seleccione un item para modificar", vbCritical, "Prirorio Negocios") : Exit Sub
        Else
            Dim Ds3 As New DataSet
            Dim bdtx As String = "SELECT Id_almacen, Id_articulo, Cantidad, CostoCompra, Total FROM tbl_inventad WHERE id_almacen=" & DtAlm.SelectedValue & " AND clasemov='" & DtClase.Text.Replace("'", "''") & "' and voucher=" & VoucherActual() & " AND secuencia=" & LstDetalle.SelectedItems.Item(0).Text & ""
            Ds3 = BDTools.CargaDS(bdtx)
            ' When no row matches, the dialog fields are not set here before it opens.
            If Ds3.Tables(0).Rows.Count > 0 Then
                RegInventarioItem.TxtCodigo.Text = Ds3.Tables(0).Rows(0).Item("id_articulo").ToString
                RegInventarioItem.TxtCantidad.Text = Ds3.Tables(0).Rows(0).Item("Cantidad").ToString
                RegInventarioItem.TxtCosto.Text = Ds3.Tables(0).Rows(0).Item("CostoCompra").ToString
                RegInventarioItem.LblTotal.Text = Ds3.Tables(0).Rows(0).Item("Total").ToString
            End If
            Ds3.Dispose()
            ' Cost can be edited only for movement types 1, 2 and 30. The other types keep the
            ' stored cost.
            If DtTipo.SelectedValue = 1 Or DtTipo.SelectedValue = 2 Or DtTipo.SelectedValue = 30 Then
                RegInventarioItem.TxtCosto.Enabled = True
            Else
                RegInventarioItem.TxtCosto.Enabled = False
            End If
            RegInventarioItem.ShowDialog()
        End If
    End Sub
    Private Sub CmdNuevo_Click(sender As Object, e As EventArgs) Handles CmdNuevo.Click
        NuevoItem()
    End Sub
    ''' <summary>
    ''' The column order is fixed: index 0 is the sequence (Item), 1 the article id and 6 the line
    ''' total. Editar, EliminarItem, Guardar and SumatoriaVale read these indexes.
    ''' </summary>
    Public Sub CargarDetalle()
        ModListview.ListViewLS(LstDetalle, "select Secuencia Item,Id_articulo,Descripcion,Umedida,Cantidad, Costo,Total,''X from vw_inventad where id_almacen=" & DtAlm.SelectedValue & " and Voucher=" & VoucherActual() & " and Clasemov='" & DtClase.Text.Replace("'", "''") & "' order by secuencia", False, "", 0, -1)

        ' The format always gives at least two integer digits: 5 shows as "05.00" and 1234.5 as
        ' "1,234.50".
        LblSub.Text = Format(SumatoriaVale(), "###,#00.00")
    End Sub
    ''' <summary>
    ''' Blank or non-numeric text yields 0, so queries then target voucher 0 instead of failing.
    ''' </summary>
    Private Function VoucherActual() As Integer
        Dim n As Integer
        Integer.TryParse(TxtDato2.Text.Trim(), n)
        Return n
    End Function
    ''' <summary>
    ''' Adds the Total column (subitem 6) of every list row, converting its text to Double. For
    ''' example, lines of 10.5 and 4.5 give 15. Non-numeric text throws.
    ''' </summary>
    Private Function SumatoriaVale() As Double
        Dim Sumat As Double = 0
        For Each iLvw As ListViewItem In LstDetalle.Items
            Sumat = Sumat + iLvw.SubItems(6).Text
        Next
        Return Sumat
    End Function


    Private Sub NuevoItem()
        ' Numbering only happens on a form opened with Tag "Nuevo", once per warehouse and
        ' voucher. Documents loaded through CargaDocumento keep their voucher.
        If Me.Tag = "Nuevo" AndAlso DtAlm.SelectedValue & "/" & VoucherActual() <> voucherReservado Then
            Dim Ds3 As New DataSet
            ' Entradas comes back as column 0 and Salidas as column 1, which the two branches
            ' below rely on.
            Ds3 = BDTools.CargaDS("select Entradas,Salidas from tbl_almacenes where id=" & DtAlm.SelectedValue & "")
            If Ds3.Tables(0).Rows.Count > 0 Then
                ' cuando el combo clase es salida debe usar la secuencia de salida
                If DtClase.Text = "Salida" Then
                    ' With Salidas at 41 the voucher becomes 42, and the counter is then set to
                    ' 42, so the next new document gets 43.
                    TxtDato2.Text = CDbl(Ds3.Tables(0).Rows(0).Item(1).ToString) + 1

                    ' Writing the counter right away reserves the number before any line of the
                    ' document is stored.
                    BDTools.UpdateRegistrosS("update tbl_almacenes set salidas=" & CDbl(TxtDato2.Text) & " where id=" & DtAlm.SelectedValue & "")
                Else
                    ' ahora la secuencia que debe usar es la de ingresos
                    TxtDato2.Text = CDbl(Ds3.Tables(0).Rows(0).Item(0).ToString) + 1
                    ' Read back from TxtDato2, so it is the same number just shown. This replaces
                    ' the proposal from DtClase_SelectedIndexChanged with the counter's value at
                    ' this moment.
                    BDTools.UpdateRegistrosS("update tbl_almacenes set Entradas=" & CDbl(TxtDato2.Text) & " where id=" & DtAlm.SelectedValue & "")
                End If
                ' Recorded after TxtDato2 holds the new number, so the key matches what
                ' VoucherActual now returns.
                voucherReservado = DtAlm.SelectedValue & "/" & VoucherActual()
            End If
            Ds3.Dispose()
        End If
        CargarDetalle()


        RegInventarioItem.ShowDialog()
    End Sub

    ''' <summary>
    ''' Print stays enabled whatever Opcion is. Only new, edit and save follow it.
    ''' </summary>
    Private Sub Bloqueos(Opcion As Boolean)
        CmdNuevo.Enabled = Opcion
        CmdEditar.Enabled = Opcion
        CmdGuardar.Enabled = Opcion
        CmdPrint.Enabled = True
    End Sub

    Private Sub CmdGuardar_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        Guardar()
    End Sub
    ''' <summary>
    ''' Only updates the existing header row. If no header matches the key, the UPDATE changes
    ''' nothing. Lines are stored by the item dialog, not here.
    ''' </summary>
    Private Sub Guardar()
        If Not CmdGuardar.Enabled Then Exit Sub
        ' Sin almacén destino se guarda 0
        Dim DestVal As Integer = 0
        ' Tests the text rather than SelectedValue. An empty destination is saved as 0, which
        ' CargaDocumento reads as "no destination".
        If DtDest.Text.Trim().Length > 0 Then DestVal = CInt(DtDest.SelectedValue)
        ' The date is written as yyyy-MM-dd HH:mm:ss. References and comments are uppercased and
        ' single quotes doubled before embedding.
        Dim Bdtx As String = "update tbl_inventah set fechahora='" & Format(TxtDesde.Value, "yyyy-MM-dd HH:mm:ss") _
            & "', referencia1='" & TxtRef1.Text.ToUpper.Replace("'", "''") & "', referencia2='" & TxtRef2.Text.ToUpper.Replace("'", "''") _
            & "', referencia3='" & TxtRef3.Text.ToUpper.Replace("'", "''") _
            & "', almdestino=" & DestVal & ", estado=" & 1 & ", id_tipmov=" & DtTipo.SelectedValue _
            & ", usuario='" & BDTools._usuarioLogueado.Replace("'", "''") _
            & "', comentarios='" & TxtComent.Text.ToUpper.Replace("'", "''") & "' where id_almacen=" & DtAlm.SelectedValue _
            & " and clasemov='" & DtClase.Text.Replace("'", "''") & "' and voucher=" & VoucherActual() & ""

        BDTools.UpdateRegistrosS(Bdtx)

        ' For types 1 and 2, sp_valorizaItem runs once per list row with that row's article id. An
        ' article on several lines is revalued several times.
        If DtTipo.SelectedValue = 1 Or DtTipo.SelectedValue = 2 Then
            For Each xItem As ListViewItem In LstDetalle.Items
                '=================ACTUALIZAR EL ULTIMO PRECIO DE COMPRA EN EL MAESTRO DE ARTICULOS=========================
                BDTools.UpdateRegistrosS("Call sp_valorizaItem('" & xItem.SubItems.Item(1).Text & "')")
                '=================ACTUALIZAR EL ULTIMO PRECIO DE COMPRA EN EL MAESTRO DE ARTICULOS=========================
            Next
        End If
        ' Unlocks new, edit and save after saving.
        Bloqueos(True)
    End Sub

    ''' <summary>
    ''' Opens an existing voucher. Warehouse, class and voucher are locked, and the buttons are
    ''' locked when the movement type is reserved.
    ''' </summary>
    Public Sub CargaDocumento(ByVal Almacen As Integer, ByVal Clase As String, ByVal Voucher As Integer)
        Dim DsSep As New DataSet

        Conexion.Cargar_Combo(DtAlm, "Select id, Descripcion from tbl_almacenes where estado=1")
        Conexion.Cargar_Combo(DtClase, "Select id, Descripcion from tbl_clases")
        DsSep = BDTools.CargaDS("select * from tbl_inventah where id_almacen=" & Almacen & " and clasemov='" & Clase.Replace("'", "''") & "' and voucher=" & Voucher & "")
        ' Only an exact single match fills the form. Otherwise the combos are loaded but fields
        ' stay as they were, and the detail is still loaded with whatever TxtDato2 holds.
        If DsSep.Tables(0).Rows.Count = 1 Then
            DtAlm.SelectedValue = DsSep.Tables(0).Rows(0).Item("id_Almacen").ToString
            DtAlm.Enabled = False
            DtClase.Text = DsSep.Tables(0).Rows(0).Item("Clasemov").ToString
            DtClase.Enabled = False
            ' The type combo must be filled for this class before id_tipmov can be selected.
            ' Unlike DtClase_SelectedIndexChanged, this list does not exclude reserved or guia
            ' types.
            Conexion.Cargar_Combo(DtTipo, "Select id, Descripcion from tbl_tipmov where estado=1 and clase='" & DtClase.Text.Replace("'", "''") & "'")
            DtTipo.SelectedValue = DsSep.Tables(0).Rows(0).Item("id_tipmov").ToString
            TxtDato2.Text = DsSep.Tables(0).Rows(0).Item("Voucher").ToString
            TxtDato2.Enabled = False
            TxtDesde.Value = Format(CDate(DsSep.Tables(0).Rows(0).Item("FechaHora").ToString), "dd/MM/yyyy HH:mm:ss")
            ' A stored 0 means no destination, so the combo selection is left alone.
            If CDbl(DsSep.Tables(0).Rows(0).Item("AlmDestino").ToString) > 0 Then
                DtDest.SelectedValue = DsSep.Tables(0).Rows(0).Item("AlmDestino").ToString
            End If
            TxtRef1.Text = DsSep.Tables(0).Rows(0).Item("Referencia1").ToString
            TxtRef2.Text = DsSep.Tables(0).Rows(0).Item("Referencia2").ToString
            TxtRef3.Text = DsSep.Tables(0).Rows(0).Item("Referencia3").ToString
            TxtComent.Text = DsSep.Tables(0).Rows(0).Item("Comentarios").ToString
            ' Documents whose movement type has reservado=1 open with new, edit and save disabled.
            If Not (Conexion.VerificarRegistro("Select id, Descripcion from tbl_tipmov where  id=" & DtTipo.SelectedValue & "  and clase='" & DtClase.Text.Replace("'", "''") & "' and reservado=1")) Then
                Bloqueos(True)
            Else
                Bloqueos(False)
            End If
        End If
        CargarDetalle()
        DsSep.Dispose()
    End Sub

    Private Sub grgrid_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs)
        ' Takes the voucher from cell 0 and the sequence from cell 3 of the deleted grid row.
        BDTools.UpdateRegistrosC("DELETE FROM tbl_cuentasxcobrard WHERE  voucher=" & e.Row.Cells(0).Value & " AND sec=" & e.Row.Cells(3).Value & " ;")
    End Sub

    Private Sub CmdEditar_Click(sender As Object, e As EventArgs) Handles CmdEditar.Click
        Editar()
    End Sub

    ''' <summary>
    ''' After confirmation, deletes the selected line from tbl_inventad and removes it from the
    ''' list. The subtotal label is not recomputed here.
    ''' </summary>
    Private Sub EliminarItem()
        If LstDetalle.SelectedItems.Count = 0 Then
            MsgBox("Seleccione un item para eliminar", vbCritical, "Prirorio Negocios") : Exit Sub
        Else
            Dim ok As String

            ok = MsgBox("Desea eliminar el item de todas maneras?", vbYesNo, "Prirorio Negocios")

            ' MsgBox returns 6 for Yes. The String result is converted back to a number for this
            ' comparison.
            If ok = 6 Then
                Dim bdtx As String = "delete from tbl_inventad where id_almacen=" & DtAlm.SelectedValue & " and clasemov='" & DtClase.Text.Replace("'", "''") & "' and Voucher=" & VoucherActual() & " and secuencia=" & LstDetalle.SelectedItems.Item(0).Text & ""
                BDTools.UpdateRegistrosC(bdtx)
                LstDetalle.SelectedItems.Item(0).Remove()
            End If
        End If
    End Sub

    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As Windows.Forms.MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        Editar()
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As EventArgs) Handles CmdPrint.Click
        PDF()
    End Sub

    Private Sub PDF()
        Try
            ' The voucher is passed as the raw TxtDato2 text, not through VoucherActual.
            Dim archivoPdf As String = PDFInvocador.PdfVale(DtAlm.SelectedValue, TxtDato2.Text, DtClase.Text)
            Dim titulo As String = DtClase.Text & " en Alm. " & DtAlm.SelectedValue & "  Nro. " & TxtDato2.Text
            ' Shows the file in a viewer docked to the same DockPanel. Any failure along the way
            ' is reported as a message box.
            FormReportPDFViewer.MostrarPDF(archivoPdf, titulo, Me.DockPanel)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the printer for document type 'PD' on this terminal and machine name. Only when
    ''' exactly one row matches is the printer name stored in Eprint.Impresora.
    ''' </summary>
    Private Sub Imprimir()
        Dim Ds As New DataSet
        Dim NoImpresora As Integer = 0
        Ds = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='PD' and serie=" & Conexion.Lblterminal & " and terminal='" & My.Computer.Name & "'")
        If Ds.Tables(0).Rows.Count = 1 Then
            Eprint.Impresora = Ds.Tables(0).Rows(0).Item(0).ToString
            If Eprint.Impresora.Trim.Length > 0 Then

            End If
        End If
        Ds.Dispose()
    End Sub

    Private Sub RegInventario_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The form is disposed on close, so it is not reused after closing.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts: Insert adds a line only while CmdNuevo is enabled, Ctrl+G saves, Ctrl+P
    ''' runs the printer lookup, and Delete removes the selected line.
    ''' </summary>
    Private Sub RegInventario_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Insert And (CmdNuevo.Enabled) Then
            NuevoItem()
        End If
        If e.KeyData = (Keys.Control Or Keys.G) Then
            Guardar()
        End If
        If e.KeyData = (Keys.Control Or Keys.P) Then
            Imprimir()
        End If

        ' This Delete path does not check CmdNuevo.Enabled or the class, unlike
        ' LstDetalle_KeyDown.
        If e.KeyCode = Keys.Delete Then
            EliminarItem()
        End If
    End Sub

    Private Sub RegInventario_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ToolStrip.BackColor = Main.DockPanel.BackColor

        If Me.Tag = "Nuevo" Then
            ' Buttons start locked. Class selection and TxtDato2_TextChanged are what enable
            ' CmdNuevo later.
            Bloqueos(False)

            ' Classes load before warehouses, so selection events raised while loading classes
            ' exit at the DtAlm check in DtClase_SelectedIndexChanged.
            Conexion.Cargar_Combo(DtClase, "Select id, Descripcion from tbl_clases")
            Conexion.Cargar_Combo(DtAlm, "select id,descripcion from tbl_almacenes where estado=1")
            DtClase.Text = "Ingreso"
            TxtDato2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Writes the voucher typed or shown in TxtDato2 into the class counter and records it as
    ''' reserved, so a following NuevoItem for the same pair does not advance it again.
    ''' </summary>
    Private Sub DtClase_LostFocus(sender As Object, e As EventArgs) Handles DtClase.LostFocus
        '=================ACTUALIZADO EL VOUCHER INTERNO DE LA CLASE=========================
        If TxtDato2.Text.Trim.Length = 0 Then Exit Sub
        ' Blank or zero vouchers leave the counters untouched. Non-numeric text throws in CInt.
        If CInt(TxtDato2.Text) = 0 Then Exit Sub
        If DtClase.Text = "Salida" Then
            BDTools.UpdateRegistrosS("update  tbl_almacenes  set Salidas=" & CInt(TxtDato2.Text) & " where id=" & DtAlm.SelectedValue & "")
        Else
            BDTools.UpdateRegistrosS("update  tbl_almacenes  set Entradas=" & CInt(TxtDato2.Text) & " where id=" & DtAlm.SelectedValue & "")
        End If
        voucherReservado = DtAlm.SelectedValue & "/" & CInt(TxtDato2.Text)
        '=================ACTUALIZAR EL VOUCHER INTERNO DE LA CLASE=========================
    End Sub

    ''' <summary>
    ''' For "Salida", manual output is blocked and the type list is emptied. For any other class,
    ''' the unreserved, non-guia types are loaded and the next voucher is proposed.
    ''' </summary>
    Private Sub DtClase_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DtClase.SelectedIndexChanged
        If DtAlm.SelectedValue Is Nothing Then Exit Sub
        If DtClase.Text = "Salida" Then
            DtTipo.DataSource = Nothing
            DtTipo.Items.Clear()
            ' Clearing the voucher also raises TxtDato2_TextChanged, which disables CmdNuevo.
            TxtDato2.Text = ""
            CmdNuevo.Enabled = False
            CmdGuardar.Enabled = False
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Las salidas manuales están deshabilitadas (ciclo cerrado). El stock solo sale por VENTA o por TRANSFORMACIÓN en producción.", MessageBoxEffects.MessageType.Warning)
        Else
            Conexion.Cargar_Combo(DtTipo, "select id,descripcion from  tbl_tipmov where estado=1 and reservado=0 and guia=0 and clase='" & DtClase.Text.Replace("'", "''") & "'")
            CmdNuevo.Enabled = True
            ' Sincronizar Entradas con el MAX voucher real de la tabla
            BDTools.UpdateRegistrosS(String.Format("UPDATE tbl_almacenes SET Entradas=IFNULL((SELECT MAX(Voucher) FROM tbl_inventah WHERE id_almacen={0} AND ClaseMov='Ingreso'),0) where id={1};", DtAlm.SelectedValue, DtAlm.SelectedValue))
            ' This is only a proposal. Nothing is reserved until NuevoItem or DtClase_LostFocus
            ' writes the counter.
            TxtDato2.Text = Conexion.BuscarDato("select Entradas +1 from tbl_almacenes where id=" & DtAlm.SelectedValue & "", 0)
        End If
    End Sub

    ''' <summary>
    ''' A blank or zero voucher disables new lines. Non-numeric text throws in CInt.
    ''' </summary>
    Private Sub TxtDato2_TextChanged(sender As Object, e As EventArgs) Handles TxtDato2.TextChanged
        If TxtDato2.Text.Trim.Length = 0 Then
            CmdNuevo.Enabled = False : Exit Sub
        End If
        If CInt(TxtDato2.Text) = 0 Then
            CmdNuevo.Enabled = False
        Else
            CmdNuevo.Enabled = True
        End If
    End Sub

    Private Sub LstDetalle_KeyDown(sender As Object, e As KeyEventArgs) Handles LstDetalle.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' Deleting from the list requires CmdNuevo to be enabled, so locked or reserved
            ' documents keep their lines.
            If Not CmdNuevo.Enabled Then Exit Sub
            If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
            If DtClase.Text = "Ingreso" Then
                Dim DsR As New DataSet
                ' For Ingreso lines, sp_anulavale checks the removal first. Any rows it returns
                ' mean stock would go negative.
                Dim bdtx As String = "CALL sp_anulavale(" & DtAlm.SelectedValue & ", '" & DtClase.Text.Replace("'", "''") & "', " & VoucherActual() & "," & LstDetalle.SelectedItems.Item(0).Text & ")"
                DsR = BDTools.CargaDS(bdtx)
                If DsR.Tables(0).Rows.Count > 0 Then
                    MsgBox("No se puede anular el registro de inventario porque genera negativos en el stock")
                    ' The rejected check is exported to a uniquely named xlsx under Ruta, and the
                    ' line is kept.
                    Dim structureFile As String = IO.Path.Combine(Ruta, "anulacion_" & Guid.NewGuid().ToString() & ".xlsx")
                    ExportarXML.ExportarDataSet(bdtx, structureFile, True)
                    Exit Sub
                End If
                DsR.Dispose()
            End If
            ' Reached for non-Ingreso classes directly, or for Ingreso once the stock check
            ' returned no rows.
            Dim bdtxx As String = "DELETE FROM TBL_INVENTAD where id_almacen=" & DtAlm.SelectedValue & " and clasemov='" & DtClase.Text.Replace("'", "''") & "' and voucher=" & VoucherActual() & " and secuencia=" & LstDetalle.SelectedItems.Item(0).Text & ""
            BDTools.UpdateRegistrosC(bdtxx)
            LstDetalle.SelectedItems.Item(0).Remove()
        End If
    End Sub

    Private Sub btnImportacion_Click(sender As Object, e As EventArgs) Handles btnImportacion.Click
        ' VouDestino on the header links this voucher to an import document. 0 means none exists
        ' yet.
        If DtClase.Text = "Ingreso" And DtTipo.SelectedValue = 1 Then
            ' Pedir que se cree el encabezado del documento de importación
            Dim idImport As Integer = CInt(Conexion.BuscarDato("select ifnull((select VouDestino from tbl_inventah where id_almacen=" & DtAlm.SelectedValue & " and clasemov='" & DtClase.Text.Replace("'", "''") & "' and voucher=" & VoucherActual() & "),0)", 0))
            If idImport = 0 Then
                ' crear encabezado y detalles del documento import
                Dim idTemp As Integer = CInt(Conexion.BuscarDato("CALL sp_impoLista('" & DtAlm.SelectedValue & "', 'Ingreso', '" & VoucherActual() & "')", 0))
                idImport = idTemp
            End If
            ' Abrir el form de importaciones
            Importaciones.Carga(idImport)
            Importaciones.Show(Me.DockPanel, DockState.Document)
        End If
    End Sub

    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged

    End Sub
End Class
