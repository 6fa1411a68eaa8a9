' Stands in for the commercial Qios DevSuite components: QContextMenu, a context menu that holds QMenuItems,
' shows them on the controls it listens to and raises MenuItemActivated with the item chosen.
Namespace Qios.DevSuite.Components

    Public Class QContextMenu
        Inherits ContextMenuStrip

        Public Event MenuItemActivated As QMenuEventHandler

        Public Sub New()
            MenuItems = New QMenuItemCollection(Nothing)
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
            MenuItems = New QMenuItemCollection(Nothing)
        End Sub

        Public ReadOnly Property MenuItems As QMenuItemCollection

        ' The menu opens on a right click of this control.
        Public Sub AddListener(control As Control)
            control.ContextMenuStrip = Me
        End Sub

        Protected Overrides Sub OnOpening(e As CancelEventArgs)
            Items.Clear()
            For Each item As QMenuItem In MenuItems
                Items.Add(item.CreateToolStripItem(AddressOf Activate))
            Next
            MyBase.OnOpening(e)
        End Sub

        Private Sub Activate(item As QMenuItem)
            item.Activate()
            OnMenuItemActivated(New QMenuEventArgs(item))
        End Sub

        Protected Overridable Sub OnMenuItemActivated(e As QMenuEventArgs)
            RaiseEvent MenuItemActivated(Me, e)
        End Sub
    End Class

End Namespace
