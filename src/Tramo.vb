''' <summary>
''' Tramo holds one transport leg's carrier, vehicle, driver, route and pickup data as public fields
''' with defaults, plus two helpers that turn them into display text. ItemResp, ItemVeh and
''' ItemChofer each carry a lookup row whose ToString returns Texto, so a control that lists objects
''' by ToString shows Texto.
''' </summary>
Public Class Tramo
    Public Orden As Integer = 1
    ''' <summary>
    ''' Defaults to "02", so a new leg reads as private until it is set otherwise.
    ''' </summary>
    Public Modalidad As String = "02"
    Public IdTranspEmp As Integer = 0
    Public RucTransp As String = ""
    Public RazonTransp As String = ""
    Public IdCamion As Integer = 0
    Public Placa As String = ""
    Public IdChofer As Integer = 0
    Public ChoferNombre As String = ""
    Public ChoferDoc As String = ""
    Public ChoferLicencia As String = ""
    Public PuntoPartida As String = ""
    Public PuntoLlegada As String = ""
    Public FechaTraslado As Date = Date.Today
    Public RecogeNombre As String = ""
    Public RecogeDoc As String = ""
    Public RecogeTelefono As String = ""

    Public Function ModalidadTexto() As String
        ' Only the exact "01" gives the public label; any other value, including "" or "1", gives
        ' "Privado (02)".
        Return If(Modalidad = "01", "Público (01)", "Privado (02)")
    End Function

    Public Function ResponsableTexto() As String
        ' Trim only tests for blankness; a non-blank name is returned untrimmed, so "  X " keeps
        ' its spaces.
        If RazonTransp.Trim.Length > 0 Then Return RazonTransp
        ' This fallback applies only when there is no carrier name; a blank name under any other
        ' modality yields "(sin responsable)".
        If Modalidad = "02" Then Return "Vehículo propio"
        Return "(sin responsable)"
    End Function
End Class

Friend Class ItemResp
    Public Id As Integer
    Public Tipo As String = "P"
    Public Ruc As String = ""
    Public Razon As String = ""
    Public Texto As String = ""
    Public Overrides Function ToString() As String
        Return Texto
    End Function
End Class

Friend Class ItemVeh
    Public Id As Integer
    Public Placa As String = ""
    Public IdTranspEmp As Integer = 0
    Public Texto As String = ""
    Public Overrides Function ToString() As String
        Return Texto
    End Function
End Class

Friend Class ItemChofer
    Public Id As Integer
    Public Nombre As String = ""
    Public Doc As String = ""
    Public Licencia As String = ""
    Public Texto As String = ""
    Public Overrides Function ToString() As String
        Return Texto
    End Function
End Class
