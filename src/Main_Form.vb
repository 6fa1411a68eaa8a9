Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class Main
    Inherits DockContent

End Class
