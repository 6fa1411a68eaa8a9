' Stand-in for MetroFramework.Controls.MetroComboBox: a drop-down list that holds its items and selection.
Imports System.Windows.Forms

Namespace MetroFramework.Controls

    ''' <summary>
    ''' Shown as a plain WinForms combo box in this stub, where the library's control paints its own
    ''' themed box and items.
    ''' </summary>
    Public Class MetroComboBox
        Inherits ComboBox

        Private _size As MetroComboBoxSize = MetroComboBoxSize.Medium
        Private _weight As MetroComboBoxWeight = MetroComboBoxWeight.Regular

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            Font = TextFont(_size, _weight)
        End Sub

        Public Property UseSelectable As Boolean
            Get
                Return GetStyle(ControlStyles.Selectable)
            End Get
            Set(value As Boolean)
                SetStyle(ControlStyles.Selectable, value)
            End Set
        End Property

        Public Property FontSize As MetroComboBoxSize
            Get
                Return _size
            End Get
            Set(value As MetroComboBoxSize)
                _size = value
                Font = TextFont(_size, _weight)
            End Set
        End Property

        Public Property FontWeight As MetroComboBoxWeight
            Get
                Return _weight
            End Get
            Set(value As MetroComboBoxWeight)
                _weight = value
                Font = TextFont(_size, _weight)
            End Set
        End Property

    End Class

End Namespace
