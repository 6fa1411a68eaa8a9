Imports System.ComponentModel
Imports SourceGrid
Imports SourceGrid.Cells
Imports SourceGrid.Cells.Controllers
Imports SourceGrid.Cells.Editors
Imports SourceGrid.Cells.Views

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmEditarOrdenCompra
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally runs the base Dispose even if disposing the components throws, so the
        ' window's handle and child controls are still released.
        Try
            ' Components are disposed only on an explicit Dispose (disposing True). From a
            ' finalizer, other managed objects may already be gone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents lvHistorial As System.Windows.Forms.ListView

    'Variables a nivel de clase
    Dim _ordenCompra As OrdenCompraH
    Dim _repositorio As OrdenCompraRepository
    Private _bindingSourceDetalles As BindingSource
    Private _datosOriginales As OrdenCompraH
    ' Tabs de sub-entidades dentro de "Modificar" (se agrega a los existentes)
    Private _subTabImportaciones As TabControl
    Private _gridDocumentos As SourceGrid.Grid
    Private _dtDocumentos As DataTable
    Private _gridGastos As SourceGrid.Grid
    Private _btnAgregarDocumento As ToolStripButton
    Private _btnEditarDocumento As ToolStripButton
    Private _btnEliminarDocumento As ToolStripButton
    Private _btnAgregarGasto As ToolStripButton
    Private _btnEditarGasto As ToolStripButton
    Private _btnEliminarGasto As ToolStripButton
    Private _btnRefrescarImportaciones As ToolStripButton
    Private _dtGastos As DataTable
    ' Componentes del tab Recepciones (se construyen en runtime)
    Private _tabRecepciones As System.Windows.Forms.TabPage
    Private _gridRecepciones As SourceGrid.Grid
    Private _btnNuevaRecepcion As ToolStripButton
    Private _btnVerRecepcion As ToolStripButton
    Private _btnRefrescarRecepciones As ToolStripButton
    Private _tabTracking As System.Windows.Forms.TabPage
    Private _gridTracking As SourceGrid.Grid
    Private _btnNuevoTracking As ToolStripButton
    Private _btnEditarTracking As ToolStripButton
    Private _btnRefrescarTracking As ToolStripButton
    Private _btnProcesarAprobacion As System.Windows.Forms.Button
    ''' <summary>
    ''' These are the cell column indexes of sgDetalles. They must stay contiguous from 0 so they
    ''' match TOTAL_COLUMNAS.
    ''' </summary>
    Private Const COL_PRODUCTO As Integer = 0
    Private Const COL_DESCRIPCION As Integer = 1
    Private Const COL_CANT_CAJA As Integer = 2
    Private Const COL_CANTIDAD As Integer = 3
    Private Const COL_UNIDAD As Integer = 4
    Private Const COL_PRECIO As Integer = 5
    Private Const COL_IVA As Integer = 6
    Private Const COL_TOTAL As Integer = 7
    Private Const COL_ELIMINAR As Integer = 8
    ''' <summary>
    ''' This must equal the highest COL_ index above plus one (8 + 1 = 9). Adding or removing a
    ''' column means updating both.
    ''' </summary>
    Private Const TOTAL_COLUMNAS As Integer = 9
    ' Variables para el control de cambios

    Private _detalleEditando As DetalleOrden
    ''' <summary>
    ''' This is the ISO 4217 code for the Peruvian sol.
    ''' </summary>
    Private Const MONEDA_DEFAULT As String = "PEN"
    Private _txtReferenciaPI As System.Windows.Forms.TextBox
    Private _lblReferenciaPI As System.Windows.Forms.Label

    ' Codigo del Incoterm que se seleccionara por defecto cuando la OC/PI no lo tenga.
    ' 'FOB' en el catalogo actual (coincide con DITFREIGHT 'FOB').
    Private Const INCOTERM_DEFAULT_CODIGO As String = "FOB"

    'Constantes para presentación (menos importantes)
    Private Const COL_REC_ESTADO As Integer = 4 ' Columna Estado intermedio

    ' Tablas temporales para los GridView
    Private _dtRecepciones As DataTable
    ' Gestión de archivos adjuntos
    Private Shared _iconos As New Dictionary(Of String, System.Drawing.Image)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Shared across all instances and Nothing until first assigned. Code that reads it must allow
    ''' for the Nothing case.
    ''' </summary>
    Private Shared _catalogoEstados As DataTable = Nothing

    ' Constantes Doc/Gastos (mismas de frmDocumentosGastos)
    Private Const COL_TIPO As Integer = 0
    ''' <summary>
    ''' These indexes reuse 0 to 6 from the detail-grid constants. Each set is only meaningful for
    ''' its own grid.
    ''' </summary>
    Private Const COL_NUMERO As Integer = 1
    Private Const COL_FECHA As Integer = 2
    Private Const COL_RECEPCION As Integer = 3
    Private Const COL_ADJUNTO As Integer = 4
    Private Const COL_ESTADO_DOC As Integer = 5
    Private Const COL_USUARIO As Integer = 6

    Private Const COL_GASTO_CONCEPTO As Integer = 0
    Private Const COL_GASTO_TIPO As Integer = 1
    Private Const COL_GASTO_MONTO As Integer = 2
    ''' <summary>
    ''' The expense-grid indexes jump from 2 to 7, so columns 3 to 6 have no named constant here.
    ''' </summary>
    Private Const COL_GASTO_ESTADO As Integer = 7
    Private _btnValorizar As ToolStripButton
    ''' <summary>
    ''' Stored as a percentage (18, not 0.18), so it must be divided by 100 when applied. For
    ''' example, 200 × 18 / 100 = 36 of tax.
    ''' </summary>
    Private Const IGV_GENERAL As Decimal = 18

End Class
