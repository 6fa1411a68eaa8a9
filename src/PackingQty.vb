Public Class PackingQty


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Validar que el campo de cantidad no esté vacío o no sea numérico
        If String.IsNullOrEmpty(TxtCantidad.Text) OrElse Not IsNumeric(TxtCantidad.Text) OrElse Not EsCantidadEntera(TxtCantidad.Text) Then
            MessageBox.Show("Debe ingresar una cantidad válida en formato numérico.", "Error de Validación", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim pcConfig As New PackingClass
        Dim nombreCarpeta As String
        Dim nombreArchivo As String

        ' Seleccionar directorio de destino
        nombreCarpeta = SeleccionarDirectorio()
        ' A cancelled folder dialog yields an empty path, so nothing is generated and the form
        ' stays open.
        If Not String.IsNullOrEmpty(nombreCarpeta) Then
            ' El nombre del archivo se genera basado en el Tag de LblText y un sello de tiempo
            pcConfig.CantidadPedir = CInt(TxtCantidad.Text)
            pcConfig.IdPacking = CStr(Me.Tag)

            ' Slashes and colons from the culture's date format are removed because Windows file
            ' names cannot contain them.
            nombreArchivo = "PDF_" & LblText.Tag & "_" & Now.ToString.Replace("/", "").ToString.Replace(":", "") & ".pdf"

            ' Generar el PDF en el directorio seleccionado
            If pcConfig.GenerarPdf(nombreCarpeta & "\" & nombreArchivo) Then
                MessageBox.Show("PDF generado correctamente.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Close()
            Else
                MessageBox.Show("Error al generar el PDF.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

    End Sub

    Private Function SeleccionarDirectorio() As String
        Using folderDialog As New FolderBrowserDialog()
        folderDialog.Description = "Selecciona un directorio para guardar el PDF"
        folderDialog.RootFolder = Environment.SpecialFolder.MyComputer
        folderDialog.ShowNewFolderButton = True

        ' Mostrar el diálogo y verificar si el usuario hizo clic en "Aceptar"
        Dim result As DialogResult = folderDialog.ShowDialog()

        ' Verificar si se seleccionó un directorio y devolver la ruta
        If result = DialogResult.OK AndAlso Not String.IsNullOrEmpty(folderDialog.SelectedPath) Then
            Return folderDialog.SelectedPath
        Else
            Return String.Empty
        End If
        End Using
    End Function

    Private Function EsCantidadEntera(texto As String) As Boolean
        Dim valor As Double = CDbl(texto)
        Return valor = Math.Floor(valor) AndAlso valor >= Integer.MinValue AndAlso valor <= Integer.MaxValue
    End Function

    ''' <summary>
    ''' Disposing lets the default instance be rebuilt on next use, so the quantity box starts again
    ''' at 0.00.
    ''' </summary>
    Private Sub PackingQty_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Liberando objetos
        Me.Dispose()
    End Sub

    Private Sub PackingQty_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
