' Stand-in for SourceGrid's cells: the cell interface, the plain value cell, the column header,
' the button and check box cells, and the list of controllers a cell calls.
Imports System.Globalization

Namespace SourceGrid.Cells

    ''' <summary>A cell of a grid: its value, the text shown, its view, editor and controllers.</summary>
    Public Interface ICell
        Property Value As Object
        ReadOnly Property DisplayText As String
        Property View As Views.IView
        Property Editor As Editors.EditorBase
        ReadOnly Property Controller As ControllerContainer
    End Interface

    ''' <summary>The controllers of one cell, called in the order they were added.</summary>
    Public Class ControllerContainer
        Private ReadOnly _list As New List(Of Controllers.ControllerBase)

        Public Sub AddController(controller As Controllers.ControllerBase)
            If controller IsNot Nothing AndAlso Not _list.Contains(controller) Then _list.Add(controller)
        End Sub

        Public Sub RemoveController(controller As Controllers.ControllerBase)
            _list.Remove(controller)
        End Sub

        ''' <summary>A copy, so a controller may change the grid while the list is walked.</summary>
        Friend Function Snapshot() As Controllers.ControllerBase()
            Return _list.ToArray()
        End Function
    End Class

    ''' <summary>A cell holding a value, drawn by its view and changed through its editor.</summary>
    Public Class Cell
        Implements ICell

        Private _value As Object
        Private _view As Views.IView
        Private ReadOnly _controller As New ControllerContainer

        ' Where the cell sits, kept up to date by the grid that holds it.
        Friend OwnerGrid As Grid
        Friend OwnerRow As RowInfo
        Friend OwnerColumn As Integer

        Public Sub New()
            Me.New(Nothing)
        End Sub

        ''' <summary>A read-only cell: it has no editor.</summary>
        Public Sub New(value As Object)
            _value = value
        End Sub

        ''' <summary>A cell edited in a text box that converts the typed text to the given type.</summary>
        Public Sub New(value As Object, type As Type)
            Me.New(value, New Editors.TextBox(type))
        End Sub

        Public Sub New(value As Object, editor As Editors.EditorBase)
            _value = value
            Me.Editor = editor
        End Sub

        ''' <summary>Setting a different value repaints the cell and calls the controllers' OnValueChanged.</summary>
        Public Property Value As Object Implements ICell.Value
            Get
                Return _value
            End Get
            Set(value As Object)
                If Object.Equals(_value, value) Then Return
                _value = value
                If OwnerGrid IsNot Nothing Then OwnerGrid.OnCellValueChanged(Me)
            End Set
        End Property

        Public Overridable ReadOnly Property DisplayText As String Implements ICell.DisplayText
            Get
                If _value Is Nothing OrElse _value Is DBNull.Value Then Return String.Empty
                Return Convert.ToString(_value, CultureInfo.CurrentCulture)
            End Get
        End Property

        Public Property View As Views.IView Implements ICell.View
            Get
                ' Each cell gets its own default view, so changing it changes this cell only.
                If _view Is Nothing Then _view = CreateDefaultView()
                Return _view
            End Get
            Set(value As Views.IView)
                _view = value
                If OwnerGrid IsNot Nothing Then OwnerGrid.Invalidate()
            End Set
        End Property

        Public Property Editor As Editors.EditorBase Implements ICell.Editor

        Public ReadOnly Property Controller As ControllerContainer Implements ICell.Controller
            Get
                Return _controller
            End Get
        End Property

        Public Sub AddController(controller As Controllers.ControllerBase)
            _controller.AddController(controller)
        End Sub

        ''' <summary>Shown when the mouse rests on the cell.</summary>
        Public Property ToolTipText As String

        Friend Overridable Function CreateDefaultView() As Views.IView
            Return New Views.Cell()
        End Function
    End Class

    ''' <summary>A header cell; a click on it sorts the rows when the grid allows sorting.</summary>
    Public Class ColumnHeader
        Inherits Cell

        Public Sub New(caption As Object)
            MyBase.New(caption)
        End Sub

        Public Property AutomaticSortEnabled As Boolean = True

        Friend Overrides Function CreateDefaultView() As Views.IView
            Return New Views.ColumnHeader()
        End Function
    End Class

    ''' <summary>A cell drawn as a push button; its Controllers.Button controllers run on click.</summary>
    Public Class Button
        Inherits Cell

        Public Sub New(caption As Object)
            MyBase.New(caption)
        End Sub

        Friend Overrides Function CreateDefaultView() As Views.IView
            Return New Views.Button()
        End Function
    End Class

    ''' <summary>A cell whose value is a Boolean, drawn as a check box and toggled by a click or the space key.</summary>
    Public Class CheckBox
        Inherits Cell

        Private ReadOnly _caption As String

        Public Sub New(caption As String, checkedValue As Boolean)
            MyBase.New(checkedValue)
            _caption = caption
        End Sub

        Public Overrides ReadOnly Property DisplayText As String
            Get
                Return If(_caption, String.Empty)
            End Get
        End Property

        Friend ReadOnly Property IsChecked As Boolean
            Get
                Return Value IsNot Nothing AndAlso Value IsNot DBNull.Value AndAlso CBool(Value)
            End Get
        End Property

        Friend Sub Toggle()
            Value = Not IsChecked
        End Sub
    End Class

End Namespace
