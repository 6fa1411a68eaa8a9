''' <summary>
''' Runs a SQL query, saves its first result table as a spreadsheet at the given path, optionally
''' opens it, and shows any failure in a message box instead of raising it.
''' </summary>
Module ExportarXML

    Public Sub ExportarDataSet(ByVal mySQL As String, ByRef Ruta As String, Optional Open As Boolean = True)
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim myDS = BDTools.CargaDS(mySQL)
            If myDS Is Nothing OrElse myDS.Tables.Count = 0 Then
                Throw New InvalidOperationException("La consulta no devolvió resultados para exportar.")
            End If

            ' Ruta is ByRef, so the caller receives the path returned by the writer. Only the
            ' first table is written, to a sheet named "Datos".
            Ruta = XlsxWriter.GuardarTablaXlsx(Ruta, myDS.Tables(0), "Datos")
            If Open Then ExcelXmlExporter.OpenWithSpreadsheetApp(Ruta)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on success and on error, so the wait cursor never stays on.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

End Module
