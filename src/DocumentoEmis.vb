' Partial class for a dockable document window hosted by the WeifenLuo docking library. It
' declares the form's buttons, grid columns and child controls, a set of per-instance state
' fields, and two shared color palettes. The constructor builds the designer controls first, and
' Dispose releases the component container before the docking base class cleans up.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MetroFramework
Imports MetroFramework.Forms
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on an explicit Dispose, not from a finalizer; it stays
        ' Nothing when the designer registered no components, hence the null check.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case, so the docking content always releases its own
        ' resources even when there is no container.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnToolsOrder As Button
    Friend WithEvents btnDelorder As Button

    Friend WithEvents Cantidad As DataGridViewTextBoxColumn
    Friend WithEvents Descripcion As DataGridViewTextBoxColumn
    Friend WithEvents Precio As DataGridViewTextBoxColumn
    Friend WithEvents Factor As DataGridViewTextBoxColumn
    Friend WithEvents Dcto As DataGridViewTextBoxColumn
    Friend WithEvents Importe As DataGridViewTextBoxColumn
    Friend WithEvents x As DataGridViewImageColumn
    Friend WithEvents btnkey As Button
    Friend WithEvents btntopencashier As Button
    Friend WithEvents btnSearch As Button

    'VARIABLES GLOBALES
    Private scaner As Boolean = False
    ''' <summary>
    ''' Hard-coded path to the Windows on-screen keyboard, so it only resolves on an installation
    ''' using the standard System32 folder.
    ''' </summary>
    Private osk As String = "C:\Windows\System32\osk.exe"
    Public id_ofer As String = "" 'VARIABLE PARA PASAR EL ID_OFER QUE SE GUARDA EN LA TABLA COMO CDOFER_BD
    Dim Mensaje As String = ""
    Dim Recargar As Double = 0.0
    Dim tolerance As Integer = 12
    Dim sizeGripRectangle As Rectangle


    Private WithEvents s As CustomButton
    Private WithEvents p As Button
    Private WithEvents m As Button

    Private _idAreaActiva As Integer = 0
    Private _mesasDataSet As DataSet

    Private _rucTecleado As Boolean = False
    Private Shared _phSinImagen As Image
    Private _refrescandoMesas As Boolean = False
    Private _dobleBufferFLP As Boolean = False
    Private _enVistaMesas As Boolean = False

    ''' <summary>
    ''' Win32 WM_SETREDRAW message: sending it with wParam 0 suspends a window's painting, and a
    ''' nonzero wParam resumes it, so calls must come in matching pairs or the window stays frozen.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = 11

    ''' <summary>
    ''' Aliased import of user32 SendMessage, named to reflect its use with WM_SETREDRAW; all four
    ''' arguments are passed as raw handles or integers.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto)>
    Private Shared Function SendMessageRedraw(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function


#Region "Comanda - Paleta y constantes"

#Region "Diseño Comanda - Constantes"
    ''' <summary>
    ''' Shared ReadOnly colors are created once per type and reused by every instance, so they must
    ''' not be disposed or reassigned.
    ''' </summary>
    Private Shared ReadOnly ACENTO As Color = Color.FromArgb(0, 122, 204)  ' azul #007ACC
    Private Shared ReadOnly TINTA As Color = Color.FromArgb(31, 39, 51)  ' texto principal
    Private Shared ReadOnly TINTA_SUAVE As Color = Color.FromArgb(107, 118, 132)  ' texto secundario
    Private Shared ReadOnly LINEA As Color = Color.FromArgb(226, 231, 237)  ' bordes / divisores
    Private Shared ReadOnly FILA_ALTERNA As Color = Color.FromArgb(247, 249, 251)  ' zebra striping
    Private Shared ReadOnly LIENZO As Color = Color.White
    ' Paleta de colores para cabeceras de categoría (se asigna rotando)
    Private Shared ReadOnly _paletaCategorias As Color() = {
        Color.FromArgb(44, 62, 80),    ' charcoal
        Color.FromArgb(39, 174, 96),   ' forest green
        Color.FromArgb(41, 128, 185),  ' steel blue
        Color.FromArgb(230, 126, 34),  ' amber
        Color.FromArgb(142, 68, 173),  ' plum
        Color.FromArgb(22, 160, 133),  ' teal
        Color.FromArgb(192, 57, 43),   ' brick
        Color.FromArgb(52, 73, 94),    ' slate
        Color.FromArgb(211, 84, 0),    ' burnt orange
        Color.FromArgb(127, 140, 141)  ' concrete
    }

    Private Shared ReadOnly POS_CHARCOAL As Color = Color.FromArgb(44, 42, 38)
    Private Shared ReadOnly POS_TABNAVY As Color = Color.FromArgb(48, 81, 130)
    Private Shared ReadOnly POS_SAND As Color = Color.FromArgb(250, 247, 242)
    Private Shared ReadOnly POS_SAND100 As Color = Color.FromArgb(241, 236, 227)
    Private Shared ReadOnly POS_CORAL As Color = Color.FromArgb(216, 90, 48)
    Private Shared ReadOnly POS_FOREST As Color = Color.FromArgb(29, 158, 117)
    Private Shared ReadOnly POS_AMBER As Color = Color.FromArgb(186, 117, 23)
    Private Shared ReadOnly POS_SLATE As Color = Color.FromArgb(95, 94, 90)

#End Region


#End Region

    ''' <summary>
    ''' InitializeComponent must run first, because the control fields above are Nothing until it
    ''' creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
