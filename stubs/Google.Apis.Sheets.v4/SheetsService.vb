' Stand-in for Google.Apis.Sheets.v4.SheetsService (the Google Sheets web API client, a sign-in service
' that can't be reached here): a plain stand-in. It keeps the initializer it is given; its requests are
' not sent anywhere, and Execute returns an empty result (no rows, no sheets, no replies).
Imports System.Collections.Generic
Imports Google.Apis.Services
Imports Google.Apis.Sheets.v4.Data

Namespace Google.Apis.Sheets.v4

    Public Class SheetsService

        ' The OAuth scopes the callers ask the sign-in for.
        Public Class Scope
            Public Const Spreadsheets As String = "https://www.googleapis.com/auth/spreadsheets"
        End Class

        Private ReadOnly _initializer As BaseClientService.Initializer
        Private ReadOnly _spreadsheets As SpreadsheetsResource

        Public Sub New(initializer As BaseClientService.Initializer)
            _initializer = initializer
            _spreadsheets = New SpreadsheetsResource()
        End Sub

        Public ReadOnly Property Spreadsheets As SpreadsheetsResource
            Get
                Return _spreadsheets
            End Get
        End Property

    End Class

    Public Class SpreadsheetsResource

        Private ReadOnly _values As New ValuesResource()

        Public ReadOnly Property Values As ValuesResource
            Get
                Return _values
            End Get
        End Property

        Public Function [Get](spreadsheetId As String) As GetRequest
            Return New GetRequest(spreadsheetId)
        End Function

        Public Function BatchUpdate(body As BatchUpdateSpreadsheetRequest, spreadsheetId As String) As BatchUpdateRequest
            Return New BatchUpdateRequest(body, spreadsheetId)
        End Function

        Public Class GetRequest
            Private ReadOnly _spreadsheetId As String

            Public Sub New(spreadsheetId As String)
                _spreadsheetId = spreadsheetId
            End Sub

            ' Not sent: the spreadsheet comes back with no sheets.
            Public Function Execute() As Spreadsheet
                Return New Spreadsheet With {.Sheets = New List(Of Sheet)()}
            End Function
        End Class

        Public Class BatchUpdateRequest
            Private ReadOnly _body As BatchUpdateSpreadsheetRequest
            Private ReadOnly _spreadsheetId As String

            Public Sub New(body As BatchUpdateSpreadsheetRequest, spreadsheetId As String)
                _body = body
                _spreadsheetId = spreadsheetId
            End Sub

            ' Not sent: no reply comes back.
            Public Function Execute() As BatchUpdateSpreadsheetResponse
                Return New BatchUpdateSpreadsheetResponse()
            End Function
        End Class

        Public Class ValuesResource

            Public Function [Get](spreadsheetId As String, range As String) As GetRequest
                Return New GetRequest(spreadsheetId, range)
            End Function

            Public Class GetRequest
                Private ReadOnly _spreadsheetId As String
                Private ReadOnly _range As String

                Public Sub New(spreadsheetId As String, range As String)
                    _spreadsheetId = spreadsheetId
                    _range = range
                End Sub

                ' Not sent: the range comes back with no rows (Values is Nothing, as for an empty range).
                Public Function Execute() As ValueRange
                    Return New ValueRange()
                End Function
            End Class

        End Class

    End Class

End Namespace
