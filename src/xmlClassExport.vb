Imports System.IO
Imports System.IO.Compression

Public Class xmlClassExport

    ''' <summary>
    ''' Exporta un ListView a un archivo Excel
    ''' </summary>
    ''' <param name="listView">El ListView a exportar</param>
    ''' <returns>La ruta del archivo exportado</returns>
    Public Function ExportListView(ByVal listView As ListView) As String
        ' The single sheet is always named "Datos".
        Return XlsxWriter.GuardarXlsx(GenerateTempFilePath(), New List(Of XlsxHoja) From {XlsxHoja.DesdeListView(listView, "Datos")})
    End Function

    ''' <summary>
    ''' Exporta un DataTable a un archivo Excel
    ''' </summary>
    ''' <param name="dataTable">El DataTable a exportar</param>
    ''' <param name="sheetName">El nombre de la hoja de cálculo</param>
    ''' <returns>La ruta del archivo exportado</returns>
    Public Function ExportDataTable(ByVal dataTable As DataTable, Optional ByVal sheetName As String = "Datos") As String
        ' The file goes to the system temp folder, and the caller gets back its full path.
        Return XlsxWriter.GuardarXlsx(GenerateTempFilePath(), New List(Of XlsxHoja) From {XlsxHoja.DesdeDataTable(dataTable, sheetName)})
    End Function

    ''' <summary>
    ''' Exporta un DataSet a un archivo Excel
    ''' </summary>
    ''' <param name="dataSet">El DataSet a exportar</param>
    ''' <returns>La ruta del archivo exportado</returns>
    Public Function ExportDataSet(ByVal dataSet As DataSet) As String
        ' One sheet is made per table, in Tables order, and an empty DataSet gives an empty sheet
        ' list. Tables with no name fall back to "Datos".
        Dim hojas As New List(Of XlsxHoja)
        For Each tabla As DataTable In dataSet.Tables
            hojas.Add(XlsxHoja.DesdeDataTable(tabla, If(String.IsNullOrEmpty(tabla.TableName), "Datos", tabla.TableName)))
        Next
        Return XlsxWriter.GuardarXlsx(GenerateTempFilePath(), hojas)
    End Function

    ''' <summary>
    ''' Genera una ruta de archivo temporal para el archivo Excel
    ''' </summary>
    ''' <returns>La ruta del archivo temporal</returns>
    Private Function GenerateTempFilePath() As String
        ' Generar un nombre de archivo temporal único para el archivo Excel
        Dim tempFileName As String = $"Exportacion_{DateTime.Now:yyyyMMdd_HHmmss}_{Guid.NewGuid().ToString().Substring(0, 4)}.xlsx"

        ' Obtener la ruta del directorio temporal del sistema
        Dim tempFolderPath As String = Path.GetTempPath()

        ' Construir la ruta completa del archivo temporal para el archivo Excel
        Dim tempFilePath As String = Path.Combine(tempFolderPath, tempFileName)

        ' The name has a per-second timestamp plus 4 hex characters of a GUID. Two exports in the
        ' same second clash only when those 4 characters match, a 1 in 65,536 chance.
        Return tempFilePath
    End Function
End Class
