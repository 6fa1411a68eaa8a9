' Looks up a discount coupon as its number is typed and shows the coupon's validity, status and
' discount factor. On load it also shows the customer code taken from the sale form.
Imports MySql.Data.MySqlClient

Public Class Cupon

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    Private Sub Cupon_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    Private Sub CmdAceptar_Click(sender As Object, e As EventArgs) Handles CmdAceptar.Click
    End Sub

    Private Sub TxtNumero_TextChanged(sender As Object, e As EventArgs) Handles TxtNumero.TextChanged
        ' si llega al largo = 9, buscar, validar y obtener descuento
        If TxtNumero.Text.Trim().Length = 9 Then
            Dim ds As New DataSet
            ' Builds the validity text from dd/mm/yyyy dates and marks the coupon Vencido only
            ' once today is past Hasta, so a coupon on its last day stays Pendiente.
            ds = BDTools.CargaDS("SELECT  id_cupon, concat('Desde el ',DATE_FORMAT(Desde,'%d/%m/%Y'),' hasta el ',DATE_FORMAT(Hasta,'%d/%m/%Y')) Vigencia, case when current_date>hasta then 'Vencido' else 'Pendiente' end Estado, Factor from tbl_cuponh where id_cupon='" & MySqlHelper.EscapeString(TxtNumero.Text.Trim()) & "' ")

            ' With no match or more than one, the labels are cleared.
            If ds.Tables(0).Rows.Count = 1 Then
                LblVigencia.Text = ds.Tables(0).Rows(0)(1).ToString()
                LblEstado.Text = ds.Tables(0).Rows(0)(2).ToString()
                ' Factor is shown as stored, without formatting.
                LblDscto.Text = ds.Tables(0).Rows(0)(3).ToString()
            Else
                LblVigencia.Text = ""
                LblEstado.Text = ""
                LblDscto.Text = ""
            End If
            ds.Dispose()
        End If
    End Sub

    Private Sub Cupon_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Copies DocumentoEmis.TxtRuc into the code label when the form opens.
        LblCodigo.Text = DocumentoEmis.TxtRuc.Text
    End Sub
End Class
