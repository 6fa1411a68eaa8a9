' Stands in for the commercial Qios DevSuite components: QCompositeMenuItem (an item that hosts a control of a given
' size) and the layout settings of its content parts.
Namespace Qios.DevSuite.Components

    Public Enum QPartAlignment
        Near = 0
        Centered = 1
    End Enum

    Public Class QContentPartConfiguration
        Public Property AlignmentHorizontal As QPartAlignment
        Public Property StretchHorizontal As Boolean
    End Class

    Public Class QCompositeItemConfiguration
        Inherits QContentPartConfiguration

        Public ReadOnly Property ControlConfiguration As New QContentPartConfiguration
    End Class

    Public Class QCompositeMenuItem
        Inherits Component

        Private _controlSize As Size

        Public ReadOnly Property Configuration As New QCompositeItemConfiguration
        Public Property Title As String = ""
        Public Property ToolTipText As String = ""
        Public Property Icon As Icon

        Public Property ControlSize As Size
            Get
                Return _controlSize
            End Get
            Set(value As Size)
                _controlSize = value
                OnControlSizeChanged()
            End Set
        End Property

        Protected Overridable Sub OnControlSizeChanged()
        End Sub
    End Class

End Namespace
