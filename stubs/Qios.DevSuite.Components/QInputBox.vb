' Stands in for the commercial Qios DevSuite components: QInputBox and QComboBox, an input box that takes a typed value
' or one picked from its list (items or a bound DataSource), with a cue text and a tooltip.
Namespace Qios.DevSuite.Components

    Public Enum QInputBoxStyle
        Normal = 0
        DropDownList = 1
    End Enum

    Public Class QInputBoxConfiguration
        Private ReadOnly _owner As QInputBox
        Private _inputStyle As QInputBoxStyle

        Friend Sub New(owner As QInputBox)
            _owner = owner
        End Sub

        Public Property InputStyle As QInputBoxStyle
            Get
                Return _inputStyle
            End Get
            Set(value As QInputBoxStyle)
                _inputStyle = value
                _owner.DropDownStyle = If(value = QInputBoxStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
    End Class

    Public Class QInputBox
        Inherits ComboBox

        Private _cueText As String = ""
        Private _toolTipText As String = ""
        Private _toolTip As ToolTip

        Public Sub New()
            Configuration = New QInputBoxConfiguration(Me)
        End Sub

        Public ReadOnly Property Configuration As QInputBoxConfiguration

        Public Property CueText As String
            Get
                Return _cueText
            End Get
            Set(value As String)
                _cueText = value
                Invalidate()
            End Set
        End Property

        Public Property ToolTipText As String
            Get
                Return _toolTipText
            End Get
            Set(value As String)
                _toolTipText = value
                If _toolTip Is Nothing Then _toolTip = New ToolTip()
                _toolTip.SetToolTip(Me, value)
            End Set
        End Property

        Protected Overrides Sub WndProc(ByRef m As Message)
            MyBase.WndProc(m)
            QCueText.PaintAfter(Me, m, _cueText, Text.Length = 0)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _toolTip IsNot Nothing Then _toolTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class QComboBox
        Inherits QInputBox
    End Class

End Namespace
