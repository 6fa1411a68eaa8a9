' Stand-in for MetroFramework.Controls.MetroGrid: a DataGridView that holds its rows.
Imports System.Windows.Forms

Namespace MetroFramework.Controls

    Public Class MetroGrid
        Inherits DataGridView
    End Class

End Namespace
