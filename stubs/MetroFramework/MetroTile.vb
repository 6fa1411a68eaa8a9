' Stand-in for MetroFramework.Controls.MetroTile: a flat coloured button that shows its text and raises Click.
Imports System.Drawing
Imports System.Windows.Forms

Namespace MetroFramework.Controls

    Public Class MetroTile
        Inherits Button

        Private _size As MetroTileTextSize = MetroTileTextSize.Medium
        Private _weight As MetroTileTextWeight = MetroTileTextWeight.Light

        ''' <summary>
        ''' The text stays centred as in a plain Button, while the library's tile places it at the
        ''' bottom left and paints the tile itself.
        ''' </summary>
        Public Sub New()
            FlatStyle = FlatStyle.Flat
            FlatAppearance.BorderSize = 0
            BackColor = StyleColor(MetroColorStyle.Blue)
            ForeColor = Color.White
            UseVisualStyleBackColor = False
            Font = TextFont(_size, _weight)
        End Sub

        Public Property ActiveControl As Control

        Public Property UseSelectable As Boolean
            Get
                Return GetStyle(ControlStyles.Selectable)
            End Get
            Set(value As Boolean)
                SetStyle(ControlStyles.Selectable, value)
            End Set
        End Property

        Public Property TileImageAlign As ContentAlignment
            Get
                Return ImageAlign
            End Get
            Set(value As ContentAlignment)
                ImageAlign = value
            End Set
        End Property

        Public Property TileTextFontSize As MetroTileTextSize
            Get
                Return _size
            End Get
            Set(value As MetroTileTextSize)
                _size = value
                Font = TextFont(_size, _weight)
            End Set
        End Property

        Public Property TileTextFontWeight As MetroTileTextWeight
            Get
                Return _weight
            End Get
            Set(value As MetroTileTextWeight)
                _weight = value
                Font = TextFont(_size, _weight)
            End Set
        End Property

    End Class

End Namespace
