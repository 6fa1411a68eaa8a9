' Declares the fields of Main, a docking pane derived from DockContent: its menu items and a few
' standalone controls. The DesignerGenerated attribute marks this part of the partial class as
' designer-managed. Menu items declared WithEvents can be bound by Handles clauses anywhere in the
' class. The Private fields at the end are not WithEvents, so any events on them need AddHandler.
Imports System.ComponentModel
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Threading
Imports System.IO.Directory
Imports RalraLio.My.Resources
Imports System.Security.Permissions
Imports System.Drawing.Drawing2D
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Qios.DevSuite.Components
Imports RalraLio.QWindow
Imports MetroFramework
Imports MetroFramework.Components
Imports RalraLio.QShare
Imports MaterialSkin
Imports MaterialSkin.Controls
Imports System.Runtime.InteropServices
Imports System.Net.NetworkInformation
Imports System.Resources
Imports System.Data.Odbc
Imports System.ServiceModel
Imports RalraLio.WSFacturacion
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Net.Http

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Main
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Holds the designer container; like any field it stays Nothing until something assigns it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these items are WithEvents, assigning a new ToolStripMenuItem to the field detaches
    ''' Handles-bound handlers from the old instance and attaches them to the new one.
    ''' </summary>
    Friend WithEvents mnuMonitorComprobantes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCuentasxPagar As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents mnuHerramientas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProduccion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecetas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProduccionLote As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCierreProduccion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuIngresoAlmacen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReporteVariaciones As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSalidasValorizadas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAjusteInventario As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAprobarAjustes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPermisosUsuario As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPermisosVenta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSegAutorizaciones As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeguridad As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccesosUsuarios As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGestionAccesos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPerfilesAcceso As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuComisionesVendedores As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFinanzasconproveedores As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFinanzasconclientes As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Same type as the fully qualified declarations above; only the spelling differs.
    ''' </summary>
    Friend WithEvents mnuTesoreria As ToolStripMenuItem
    Friend WithEvents mnuDocumentosporcobrar As ToolStripMenuItem
    Friend WithEvents mnuMovimientodebancos As ToolStripMenuItem
    Friend WithEvents mnuMantenimientoFinanzas As ToolStripMenuItem
    Friend WithEvents mnuCentrosCosto As ToolStripMenuItem
    Friend WithEvents mnuTablaSunat10 As ToolStripMenuItem
    Friend WithEvents mnuTipoCambio As ToolStripMenuItem
    Friend WithEvents mnuEntregasARendir As ToolStripMenuItem
    Friend WithEvents mnuGestores As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator

    ''' <summary>
    ''' From here on the fields are plain Private, so no Handles clause can name them, and events
    ''' such as LinkClicked must be attached with AddHandler.
    ''' </summary>
    Private tsmiCambiarEmpresa As System.Windows.Forms.ToolStripMenuItem
    Private _lnkCambiarEmpresa As System.Windows.Forms.LinkLabel
    Private _lblTopConexion As System.Windows.Forms.Label
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can touch controls
    ''' directly; it does nothing until started.
    ''' </summary>
    Private _timerCrm As System.Windows.Forms.Timer
    Private _panelPortada As System.Windows.Forms.Panel
    ''' <summary>
    ''' Unlike the other mnu fields, this item is not WithEvents, so its Click needs AddHandler.
    ''' </summary>
    Private mnuMaeRestaurante As System.Windows.Forms.ToolStripMenuItem

End Class
