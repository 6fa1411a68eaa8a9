''' <summary>
''' Edits price list headers stored in tbl_listapreciosh through a two-tab form. The search tab
''' fills LstDetalle from vw_listapreciosh through Buscar. Double-clicking a row calls Carga, which
''' shows that header on the edit tab and keeps its id in LblId. CmdSave_Click then inserts a new
''' header when LblId is blank or updates the loaded one otherwise, and it can copy detail rows from
''' the list chosen in cbolista.
''' </summary>
Public Class Precios
    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        ' A blank or whitespace-only description stops the save before any database call and shows
        ' a warning on the main form's message label.
        If TxtDescr.Text.Trim.Length = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "Debe ingresar un nombre para la lista.", MessageBoxEffects.MessageType.Warning)
            TxtDescr.Focus()
            Exit Sub
        End If


        ' A blank LblId means no list is loaded, so a header row is inserted; otherwise the row
        ' with that id is updated. Impuestos is written as 1 in both branches.
        If LblId.Text.Trim.Length = 0 Then
            BDTools.UpdateRegistrosC("insert into tbl_listapreciosh (Descripcion,id_Moneda, id_master,Impuestos,Desde,Hasta,Estado) values('" & TxtDescr.Text.ToUpper.Replace("\", "\\").Replace("'", "''") & "','" & dtMoneda.SelectedValue & "'," & IIf(ChkMaster.Checked, 1, 0) & ",1,'" & Format(TxtDesde.Value, "yyyy-MM-dd") & "','" & Format(TxtHasta.Value, "yyyy-MM-dd") & "'," & IIf(ChkEstado.Checked, 1, 0) & ")")

            ' LAST_INSERT_ID is read straight after the insert, so LblId holds the new id and a
            ' second save of the same form takes the update branch.
            LblId.Text = Conexion.BuscarDato("SELECT LAST_INSERT_ID() ", 0)
            If ChkCopy.Checked Then
                ' Copies every detail row of the cbolista list under the new id, with the last two
                ' columns set to 0.
                BDTools.UpdateRegistrosS("insert into tbl_listadepreciosdn select " & LblId.Text & ",id_articulo,valv,precio,igv,dscto,valvd,preciod,0,0 from tbl_listadepreciosdn where id=" & cbolista.SelectedValue & "")

            End If

        Else
            BDTools.UpdateRegistrosC("update tbl_listapreciosh set Descripcion='" & TxtDescr.Text.ToUpper.Replace("\", "\\").Replace("'", "''") & "',id_Moneda='" & dtMoneda.SelectedValue & "',id_master=" & IIf(ChkMaster.Checked, 1, 0) & ",Impuestos=1,Desde='" & Format(TxtDesde.Value, "yyyy-MM-dd") & "',Hasta='" & Format(TxtHasta.Value, "yyyy-MM-dd") & "',Estado=" & IIf(ChkEstado.Checked, 1, 0) & " where id=" & LblId.Text & "")

        End If

    End Sub

    Private Sub Precios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Conexion.Cargar_Combo(dtMoneda, "select id,descripcion from tbl_monedas order by id ")
        Conexion.Cargar_Combo(cbolista, "select id, Descripcion from tbl_listapreciosh WHERE ID>1 order by id ")


    End Sub
    Private Sub Carga(id As Integer)
        Dim dt As New DataSet
        dt = BDTools.CargaDS("select * from tbl_listapreciosh where id=" & id & "")
        Dim total As Integer = dt.Tables(0).Rows.Count
        If total > 0 Then
            LblId.Text = id
            ' List id 1 gets the master, state and copy boxes disabled, and state and copy
            ' unchecked; any other id re-enables them.
            If id = 1 Then
                ChkMaster.Enabled = False
                ChkCopy.Checked = False
                ChkEstado.Enabled = False
                ChkEstado.Checked = False
                ChkCopy.Enabled = False
                ChkCopy.Checked = False
            Else
                ChkMaster.Enabled = True
                ChkEstado.Enabled = True
                ChkCopy.Enabled = True
            End If
            ' Columns are read by position: 1 description, 2 currency, 3 master, 5 and 6 dates, 7
            ' state.
            TxtDescr.Text = dt.Tables(0).Rows(0)(1).ToString
            dtMoneda.Text = dt.Tables(0).Rows(0)(2)
            ChkMaster.Checked = dt.Tables(0).Rows(0)(3)
            ' The date goes through string, Date, a dd/MM/yyyy string and Date again, so the last
            ' parse depends on the current culture.
            TxtDesde.Value = CDate(Format(CDate(dt.Tables(0).Rows(0)(5).ToString), "dd/MM/yyyy"))
            TxtHasta.Value = CDate(Format(CDate(dt.Tables(0).Rows(0)(6).ToString), "dd/MM/yyyy"))
            ChkEstado.Checked = dt.Tables(0).Rows(0)(7)
        Else
            ' An id with no row keeps the current LblId, except id 0, which clears it so the next
            ' save inserts.
            If id = 0 Then LblId.Text = ""
        End If

        dt.Dispose()
        ' Returns to the edit tab with search disabled, the same state Tab_Click sets for tab 0.
        Tab.SelectedIndex = 0
        CmdSearch.Enabled = False


    End Sub

    Private Sub ChkCopy_CheckedChanged(sender As Object, e As EventArgs) Handles ChkCopy.CheckedChanged
        If ChkCopy.Checked Then
            ' Lists only headers with ESTADO=1, each shown as its description followed by its
            ' Desde and Hasta dates.
            Conexion.Cargar_Combo(cbolista, "select id,concat(Descripcion ,' DEL ' , cast(Desde as char(10)) ,' AL ' , cast(Hasta as char(10))) Descripcion from tbl_listapreciosh WHERE ESTADO=1 ")
            cbolista.Enabled = True
        Else
            cbolista.Enabled = False
            cbolista.DataSource = Nothing
        End If
    End Sub

    Public Sub Buscar()
        Dim condi As String = ""
        ' Backslashes and single quotes are doubled for the SQL literal. An empty search box lists
        ' every row ordered by id.
        If TxtSearch.Text.Trim.Length > 0 Then condi = condi & IIf(Len(condi.Trim) > 0, " AND", "") & "  Descripcion LIKE '%" & TxtSearch.Text.Replace("\", "\\").Replace("'", "''") & "%'"
        Dim Sel As String = ""
        If condi.Trim.Length = 0 Then
            Sel = "select * from vw_listapreciosh order by id"
        Else
            Sel = "select * from vw_listapreciosh where " & condi & " order by id"
        End If
        ModListview.ListViewLS(LstDetalle, Sel, False, "", 0, -1)

    End Sub

    Private Sub CmdSearch_Click(sender As Object, e As EventArgs) Handles CmdSearch.Click
        Me.Buscar()
    End Sub

    Private Sub Tab_Click(sender As Object, e As EventArgs) Handles Tab.Click
        If Tab.SelectedTab.TabIndex = 0 Then CmdSearch.Enabled = False
        If Tab.SelectedTab.TabIndex = 1 Then CmdSearch.Enabled = True
    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        Carga(LstDetalle.SelectedItems(0).Text)

    End Sub

    Private Sub Precios_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        MyBase.Dispose()
    End Sub
End Class
