Imports System.Drawing
Imports System.IO.Compression
Imports System.Windows.Forms

''' <summary>
''' Cell style with defaults of size 11, general horizontal alignment and bottom vertical alignment.
''' </summary>
Public Class XlsxEstilo
    Public Property Negrita As Boolean
    Public Property Tamano As Single = 11
    Public Property ColorTexto As Color?
    Public Property ColorFondo As Color?
    Public Property AlinH As XlsxAlinH = XlsxAlinH.General
    Public Property AlinV As XlsxAlinV = XlsxAlinV.Abajo
    Public Property Ajustar As Boolean
    Public Property FormatoNumero As String

    ''' <summary>
    ''' These four-slot arrays are indexed by CInt(XlsxLado), so every XlsxLado value must fall in
    ''' 0–3.
    ''' </summary>
    Private ReadOnly _borde(3) As XlsxBorde
    Private ReadOnly _colorBorde(3) As Color?

    Public Sub PonerBorde(lado As XlsxLado, tipo As XlsxBorde,
                          Optional tinta As Color? = Nothing)
        _borde(CInt(lado)) = tipo
        ' Omitting tinta clears any colour set earlier for that side.
        _colorBorde(CInt(lado)) = tinta
    End Sub

    Friend Function BordeDe(lado As XlsxLado) As XlsxBorde
        Return _borde(CInt(lado))
    End Function

    Friend Function ColorBordeDe(lado As XlsxLado) As Color?
        Return _colorBorde(CInt(lado))
    End Function

    ''' <summary>
    ''' The border arrays are copied element by element, so borders on the clone can change without
    ''' affecting the original.
    ''' </summary>
    Public Function Clon() As XlsxEstilo
        Dim e As New XlsxEstilo With {
            .Negrita = Negrita, .Tamano = Tamano, .ColorTexto = ColorTexto,
            .ColorFondo = ColorFondo, .AlinH = AlinH, .AlinV = AlinV,
            .Ajustar = Ajustar, .FormatoNumero = FormatoNumero}
        For i = 0 To 3
            e._borde(i) = _borde(i)
            e._colorBorde(i) = _colorBorde(i)
        Next
        Return e
    End Function
End Class

Friend Class XlsxCelda
    Public Valor As Object
    Public Estilo As XlsxEstilo
End Class
