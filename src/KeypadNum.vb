''' <summary>
''' Numeric keypad form that builds a value in TxtDato and hands it on when OK is pressed. Digit
''' buttons append their own caption, the separator button appends only once, and delete trims the
''' last character. OK either passes the value as a number to DocumentoEmis.AgregarItemEnter (when
''' esTactil is set and Tag is "Add") or copies the raw text into LastControl, then closes.
''' </summary>
Public Class KeypadNum

    Private Sub Cmd0_Click(sender As Object, e As EventArgs) Handles Cmd0.Click
        ' The late-bound sender.text appends whatever caption the clicked button carries, so each
        ' digit handler depends on its button's Text being that digit.
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmdpun_Click(sender As Object, e As EventArgs) Handles Cmdpun.Click
        ' A second separator press is ignored, e.g. "3.1" stays "3.1".
        If Not TxtDato.Text.Contains(CStr(sender.text)) Then TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmd1_Click(sender As Object, e As EventArgs) Handles Cmd1.Click
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmd2_Click(sender As Object, e As EventArgs) Handles Cmd2.Click
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmd3_Click(sender As Object, e As EventArgs) Handles Cmd3.Click
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmd4_Click(sender As Object, e As EventArgs) Handles Cmd4.Click
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmd5_Click(sender As Object, e As EventArgs) Handles Cmd5.Click
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmd6_Click(sender As Object, e As EventArgs) Handles Cmd6.Click
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmd7_Click(sender As Object, e As EventArgs) Handles Cmd7.Click
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmd8_Click(sender As Object, e As EventArgs) Handles Cmd8.Click
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmd9_Click(sender As Object, e As EventArgs) Handles Cmd9.Click
        TxtDato.Text = TxtDato.Text & sender.text
    End Sub

    Private Sub Cmddel_Click(sender As Object, e As EventArgs) Handles Cmddel.Click
        ' On empty text Length - 1 is -1 and Substring throws; this swallows that, leaving the box
        ' empty.
        On Error Resume Next
        TxtDato.Text = TxtDato.Text.Substring(0, TxtDato.Text.Length - 1)
    End Sub

    Private Sub Cmdok_Click(sender As Object, e As EventArgs) Handles Cmdok.Click
        If esTactil = True And Me.Tag = "Add" Then
            ' Blank or all-space input shows a warning and keeps the keypad open.
            If TxtDato.Text.Trim.Length = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe ingresar un valor en la casilla.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            Else
                DocumentoEmis.AgregarItemEnter(CDbl(TxtDato.Text))
            End If
        Else
            LastControl.Text = TxtDato.Text
        End If
        Me.Close()
    End Sub


    Private Sub KeypadNum_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Dispose()
    End Sub
End Class
