' Walks a WinForms control tree recursively to reset input values, switch Enabled on or off, or
' collect messages for empty required text boxes. Each method loops over container.Controls and
' calls itself on child containers.
Imports System.Windows.Forms

Public Class FormHelper
    Public Shared Sub ClearControls(container As Control)
        ' Recursion only reaches controls that are not one of the handled input types.
        For Each c As Control In container.Controls
            If TypeOf c Is TextBox Then
                CType(c, TextBox).Clear()
            ElseIf TypeOf c Is ComboBox Then
                CType(c, ComboBox).SelectedIndex = -1
            ElseIf TypeOf c Is CheckBox Then
                CType(c, CheckBox).Checked = False
            ElseIf TypeOf c Is DateTimePicker Then
                ' Resets to the current date and time, not to a fixed default.
                CType(c, DateTimePicker).Value = DateTime.Now
            ElseIf TypeOf c Is NumericUpDown Then
                ' Resets to 0, kept within the control's Minimum and Maximum.
                CType(c, NumericUpDown).Value = Math.Max(CType(c, NumericUpDown).Minimum, Math.Min(CType(c, NumericUpDown).Maximum, 0D))
            ElseIf c.HasChildren Then
                ClearControls(c)
            End If
        Next
    End Sub

    Public Shared Sub EnableControls(container As Control, enabled As Boolean)
        For Each c As Control In container.Controls
            ' Every control, containers included, gets the flag before its children are visited.
            c.Enabled = enabled
            If c.HasChildren Then EnableControls(c, enabled)
        Next
    End Sub

    Public Shared Function ValidateRequiredFields(container As Control) As List(Of String)
        Dim errors As New List(Of String)
        For Each c As Control In container.Controls
            ' The Tag must convert to exactly "Required". A TextBox with no Tag yields Nothing and
            ' is skipped.
            If TypeOf c Is TextBox AndAlso CType(c, TextBox).Tag?.ToString() = "Required" Then
                If String.IsNullOrWhiteSpace(CType(c, TextBox).Text) Then
                    ' Every "txt" in the name is removed, so "txtNombre" gives "El campo Nombre es
                    ' requerido".
                    errors.Add($"El campo {c.Name.Replace("txt", "")} es requerido")
                End If
            ElseIf c.HasChildren Then
                ' Messages from nested containers are appended in control order. The list is empty
                ' when every required field is filled.
                errors.AddRange(ValidateRequiredFields(c))
            End If
        Next
        Return errors
    End Function
End Class
