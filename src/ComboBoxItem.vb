''' <summary>Elemento de ComboBox: muestra Text y guarda Value (y un Tag opcional).</summary>
Public Class ComboBoxItem
    Public Property Text As String
    Public Property Value As Object
    Public Property Tag As Object

    Public Sub New(text As String, value As Object, Optional tag As Object = Nothing)
        Me.Text = text
        Me.Value = value
        Me.Tag = tag
    End Sub

    Public Overrides Function ToString() As String
        Return If(Text, "")
    End Function
End Class
