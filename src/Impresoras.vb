''' <summary>
''' Lets each computer choose a printer for every attention type and stores that choice under the
''' computer's name. On load it sets the logged-in user's terminal for the current TipDoc. It then
''' builds a label and a drop-down for each tbl_atencion row inside GpoCom, and tags each control
''' with that row's id. Saving walks GpoCom and upserts the tag and selected printer of every CbAt
''' combo into tbl_atenciones.
''' </summary>
Public Class Impresoras
    Private Sub Impresoras_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Li As New DataSet
        Li = CargaDS("select id_terminal,correlativo,id_almacen,t.direccion, listprecios from ((tbl_usuarios u inner join tbl_usuterminal s on u.id=s.id_usuario )inner join tbl_terminales t on t.id=s.id_terminal and t.tipdoc=s.tipdoc) where u.id='" & _usuarioLogueado & "' and s.tipdoc='" & TipDoc & "'")
        ' A terminal is applied only when exactly one row matches; with zero or several rows,
        ' Lblterminal and LblNro keep their previous values.
        If Li.Tables(0).Rows.Count = 1 Then
            Lblterminal = CInt(Li.Tables(0).Rows(0).Item(0).ToString)
            My.Forms.DocumentoEmis.LblNro.Text = CStr(Lblterminal)
        End If
        Li.Dispose()

        CargaAtenciones()
    End Sub
    Private Sub CargaAtenciones()
        Dim CAt As New DataSet
        CAt = CargaDS("select * from tbl_atencion order by id")
        If CAt.Tables(0).Rows.Count > 0 Then
            ' Labels start 2 pixels below their combos so the texts line up, and both move down 25
            ' per row, so row 2 puts its label at 72 and its combo at 70.
            Dim T As Integer = 22
            Dim X As Integer = 20
            For i = 0 To CAt.Tables(0).Rows.Count - 1
                Dim L As New Label
                L.Name = "LblAtencion" & i
                L.TabIndex = i
                L.Location = New Point(16, T)
                L.Size = New Size(170, 17)
                ' The first column, the attention id, goes into Tag on both controls, and saving
                ' reads it back from the combo.
                L.Tag = CAt.Tables(0).Rows(i).Item(0)
                L.Text = CAt.Tables(0).Rows(i).Item(1).ToString
                GpoCom.Controls.Add(L)
                T = T + 25

                Dim C As New ComboBox
                C.Name = "CbAt" & i
                C.TabIndex = i
                C.Location = New Point(190, X)
                C.Size = New Size(225, 17)
                C.Tag = CAt.Tables(0).Rows(i).Item(0)
                C.DropDownStyle = ComboBoxStyle.DropDownList
                GpoCom.Controls.Add(C)
                ' Items are loaded before Text is set, because a DropDownList combo can only show
                ' a value that is one of its items.
                PrintersCarga(C)
                C.Text = BuscarDato("Select Impresora from tbl_atenciones where id_Atencion=" & CAt.Tables(0).Rows(i).Item(0) & " AND pc='" & My.Computer.Name & "'", 0)

                X = X + 25


            Next
        End If
        CAt.Dispose()
    End Sub
    Private Sub PrintersCarga(ByVal sender As Object)
        ' The leading blank entry lets a row have no printer; saving that row stores an empty
        ' Impresora.
        sender.Items.Add("")
        For I = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            sender.Items.Add(System.Drawing.Printing.PrinterSettings.InstalledPrinters(I).ToString)
        Next
    End Sub
    Private Sub Impresoras_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    Private Sub CmdGuardar_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        CmdGuardar.Enabled = False
        For Each c As Control In GpoCom.Controls
            ' The prefix test skips the LblAtencion labels, so each attention gets one upsert
            ' keyed by id and computer name.
            If Strings.Left(c.Name, 4) = "CbAt" Then
                UpdateRegistrosS("INSERT INTO tbl_atenciones (id_Atencion, pc,Impresora) VALUES (" & c.Tag & ", '" & My.Computer.Name & "','" & c.Text.Replace("\", "\\").Replace("'", "''") & "')   ON DUPLICATE KEY UPDATE Impresora='" & c.Text.Replace("\", "\\").Replace("'", "''") & "';")
            End If
        Next
        CmdGuardar.Enabled = True
        Me.Close()
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub
End Class
