' Builds the docked form through InitializeComponent, and on explicit disposal frees its component
' container before the base docking content is disposed.
Imports System.Windows.Forms
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class Main
    Inherits DockContent

    'Requerido por el Diseñador de Windows Forms

    Private Shared ReadOnly MODULOS_LIBRES As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "mnuPrinters"
    }
    Private _cierreServidorAutorizado As Boolean = False
    Private _crmConsultando As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is freed only on explicit disposal, and is skipped when it is Nothing.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
