Partial Class frmMonitorComandas
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' Zona principal (se arma por código, sin diseñador).
    Private _barraAreas As FlowLayoutPanel
    Private _tablero As TableroPanel
    Private _lblVacio As Label
    Private _lblPie As ToolStripLabel
    Private WithEvents _reloj As Timer

End Class
