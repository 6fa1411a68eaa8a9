' Declares the controls and state of a Windows Forms form: a ToolStrip of action buttons, a
' TabControl whose first page holds a header of text boxes, combo boxes and date pickers above a
' DataGridView, and whose second page holds a few more fields, plus a StatusStrip with two labels.
' Every control field is WithEvents, so handlers in the other parts of this partial class can bind
' to it with Handles clauses. Three private fields hold a Recepcion, an OrdenCompraH and a list of
' Recepcion objects for that code to use. Dispose releases the components container before the
' base form cleans up.
Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmEditarRecepcion
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents binds Handles clauses to whatever object this field holds, so assigning a new
    ''' ToolStrip here moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnGuardar As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCancelar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnRegistrarRecepcion As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnVerificarRecepcion As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnImprimir As System.Windows.Forms.ToolStripButton
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBoxEncabezado As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PanelDatos As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtIdRecepcion As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNumeroRecepcion As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaRecepcion As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboTipoRecepcion As System.Windows.Forms.ComboBox
    Friend WithEvents PanelOC As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtNumeroOC As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtProveedor As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtEstadoOC As System.Windows.Forms.TextBox
    Friend WithEvents PanelEstado As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cboEstadoRecepcion As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtAlmacenDestino As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtUsuarioRecepcion As System.Windows.Forms.TextBox
    Friend WithEvents GroupBoxDetalles As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The eleven column fields below belong to this grid; code that reads cells by column must
    ''' match the order in which they are added to it.
    ''' </summary>
    Friend WithEvents dgvDetallesRecepcion As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBoxDocumentos As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtNumeroFactura As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaFactura As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox
    Friend WithEvents colIdDetalleRecepcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIdDetalleOC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProducto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDescripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCantidadSolicitada As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCantidadRecibida As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCantidadRechazada As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLote As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFechaCaducidad As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' This is the only combo-box column in the grid, so its cells offer a fixed list of items
    ''' rather than free text.
    ''' </summary>
    Friend WithEvents colCondiciones As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colObservaciones As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' The two status labels declared below, lblInfoOC and LblPorcentajeRecibido, sit on this strip
    ''' and are the form's only status-bar text.
    ''' </summary>
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents lblInfoOC As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnEditar As System.Windows.Forms.ToolStripButton
    Friend WithEvents LblPorcentajeRecibido As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnCancelarRecepcion As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnActualizarEstadoOC As System.Windows.Forms.ToolStripButton

    ' Objetos principales
    Private _recepcion As Recepcion
    ''' <summary>
    ''' Starts as Nothing; code that reads it before it is assigned must test for Nothing first.
    ''' </summary>
    Private _ordenCompra As OrdenCompraH
    ''' <summary>
    ''' The list is not created here, so it is Nothing until assigned and must not be enumerated
    ''' before that.
    ''' </summary>
    Private _historialRecepciones As List(Of Recepcion)

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base form is disposed even if disposing the container
        ' throws.
        Try
            ' When disposing is False the call comes from finalization, so the managed container
            ' is left alone; it can also be Nothing if no component was ever added to it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Always runs last, after the container is released, so the base Form can free its own
            ' handle and child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
