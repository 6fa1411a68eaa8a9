' Stand-in for MaterialSkin.Controls.MaterialSingleLineTextField: a one-line text box that holds its text;
' Hint (the placeholder caption) is kept and given as the box's accessible description.
Imports System.Windows.Forms

Namespace MaterialSkin.Controls

    Public Class MaterialSingleLineTextField
        Inherits TextBox

        Public Property Depth As Integer

        Public Property MouseState As MouseState

        Public Property Hint As String
            Get
                Return AccessibleDescription
            End Get
            Set(value As String)
                AccessibleDescription = value
            End Set
        End Property

    End Class

End Namespace
