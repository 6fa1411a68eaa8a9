' Stand-in for SourceGrid's cell editors: a text box and a combo box placed over the cell being
' edited, which turn what the user typed or picked into the cell's value.
Imports System.ComponentModel
Imports System.Globalization

Namespace SourceGrid.Cells.Editors

    ''' <summary>
    ''' What every editor shares: whether editing is allowed and the type the edited text is
    ''' converted to. Enter commits, Escape cancels, leaving the control commits.
    ''' </summary>
    Public MustInherit Class EditorBase

        ' The grid whose cell the editor's control is currently editing, if any.
        Friend EditingGrid As Grid

        Protected Sub New(valueType As Type)
            Me.ValueType = valueType
        End Sub

        Public Property EnableEdit As Boolean = True
        Public Property ValueType As Type

        Friend MustOverride Function EditControl() As System.Windows.Forms.Control
        Friend MustOverride Sub SetEditValue(value As Object, displayText As String)
        Friend MustOverride Function GetEditText() As String

        ''' <summary>Starts the edit with a typed character instead of the cell's text.</summary>
        Friend Overridable Sub SetInitialText(text As String)
        End Sub

        ''' <summary>Converts the edited text to ValueType; False when it cannot be converted.</summary>
        Friend Overridable Function TryGetValue(ByRef result As Object) As Boolean
            Dim text As String = GetEditText()
            If ValueType Is Nothing OrElse ValueType Is GetType(String) OrElse ValueType Is GetType(Object) Then
                result = If(text, String.Empty)
                Return True
            End If
            If String.IsNullOrWhiteSpace(text) Then
                result = Nothing
                Return True
            End If
            Try
                Dim conv As TypeConverter = TypeDescriptor.GetConverter(ValueType)
                result = conv.ConvertFromString(Nothing, CultureInfo.CurrentCulture, text.Trim())
                Return True
            Catch ex As Exception
                result = Nothing
                Return False
            End Try
        End Function

        ''' <summary>Wires the keys and focus of the editor's control to the grid being edited.</summary>
        Protected Sub HookControl(c As System.Windows.Forms.Control)
            c.Visible = False
            AddHandler c.KeyDown, AddressOf Control_KeyDown
            AddHandler c.Leave, AddressOf Control_Leave
        End Sub

        Private Sub Control_KeyDown(sender As Object, e As KeyEventArgs)
            If EditingGrid Is Nothing Then Return
            Select Case e.KeyCode
                Case Keys.Enter
                    e.Handled = True
                    e.SuppressKeyPress = True
                    EditingGrid.EndEdit(False)
                Case Keys.Escape
                    e.Handled = True
                    e.SuppressKeyPress = True
                    EditingGrid.EndEdit(True)
            End Select
        End Sub

        Protected Overridable Sub Control_Leave(sender As Object, e As EventArgs)
            If EditingGrid IsNot Nothing Then EditingGrid.EndEdit(False, True)
        End Sub
    End Class

    ''' <summary>Edits a cell in a single-line text box.</summary>
    Public Class TextBox
        Inherits EditorBase

        Private _control As EditTextBox

        Public Sub New(valueType As Type)
            MyBase.New(valueType)
        End Sub

        ''' <summary>The text box shown over the cell while it is edited.</summary>
        Public ReadOnly Property Control As System.Windows.Forms.TextBox
            Get
                If _control Is Nothing Then
                    _control = New EditTextBox() With {.BorderStyle = System.Windows.Forms.BorderStyle.None}
                    HookControl(_control)
                End If
                Return _control
            End Get
        End Property

        Friend Overrides Function EditControl() As System.Windows.Forms.Control
            Return Control
        End Function

        Friend Overrides Sub SetEditValue(value As Object, displayText As String)
            Control.Text = displayText
            Control.SelectAll()
        End Sub

        Friend Overrides Sub SetInitialText(text As String)
            Control.Text = text
            Control.SelectionStart = Control.TextLength
        End Sub

        Friend Overrides Function GetEditText() As String
            Return Control.Text
        End Function

        ' Enter and Escape reach KeyDown instead of the form's accept and cancel buttons.
        Private Class EditTextBox
            Inherits System.Windows.Forms.TextBox

            Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
                Dim k As Keys = keyData And Keys.KeyCode
                If k = Keys.Enter OrElse k = Keys.Escape Then Return True
                Return MyBase.IsInputKey(keyData)
            End Function
        End Class
    End Class

    ''' <summary>
    ''' Edits a cell in a combo box listing the standard values. With StandardValuesExclusive only a
    ''' listed value (or an empty one) is accepted. Picking an item commits the edit.
    ''' </summary>
    Public Class ComboBox
        Inherits EditorBase

        Private _control As EditComboBox
        Private ReadOnly _standardValues As New List(Of Object)

        Public Sub New(valueType As Type, standardValues As ICollection, standardValuesExclusive As Boolean)
            MyBase.New(valueType)
            If standardValues IsNot Nothing Then
                For Each v In standardValues
                    _standardValues.Add(v)
                Next
            End If
            Me.StandardValuesExclusive = standardValuesExclusive
        End Sub

        Public Property StandardValuesExclusive As Boolean

        ''' <summary>The combo box shown over the cell while it is edited.</summary>
        Public ReadOnly Property Control As System.Windows.Forms.ComboBox
            Get
                If _control Is Nothing Then
                    _control = New EditComboBox()
                    For Each v In _standardValues
                        _control.Items.Add(v)
                    Next
                    HookControl(_control)
                    AddHandler _control.SelectionChangeCommitted, AddressOf Control_SelectionChangeCommitted
                End If
                Return _control
            End Get
        End Property

        Friend Overrides Function EditControl() As System.Windows.Forms.Control
            Return Control
        End Function

        Friend Overrides Sub SetEditValue(value As Object, displayText As String)
            Dim c As System.Windows.Forms.ComboBox = Control
            Dim index As Integer = -1
            For i As Integer = 0 To c.Items.Count - 1
                If String.Equals(Convert.ToString(c.Items(i), CultureInfo.CurrentCulture), displayText, StringComparison.OrdinalIgnoreCase) Then
                    index = i
                    Exit For
                End If
            Next
            If index >= 0 Then
                If c.SelectedIndex <> index Then c.SelectedIndex = index
            ElseIf c.DropDownStyle = ComboBoxStyle.DropDownList Then
                c.SelectedIndex = -1
            Else
                c.SelectedIndex = -1
                c.Text = displayText
            End If
        End Sub

        Friend Overrides Sub SetInitialText(text As String)
            Dim c As System.Windows.Forms.ComboBox = Control
            If c.DropDownStyle = ComboBoxStyle.DropDownList Then Return
            c.Text = text
            c.SelectionStart = c.Text.Length
        End Sub

        Friend Overrides Function GetEditText() As String
            Dim c As System.Windows.Forms.ComboBox = Control
            If c.SelectedIndex >= 0 Then Return Convert.ToString(c.SelectedItem, CultureInfo.CurrentCulture)
            Return c.Text
        End Function

        Friend Overrides Function TryGetValue(ByRef result As Object) As Boolean
            Dim text As String = GetEditText()
            If StandardValuesExclusive AndAlso Not String.IsNullOrWhiteSpace(text) Then
                Dim listed = _standardValues.FirstOrDefault(Function(v) String.Equals(Convert.ToString(v, CultureInfo.CurrentCulture), text, StringComparison.OrdinalIgnoreCase))
                If listed Is Nothing Then
                    result = Nothing
                    Return False
                End If
                If ValueType Is Nothing OrElse ValueType.IsInstanceOfType(listed) Then
                    result = listed
                    Return True
                End If
            End If
            Return MyBase.TryGetValue(result)
        End Function

        Private Sub Control_SelectionChangeCommitted(sender As Object, e As EventArgs)
            If EditingGrid IsNot Nothing Then EditingGrid.EndEdit(False)
        End Sub

        Protected Overrides Sub Control_Leave(sender As Object, e As EventArgs)
            ' The open drop-down list must not end the edit.
            If _control IsNot Nothing AndAlso _control.DroppedDown Then Return
            MyBase.Control_Leave(sender, e)
        End Sub

        ' Enter and Escape reach KeyDown instead of the form's accept and cancel buttons.
        Private Class EditComboBox
            Inherits System.Windows.Forms.ComboBox

            Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
                Dim k As Keys = keyData And Keys.KeyCode
                If k = Keys.Enter OrElse k = Keys.Escape Then Return True
                Return MyBase.IsInputKey(keyData)
            End Function
        End Class
    End Class

End Namespace
