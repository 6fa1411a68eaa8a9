Partial Class frmAreasPreparacion
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent
End Class
