''' <summary>
''' Aplica los permisos de la matriz de acceso a la interfaz (visible + habilitado).
''' Con propiedades de pantalla (Tag) al estilo Windows:
'''   acceso:clave            -> muestra/oculta segun el permiso "ver"
'''   acceso:clave:accion     -> ademas deshabilita si la accion no esta permitida
''' accion: ver | insertar | editar | eliminar.
''' Se recorre todo el arbol de controles del contenedor (pestañas, paneles,
''' GroupBox). Los ToolStrip se recorren tambien por su Items / DropDownItems.
''' Es idempotente: solo oculta o deshabilita, nunca revierte, asi que se puede
''' llamar varias veces.
''' Todo el punto de entrada va en try/catch para que nunca rompa un Load.
''' </summary>
Public Module AccesoUI

    Private Const PREFIJO As String = "acceso:"

    ''' <summary>
    ''' Recorre todo el arbol del contenedor y aplica permisos. claveBase sirve
    ''' para resolver las claves relativas (.sufijo) de formularios con pestañas
    ''' que comparten control.
    ''' </summary>
    Public Sub Aplicar(contenedor As Control, Optional claveBase As String = "")
        ' A null container returns quietly. Every failure below is logged and swallowed, so
        ' Aplicar never throws into the caller's Load.
        If contenedor Is Nothing Then Return
        Try
            Recorrer(contenedor, claveBase)
        Catch ex As Exception
            ' The logger call has its own guard, so a failing logger cannot escape either.
            Try : EventLogHelper.LogError("AccesoUI.Aplicar", ex, contenedor.Name) : Catch : End Try
        End Try
    End Sub

    Private Sub Recorrer(ctrl As Control, claveBase As String)
        For Each child As Control In ctrl.Controls
            ' The lambdas close over this local. They run inside AplicarATag before the next
            ' iteration starts.
            Dim hijo As Control = child
            AplicarATag(Convert.ToString(hijo.Tag), claveBase,
                        Sub(visible As Boolean) hijo.Visible = visible,
                        Sub(habil As Boolean) hijo.Enabled = habil)
            Dim ts As ToolStrip = TryCast(hijo, ToolStrip)
            ' ToolStrip items are not in Controls, so they need their own walk. Without it, menu
            ' and toolbar tags would be ignored.
            If ts IsNot Nothing Then RecorrerItems(ts.Items, claveBase)
            If hijo.Controls.Count > 0 Then Recorrer(hijo, claveBase)
        Next
    End Sub

    Private Sub RecorrerItems(items As ToolStripItemCollection, claveBase As String)
        For Each it As ToolStripItem In items
            Dim item As ToolStripItem = it
            AplicarATag(Convert.ToString(item.Tag), claveBase,
                        Sub(visible As Boolean) item.Visible = visible,
                        Sub(habil As Boolean) item.Enabled = habil)
            Dim mnu As ToolStripDropDownItem = TryCast(item, ToolStripDropDownItem)
            ' Children of any drop-down item (menu item, drop-down button, split button) are
            ' walked too.
            If mnu IsNot Nothing AndAlso mnu.HasDropDownItems Then RecorrerItems(mnu.DropDownItems, claveBase)
        Next
    End Sub

    ''' <summary>Aplica permisos a un control o item a partir de su Tag.</summary>
    Private Sub AplicarATag(tag As String, claveBase As String,
                            fijarVisible As Action(Of Boolean), fijarHabilitado As Action(Of Boolean))
        Dim clave As String = Nothing
        Dim accion As String = Nothing
        If Not Interpretar(tag, claveBase, clave, accion) Then Return

        ' Without "ver", the element is hidden and disabled whatever action the tag names, and the
        ' action is never checked.
        If Not PermisosHelper.PuedeVer(clave) Then
            fijarVisible.Invoke(False)
            fijarHabilitado.Invoke(False)
            Return
        End If

        ' "ver", a missing action or an unknown action adds nothing beyond the visibility check.
        ' Nothing here ever sets Visible or Enabled back to True.
        Select Case accion
            Case "insertar"
                If Not PermisosHelper.PuedeInsertar(clave) Then fijarHabilitado.Invoke(False)
            Case "editar"
                If Not PermisosHelper.PuedeEditar(clave) Then fijarHabilitado.Invoke(False)
            Case "eliminar"
                If Not PermisosHelper.PuedeEliminar(clave) Then fijarHabilitado.Invoke(False)
        End Select
    End Sub

    ''' <summary>Interpreta "acceso:clave[:accion]"; salida: False si el Tag no es de acceso.</summary>
    Private Function Interpretar(tag As String, claveBase As String, ByRef clave As String, ByRef accion As String) As Boolean
        clave = Nothing
        accion = Nothing
        ' Convert.ToString of a null Tag gives "", so untagged controls stop here.
        If String.IsNullOrWhiteSpace(tag) Then Return False
        tag = tag.Trim()
        ' The prefix match ignores case, and so does the action (it is lowercased). The key keeps
        ' its case as written.
        If Not tag.StartsWith(PREFIJO, StringComparison.OrdinalIgnoreCase) Then Return False

        Dim resto As String = tag.Substring(PREFIJO.Length).Trim()
        If resto = "" Then Return False

        ' "acceso:ventas.facturas:editar" gives key "ventas.facturas" and action "editar". Any
        ' third segment is ignored.
        Dim partes() As String = resto.Split(":"c)
        clave = partes(0).Trim()
        If partes.Length > 1 Then accion = partes(1).Trim().ToLowerInvariant()
        ' Clave relativa (.sufijo) para pestañas que comparten el control de
        ' detalle: la clave real depende de claveBase.
        If clave.StartsWith(".") AndAlso Not String.IsNullOrWhiteSpace(claveBase) Then clave = claveBase.TrimEnd("."c) & clave
        ' With no claveBase, a relative key stays as ".sufijo". Only an empty key is rejected.
        ' With claveBase "ventas." and ".detalle", TrimEnd drops the trailing dot and the result
        ' is "ventas.detalle".
        Return clave <> ""
    End Function

    ' ---- Inventario no destructivo (para pintar la matriz de accesos) ------

    ''' <summary>
    ''' Devuelve la lista de claves que figuran como "acceso:..." en el arbol
    ''' (todos los Tag, sin tocar la visibilidad).
    ''' Las claves relativas (.sufijo) se resuelven contra claveBase.
    ''' </summary>
    Public Function Inventariar(contenedor As Control, Optional claveBase As String = "") As List(Of String)
        Dim salida As New List(Of String)
        If contenedor Is Nothing Then Return salida
        Try
            ' If an exception stops the walk, the keys gathered so far are still returned.
            InventariarControles(contenedor, claveBase, salida)
        Catch ex As Exception
            Try : EventLogHelper.LogError("AccesoUI.Inventariar", ex, contenedor.Name) : Catch : End Try
        End Try
        Return salida
    End Function

    Private Sub InventariarControles(ctrl As Control, claveBase As String, salida As List(Of String))
        For Each hijo As Control In ctrl.Controls
            Dim clave As String = Nothing, accion As String = Nothing
            ' Contains keeps the list free of duplicates, in the order keys are first found.
            If Interpretar(Convert.ToString(hijo.Tag), claveBase, clave, accion) AndAlso Not salida.Contains(clave) Then
                salida.Add(clave)
            End If
            Dim ts As ToolStrip = TryCast(hijo, ToolStrip)
            If ts IsNot Nothing Then InventariarItems(ts.Items, claveBase, salida)
            If hijo.Controls.Count > 0 Then InventariarControles(hijo, claveBase, salida)
        Next
    End Sub

    Private Sub InventariarItems(items As ToolStripItemCollection, claveBase As String, salida As List(Of String))
        For Each it As ToolStripItem In items
            Dim clave As String = Nothing, accion As String = Nothing
            If Interpretar(Convert.ToString(it.Tag), claveBase, clave, accion) AndAlso Not salida.Contains(clave) Then
                salida.Add(clave)
            End If
            Dim mnu As ToolStripMenuItem = TryCast(it, ToolStripMenuItem)
            If mnu IsNot Nothing AndAlso mnu.HasDropDownItems Then InventariarItems(mnu.DropDownItems, claveBase, salida)
        Next
    End Sub

End Module
