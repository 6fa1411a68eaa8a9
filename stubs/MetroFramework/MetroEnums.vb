' Stand-in for the MetroFramework enumerations that RalraLio's designers set
' (tile, combo and label text size/weight, and the form colour style).
Imports System.Drawing

Namespace MetroFramework

    Public Enum MetroTileTextSize
        Small
        Medium
        Tall
    End Enum

    Public Enum MetroTileTextWeight
        Light
        Regular
        Bold
    End Enum

    Public Enum MetroComboBoxSize
        Small
        Medium
        Tall
    End Enum

    Public Enum MetroComboBoxWeight
        Light
        Regular
        Bold
    End Enum

    Public Enum MetroLabelWeight
        Light
        Regular
        Bold
    End Enum

    Public Enum MetroColorStyle
        [Default]
        Black
        White
        Silver
        Blue
        Green
        Lime
        Teal
        Orange
        Brown
        Pink
        Magenta
        Purple
        Red
        Yellow
    End Enum

    ' Fonts and colours shared by the stand-in controls.
    Friend Module MetroLook

        Public Function TextFont(ByVal size As Integer, ByVal weight As Integer) As Font
            Dim pts As Single = If(size = 0, 9.0F, If(size = 1, 12.0F, 16.0F))
            ' Light (0) and Regular (1) both come out as regular Segoe UI here, while the library
            ' draws Light text in Segoe UI Light.
            Dim st As FontStyle = If(weight = 2, FontStyle.Bold, FontStyle.Regular)
            Return New Font("Segoe UI", pts, st, GraphicsUnit.Point)
        End Function

        Public Function StyleColor(ByVal style As MetroColorStyle) As Color
            Select Case style
                Case MetroColorStyle.Black : Return Color.FromArgb(0, 0, 0)
                Case MetroColorStyle.White : Return Color.FromArgb(255, 255, 255)
                Case MetroColorStyle.Silver : Return Color.FromArgb(85, 85, 85)
                Case MetroColorStyle.Green : Return Color.FromArgb(0, 177, 89)
                Case MetroColorStyle.Lime : Return Color.FromArgb(142, 188, 0)
                Case MetroColorStyle.Teal : Return Color.FromArgb(0, 170, 173)
                Case MetroColorStyle.Orange : Return Color.FromArgb(243, 119, 53)
                Case MetroColorStyle.Brown : Return Color.FromArgb(165, 81, 0)
                Case MetroColorStyle.Pink : Return Color.FromArgb(231, 113, 189)
                Case MetroColorStyle.Magenta : Return Color.FromArgb(255, 0, 148)
                Case MetroColorStyle.Purple : Return Color.FromArgb(124, 65, 153)
                Case MetroColorStyle.Red : Return Color.FromArgb(209, 17, 65)
                Case MetroColorStyle.Yellow : Return Color.FromArgb(255, 196, 37)
                Case Else : Return Color.FromArgb(0, 174, 219)
            End Select
        End Function

    End Module

End Namespace
