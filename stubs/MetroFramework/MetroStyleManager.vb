' Stand-in for the MetroFramework.Components namespace (Main.vb imports it; nothing in it is called):
' its style manager component, present so the namespace exists.
Imports System.ComponentModel

Namespace MetroFramework.Components

    Public Class MetroStyleManager
        Inherits Component
    End Class

End Namespace
