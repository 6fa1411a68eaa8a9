' Stand-in for the Google.Apis.Sheets.v4.Data types (the Google Sheets web API's messages): plain data
' classes with the properties RalraLio reads and sets.
Imports System.Collections.Generic

Namespace Google.Apis.Sheets.v4.Data

    Public Class ValueRange
        Public Property Values As IList(Of IList(Of Object))
    End Class

    Public Class Spreadsheet
        Public Property Sheets As IList(Of Sheet)
    End Class

    Public Class Sheet
        Public Property Properties As SheetProperties
    End Class

    Public Class SheetProperties
        Public Property SheetId As Integer?
        Public Property Title As String
    End Class

    Public Class BatchUpdateSpreadsheetRequest
        Public Property Requests As IList(Of Request)
    End Class

    ''' <summary>
    ''' Has no members in this stub, unlike the library's response, which carries the spreadsheet ID
    ''' and one reply per request sent.
    ''' </summary>
    Public Class BatchUpdateSpreadsheetResponse
    End Class

    Public Class Request
        Public Property UpdateCells As UpdateCellsRequest
    End Class

    Public Class UpdateCellsRequest
        Public Property Range As GridRange
        Public Property Fields As Object
        Public Property Rows As IList(Of RowData)
    End Class

    Public Class GridRange
        Public Property SheetId As Integer?
        Public Property StartRowIndex As Integer?
        Public Property EndRowIndex As Integer?
        Public Property StartColumnIndex As Integer?
        Public Property EndColumnIndex As Integer?
    End Class

    Public Class RowData
        Public Property Values As IList(Of CellData)
    End Class

    Public Class CellData
        Public Property UserEnteredValue As ExtendedValue
    End Class

    Public Class ExtendedValue
        Public Property StringValue As String
    End Class

End Namespace
