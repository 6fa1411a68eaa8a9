' Stand-in for MetroFramework.Controls.MetroLabel: a label that shows its text in the chosen weight.
Imports System.Windows.Forms

Namespace MetroFramework.Controls

    Public Class MetroLabel
        Inherits Label

        Private _weight As MetroLabelWeight = MetroLabelWeight.Light
        Private _styleColors As Boolean

        Public Sub New()
            Font = TextFont(1, _weight)
        End Sub

        Public Property FontWeight As MetroLabelWeight
            Get
                Return _weight
            End Get
            Set(value As MetroLabelWeight)
                _weight = value
                Font = TextFont(1, _weight)
            End Set
        End Property

        ' When set, the text takes the style colour (blue) instead of the default fore colour.
        Public Property UseStyleColors As Boolean
            Get
                Return _styleColors
            End Get
            Set(value As Boolean)
                _styleColors = value
                If value Then ForeColor = StyleColor(MetroColorStyle.Blue) Else ResetForeColor()
            End Set
        End Property

    End Class

End Namespace
