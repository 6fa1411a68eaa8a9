' Declares the fields of a dockable Windows Forms panel for recording expense lines. It holds an
' editable grid with type, document, amount, provider and description columns, inputs for status,
' currency, limit date and limit amount, and toolbar buttons. Beside the controls it keeps lookup
' state for the grid: autocomplete collections, cached lists of document types and providers with
' case-insensitive dictionaries over them, flags for loading, validation and automatic navigation,
' fixed column positions, and status-to-colour and status-to-text maps. The constructor builds the
' controls through InitializeComponent, and Dispose releases the component container before the
' base panel.
Imports System.Data.SqlClient

''' <summary>
''' Formulario de Caja Chica - Gestión de Rendiciones de Gastos
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LblGasto As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtEntregado As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Cells of this grid are addressed through the COL_ constants below by position, so reordering
    ''' its columns changes which value each constant reads.
    ''' </summary>
    Friend WithEvents MGrid As DataGridView
    Friend WithEvents cbEstado As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Sec As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Being a combo box column, a cell here can only hold a value among the column's items.
    ''' </summary>
    Friend WithEvents TipoDoc As DataGridViewComboBoxColumn
    Friend WithEvents Documento As DataGridViewTextBoxColumn
    Friend WithEvents Monto As DataGridViewTextBoxColumn
    Friend WithEvents Proveedor As DataGridViewTextBoxColumn
    Friend WithEvents Descripcion As DataGridViewTextBoxColumn
    Friend WithEvents dtmoneda As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents btnPrint As ToolStripButton
    Friend WithEvents btnExcel As ToolStripButton
    Friend WithEvents btnSave As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnAgregarProveedor As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents btnPagarDocumento As ToolStripButton
    Friend WithEvents btnValidarSunat As ToolStripButton
    Friend WithEvents lblFechaLimite As Label
    Friend WithEvents dtpFechaLimite As DateTimePicker
    Friend WithEvents lblMontoLimite As Label
    Friend WithEvents txtMontoLimite As TextBox
    Friend WithEvents lblIndicadorLimite As Label

    '#Region "Variable"
    Private _isLoadingData As Boolean = False ' ✨ Flag para control de carga
    Private _proveedoresFrecuentes As New AutoCompleteStringCollection()
    Private _autoCompleteGestores As New AutoCompleteStringCollection()
    ''' <summary>
    ''' These lists keep cache entries in order; the dictionaries below index the same entries by
    ''' key, so an entry added only to a list is found by enumeration but not by lookup.
    ''' </summary>
    Private _tiposDocumentoCache As New List(Of TipoDocumentoCache)
    Private _listaProveedores As New List(Of ProveedorCache)
    Private _listaCentrosCosto As New List(Of String)
    Private _autoCompleteTipoDoc As New AutoCompleteStringCollection()
    Private _autoCompleteProveedores As New AutoCompleteStringCollection()
    ' ===================== FORMULARIO Y CONTROL DE DATAGRIDVIEW =====================

    ' Flags de control de carga y validación
    Private _formLoaded As Boolean = False
    Private _cellValidatingActive As Boolean = True
    Private _navegacionAutomatica As Boolean = True

    ' Control de edición en DataGridView
    Private _editingTextBox As TextBox = Nothing
    Private _suprimirNavegacionGrid As Boolean = False

    ' Diccionarios de búsqueda rápida (O(1) vs O(n))
    Private ReadOnly _dicTipoDocPorId As New Dictionary(Of String, TipoDocumentoCache)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' With OrdinalIgnoreCase, keys such as "f001" and "F001" reach the same entry, and adding a
    ''' second key that differs only in case makes Add throw ArgumentException.
    ''' </summary>
    Private ReadOnly _dicTipoDocPorDesc As New Dictionary(Of String, TipoDocumentoCache)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _dicProveedorPorNombre As New Dictionary(Of String, ProveedorCache)(StringComparer.OrdinalIgnoreCase)

    ' Fonts para estados del grid
    Private _fontItalic As Font
    Private _fontBold As Font

    ' Estado actual del formulario
    Private _estadoCargado As Integer = 0
    Private _autorizadorCierre As String = ""

    ' Constantes de columnas DataGridView
    Private Const COL_SECUENCIA As Integer = 0
    Private Const COL_TIPODOC As Integer = 1
    Private Const COL_ID_TIPODOC As Integer = 2
    Private Const COL_DOCUMENTO As Integer = 3
    Private Const COL_ID_PROVEEDOR As Integer = 4
    Private Const COL_PROVEEDOR As Integer = 5
    Private Const COL_MONTO As Integer = 6
    Private Const COL_CECO As Integer = 7
    Private Const COL_FECHA_OP As Integer = 8
    Private Const COL_REFERENCIA As Integer = 9
    Private Const COL_DESCRIPCION As Integer = 10
    Private Const COL_ACCIONES As Integer = 11
    ''' <summary>
    ''' Equals COL_ACCIONES plus one, since the indices run from 0 to 11 without gaps; inserting a
    ''' column means renumbering the constants after it and raising this count.
    ''' </summary>
    Private Const TOTAL_COLUMNAS As Integer = 12

    ' Prefijos de documento
    Private Const PREFIJO_FACTURA As String = "F"
    Private Const PREFIJO_BOLETA As String = "B"

    ' ===================== COLORES POR ESTADO SIRE =====================
    Private ReadOnly _colorSire As New Dictionary(Of String, Color)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Keyed case-insensitively like the colour map above, so a status string gets the same entry
    ''' in both maps whatever its letter case.
    ''' </summary>
    Private ReadOnly _estadoSunat As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ' ===================== FORMULARIO PRINCIPAL =====================

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only when disposing is True, and the Nothing check
            ' skips forms that never created a container.
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            ' Placed in Finally so the base docking content is disposed even if releasing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
