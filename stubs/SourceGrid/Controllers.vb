' Stand-in for SourceGrid's cell controllers: the base the grid calls on mouse down, click, value
' change and end of edit, a controller that raises those as events, and the button controller.

Namespace SourceGrid.Cells.Controllers

    ''' <summary>Receives what happens to the cells it is added to. The base does nothing.</summary>
    Public MustInherit Class ControllerBase

        Public Overridable Sub OnMouseDown(context As CellContext, e As MouseEventArgs)
        End Sub

        Public Overridable Sub OnClick(context As CellContext, e As EventArgs)
        End Sub

        Public Overridable Sub OnValueChanged(context As CellContext, e As EventArgs)
        End Sub

        Public Overridable Sub OnEditEnded(context As CellContext, e As EventArgs)
        End Sub
    End Class

    ''' <summary>Raises ValueChanged, with the CellContext as sender, when the cell's value changes.</summary>
    Public Class CustomEvents
        Inherits ControllerBase

        Public Event ValueChanged As EventHandler

        Public Overrides Sub OnValueChanged(context As CellContext, e As EventArgs)
            MyBase.OnValueChanged(context, e)
            RaiseEvent ValueChanged(context, e)
        End Sub
    End Class

    ''' <summary>Raises Executed, with the CellContext as sender, when the cell is clicked.</summary>
    Public Class Button
        Inherits ControllerBase

        Public Event Executed As EventHandler

        Public Overrides Sub OnClick(context As CellContext, e As EventArgs)
            MyBase.OnClick(context, e)
            RaiseEvent Executed(context, e)
        End Sub
    End Class

End Namespace
