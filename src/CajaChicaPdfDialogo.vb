' Shows a small modal chooser for one petty-cash record and sends the choice to one of four
' outputs: an ESC/POS ticket at 42 or 32 columns, an A4 PDF opened in a docked viewer, or a
' spreadsheet file opened in an external app. The chooser only records a code, and the output is
' produced after the dialog has been disposed, inside one try block that logs and reports
' failures. Ticket printing first looks up a printer configured for this machine and falls back to
' the standard print dialog, returning False when no printer name is obtained.
Imports System.Windows.Forms
Imports System.Drawing
Imports WeifenLuo.WinFormsUI.Docking

Friend Module CajaChicaPdfDialogo

    Public Function MostrarDialogoVisualizacion(ownerForm As Form, idCaja As Integer, dockPanel As DockPanel) As Boolean
        ' Ids of zero or below mean nothing is selected, so the user is told and no chooser opens.
        If idCaja <= 0 Then
            MessageBox.Show(ownerForm, "No hay caja chica seleccionada.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        ' Set only by the button handlers, so it stays empty if the dialog closes another way, and
        ' the Select below then matches nothing and the function returns False.
        Dim eleccion As String = ""

        Using dlg As New Form()
            dlg.Text = "Imprimir / Visualizar Caja Chica"
            dlg.Size = New Size(380, 340)
            dlg.FormBorderStyle = FormBorderStyle.FixedDialog
            dlg.StartPosition = FormStartPosition.CenterParent
            dlg.MaximizeBox = False
            dlg.MinimizeBox = False
            dlg.Font = New Font("Segoe UI", 9)

            Dim lbl As New Label With {
                .Text = "Seleccione el formato:",
                .Location = New Point(16, 12), .AutoSize = True
            }
            dlg.Controls.Add(lbl)

            ' Builds one full-width button whose click stores its code, sets OK and closes the
            ' dialog. The four calls place the buttons 60 pixels apart, which is the 52-pixel
            ' height plus an 8-pixel gap.
            Dim CrearBoton = Function(texto As String, cod As String, fondo As Color, top As Integer) As Button
                                 Dim btn As New Button With {
                                     .Text = texto,
                                     .Location = New Point(16, top), .Size = New Size(332, 52),
                                     .FlatStyle = FlatStyle.Flat,
                                     .BackColor = fondo, .ForeColor = Color.White,
                                     .TextAlign = ContentAlignment.MiddleLeft,
                                     .Font = New Font("Segoe UI Semibold", 10)
                                 }
                                 btn.FlatAppearance.BorderSize = 0
                                 AddHandler btn.Click, Sub()
                                                           eleccion = cod
                                                           dlg.DialogResult = DialogResult.OK
                                                           dlg.Close()
                                                       End Sub
                                 Return btn
                             End Function

            dlg.Controls.Add(CrearBoton("🧾  Imprimir Ticket 80 mm", "80", Color.FromArgb(33, 73, 117), 42))
            dlg.Controls.Add(CrearBoton("🧾  Imprimir Ticket 58 mm", "58", Color.FromArgb(38, 50, 56), 102))
            dlg.Controls.Add(CrearBoton("📄  PDF A4 (ver)", "A4", Color.FromArgb(96, 125, 139), 162))
            dlg.Controls.Add(CrearBoton("📊  Exportar a Excel", "XLS", Color.FromArgb(33, 115, 70), 222))

            ' Closing with the title-bar X gives Cancel, so nothing is generated.
            If dlg.ShowDialog(ownerForm) <> DialogResult.OK Then Return False
        End Using

        Try

            ' This runs after the Using block has ended, so any error here is shown over the owner
            ' form rather than over the chooser.
            Select Case eleccion
                Case "80"
                    ' The third argument is the ticket width in characters, 42 for 80 mm paper and
                    ' 32 for 58 mm.
                    Return ImprimirTicketCC(ownerForm, idCaja, 42)
                Case "58"
                    Return ImprimirTicketCC(ownerForm, idCaja, 32)
                Case "A4"
                    Dim path As String = PdfCajaChicaA4.PdfCajaChicaA4Gen(idCaja)
                    FormReportPDFViewer.MostrarPDF(path, "Caja Chica A4 — N° " & idCaja, dockPanel)
                    Return True
                Case "XLS"
                    Dim xls As String = ExcelCajaChicaA4.ExcelCajaChicaA4Gen(idCaja)
                    Call ExcelXmlExporter.OpenWithSpreadsheetApp(xls)
                    Return True
            End Select
        Catch ex As Exception
            EventLogHelper.LogError("CajaChicaPdfDialogo: error al generar/imprimir", ex, idCaja.ToString)
            MessageBox.Show(ownerForm, "No se pudo generar/imprimir: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return False
    End Function


    Private Function ImprimirTicketCC(ownerForm As Form, idCaja As Integer, columnas As Integer) As Boolean
        Dim impresoraNombre As String = ResolverImpresoraCC(ownerForm)
        If String.IsNullOrWhiteSpace(impresoraNombre) Then Return False

        ' Ticket errors are logged and reported here and turned into False, so they never reach
        ' the caller's catch block.
        Try
            Dim escpos As New EscPosCajaChica(impresoraNombre, columnas)
            escpos.ImprimirLiquidacion(idCaja, 1)
            MessageBox.Show(ownerForm, "Ticket enviado a " & impresoraNombre & ".", "Caja chica",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        Catch ex As Exception
            EventLogHelper.LogError("CajaChicaPdfDialogo: imprimir ESC/POS", ex, idCaja.ToString)
            MessageBox.Show(ownerForm, "No se pudo imprimir el ticket: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function


    Private Function ResolverImpresoraCC(ownerForm As Form) As String
        Try
            ' Backslashes and single quotes are doubled so the machine name can sit inside the
            ' quoted SQL literal.
            Dim terminal As String = My.Computer.Name.Replace("\", "\\").Replace("'", "''")
            ' Takes at most one row with a non-blank printer for this terminal where td is '03'.
            Dim prt As String = Conexion.BuscarDato("SELECT IMPRESORA FROM tbl_imprinters WHERE td='03' AND terminal='" & terminal & "' AND IFNULL(IMPRESORA,'')<>'' LIMIT 1", 0)
            ' A lookup error or a blank result is swallowed, and control falls through to asking
            ' the user.
            If Not String.IsNullOrWhiteSpace(prt) Then Return prt.Trim()
        Catch
        End Try

        Try
            ' The page-range, selection and current-page options are switched off because the
            ' whole ticket is always sent. Cancelling returns an empty name, which the caller
            ' treats as an abort.
            Using pd As New PrintDialog()
                pd.UseEXDialog = True
                pd.AllowSomePages = False
                pd.AllowSelection = False
                pd.AllowCurrentPage = False
                If pd.ShowDialog(ownerForm) <> DialogResult.OK Then Return ""
                Return pd.PrinterSettings.PrinterName
            End Using
        Catch
            Return ""
        End Try
    End Function

End Module
