' Stands in for the commercial Qios DevSuite components: QCommand, QMenuItem, their item collection and QMenuEventArgs.
' A menu item is a component (like the Windows Forms MenuItem) that a QContextMenu turns into a shown menu entry.
Namespace Qios.DevSuite.Components

    Public Class QCommand
        Inherits Component

        Private _enabled As Boolean = True
        Private _visible As Boolean = True
        ' The entry a shown menu holds for this command: it follows Enabled and Visible while the menu is open
        ' (under Mono the menu opens on the button press, before the form's MouseUp sets the items' state).
        Friend Shown As ToolStripItem

        Public Property ItemName As String = ""
        Public Property Title As String = ""
        Public Property ToolTip As String = ""
        Public Property Icon As Icon
        Public Property DisabledIcon As Icon

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                If Shown IsNot Nothing Then Shown.Enabled = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If Shown IsNot Nothing Then Shown.Visible = value
            End Set
        End Property
    End Class

    Public Delegate Sub QMenuEventHandler(sender As Object, e As QMenuEventArgs)

    Public Class QMenuEventArgs
        Inherits EventArgs

        Public Sub New(item As QMenuItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As QMenuItem
    End Class

    Public Class QMenuItem
        Inherits QCommand

        Public Event MenuItemActivated As QMenuEventHandler

        Public Sub New()
            MenuItems = New QMenuItemCollection(Me)
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub

        Public Property IsSeparator As Boolean
        Public ReadOnly Property MenuItems As QMenuItemCollection
        Public Property ParentItem As QMenuItem

        ' Raises MenuItemActivated for this item (the shown menu entry was clicked).
        Public Sub Activate()
            OnMenuItemActivated(New QMenuEventArgs(Me))
        End Sub

        Protected Overridable Sub OnMenuItemActivated(e As QMenuEventArgs)
            RaiseEvent MenuItemActivated(Me, e)
        End Sub

        ' Builds the entry a ContextMenuStrip shows for this item, with its sub items.
        Friend Function CreateToolStripItem(activated As Action(Of QMenuItem)) As ToolStripItem
            If IsSeparator Then Shown = New ToolStripSeparator With {.Visible = Visible} : Return Shown
            Dim entry As New ToolStripMenuItem(Title)
            Shown = entry
            Dim shownIcon As Icon = If(Enabled OrElse DisabledIcon Is Nothing, Icon, DisabledIcon)
            If shownIcon IsNot Nothing Then entry.Image = shownIcon.ToBitmap()
            entry.Enabled = Enabled
            entry.Visible = Visible
            entry.ToolTipText = ToolTip
            For Each child As QMenuItem In MenuItems
                entry.DropDownItems.Add(child.CreateToolStripItem(activated))
            Next
            If MenuItems.Count = 0 Then AddHandler entry.Click, Sub() activated(Me)
            Return entry
        End Function
    End Class

    Public Class QMenuItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of QMenuItem)

        Private ReadOnly _owner As QMenuItem

        Public Sub New(owner As QMenuItem)
            _owner = owner
        End Sub

        Public Sub AddRange(items As QMenuItem())
            For Each item As QMenuItem In items
                Add(item)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As QMenuItem)
            item.ParentItem = _owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class

End Namespace
