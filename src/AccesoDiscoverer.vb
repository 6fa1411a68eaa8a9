''' <summary>
''' Discoverer de menus: lee la estructura del menu principal en runtime
''' y la inserta en tbl_modulos_catalogo para que el SUPERADMIN vea el catalogo
''' de modulos que se va poblando a medida que se agregan items de menu.
'''
''' Se basa exclusivamente en ToolStripMenuItem.Name (codigo) y .Text (descripcion).
'''
''' Items nuevos se insertan; items existentes actualizan descripcion y categoria.
''' </summary>
Public Module AccesoDiscoverer

    ''' <summary>
    ''' Recorre el MenuStrip recursivamente, inserta los items hallados en el
    ''' catalogo de modulos. Idempotente: items ya existentes no se duplican.
    ''' La categoria por defecto viene del texto del item padre.
    ''' </summary>
    Public Sub SincronizarCatalogo(menu As MenuStrip)
        Try
            If menu Is Nothing Then Return
            Dim nuevos As Integer = 0
            For Each item As ToolStripItem In menu.Items
                ' Top-level items start with no category.
                nuevos += RecorrerItem(item, "")
            Next
            ' Si se agregaron items nuevos al catalogo, asegurar SUPERADMIN con todos
            ' los permisos posibles (modulo nuevo accesible directamente).
            If nuevos > 0 Then
                ' Runs only on a sync that added items. INSERT IGNORE skips rows that collide with
                ' an existing key instead of updating them, and any error is swallowed.
                Try
                    BDTools.UpdateRegistrosS("INSERT IGNORE INTO tbl_perfiles_modulo (id_perfil, modulo, puede_ver, puede_insertar, puede_editar, puede_eliminar) " &
                                             "SELECT p.id_perfil, m.codigo, 1, 1, 1, 1 " &
                                             "  FROM tbl_perfiles_acceso p " &
                                             "  CROSS JOIN tbl_modulos_catalogo m " &
                                             " WHERE p.nombre='SUPERADMIN' AND m.activo=1")
                Catch : End Try
            End If
        Catch ex As Exception
            EventLogHelper.LogError("AccesoDiscoverer.SincronizarCatalogo", ex, Nothing)
        End Try
    End Sub

    Private Function RecorrerItem(item As ToolStripItem, categoriaPadre As String) As Integer
        Dim insertados As Integer = 0
        Dim mnu As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
        ' Separators and other non-menu items are skipped and count 0.
        If mnu Is Nothing Then Return 0

        ' Parent items are never registered themselves. Only leaves reach the catalog.
        If mnu.HasDropDownItems Then
            ' Item padre: define nueva categoria (usa el texto del padre como categoria
            ' para hijos/nietos). Si no hay texto, hereda la categoria padre.
            Dim nuevaCat As String = If(mnu.Text, "").Trim().ToUpper()
            ' A parent with blank text passes its own inherited category down.
            If nuevaCat.Length = 0 Then nuevaCat = categoriaPadre
            For Each sub_ As Object In mnu.DropDownItems
                insertados += RecorrerItem(CType(sub_, ToolStripItem), nuevaCat)
            Next
        Else
            ' Item hijo: registrar solo si tiene Name (codigo unico) y Text (descripcion).
            If String.IsNullOrWhiteSpace(mnu.Name) OrElse String.IsNullOrWhiteSpace(mnu.Text) Then
                ' Leaves without a Name have no code, and leaves without Text have no description,
                ' so neither is registered.
                Return 0
            End If
            Dim codigo As String = mnu.Name.Trim()
            Dim descripcion As String = mnu.Text.Trim()

            ' Los separadores no se registran.
            If codigo.Contains("Separator") Then Return 0

            ' The parent category is only a fallback, because CategorizarPorCodigo decides first.
            ' Top-level leaves get "OTROS".
            insertados += RegistrarSiNuevo(codigo, descripcion, If(categoriaPadre.Length > 0, categoriaPadre, "OTROS"))
        End If
        Return insertados
    End Function

    ''' <summary>
    ''' Inserta o actualiza un item del catalogo. La categoria se calcula por el
    ''' codigo (prefijo del Name). El fallback categoriaAuto se usa solo si no
    ''' matchea ninguna categoria. Devuelve 1 si el item es nuevo.
    ''' </summary>
    Private Function RegistrarSiNuevo(codigo As String, descripcion As String, categoriaAuto As String) As Integer
        Try
            Dim catFinal As String = CategorizarPorCodigo(codigo, categoriaAuto)
            ' Escape de comillas simples en los valores de las consultas.
            Dim existeObj As String = Conexion.BuscarDato(
                $"SELECT 1 FROM tbl_modulos_catalogo WHERE codigo='{codigo.Replace("'", "''")}'", 0)

            ' Any non-empty result means the code is already in the catalog.
            If existeObj IsNot Nothing AndAlso existeObj.Length > 0 Then
                ' Ya existe: actualizar descripcion + categoria por si cambio el Text
                ' del menu o la nomenclatura.
                BDTools.UpdateRegistrosS(
                    $"UPDATE tbl_modulos_catalogo SET descripcion='{descripcion.Replace("'", "''")}', " &
                    $"categoria='{catFinal.Replace("'", "''")}' WHERE codigo='{codigo.Replace("'", "''")}'")
                ' Existing items always get description and category rewritten from the current
                ' menu. They count 0, so they never trigger the SUPERADMIN grant.
                Return 0
            Else
                ' Nuevo item: insertar con orden alto para que quede al final.
                BDTools.UpdateRegistrosS(
                    "INSERT INTO tbl_modulos_catalogo (codigo, descripcion, categoria, orden, activo) " &
                    $"VALUES ('{codigo.Replace("'", "''")}', '{descripcion.Replace("'", "''")}', " &
                    $"'{catFinal.Replace("'", "''")}', 999, 1)")
                ' Only this path adds to nuevos. Any error returns 0, so a failed insert is not
                ' counted.
                Return 1
            End If
        Catch : Return 0
        End Try
    End Function

    ''' <summary>
    ''' Clasifica un menu por la nomenclatura de su nombre
    ''' -> categoria legible en el catalogo.
    ''' Orden importa: chequea sub-modulos especificos antes que los prefijos amplios.
    ''' </summary>
    Private Function CategorizarPorCodigo(codigo As String, fallback As String) As String
        ' Matching is case-insensitive through uppercasing, and the first match wins, so clause
        ' order sets the category. For example "MNUMONITORCOMPROBANTES" hits FINANZAS before the
        ' MONITOR rule.
        Dim c As String = codigo.ToUpper()
        ' RESTAURANTE: salones/mesas/preparacion/modificadores antes que generico VENTAS*
        If c.Contains("SALONES") OrElse c.Contains("MNUMESAS") OrElse c.Contains("AREASPREPARACION") OrElse c.Contains("MODIFICADORES") Then Return "RESTAURANTE"
        ' MAESTROS
        If c.StartsWith("MNUCAT_") Then Return "MAESTROS"
        ' Promotions go to VENTAS before the broader logistics and purchasing checks run.
        If c.Contains("PROMOCIONES") Then Return "VENTAS"
        ' Logistica
        If c.Contains("TRANSPEMPRESAS") OrElse c.Contains("TIPOSMOVIMIENTO") Then Return "LOGISTICA"
        ' Ventas (los Ventas* y Administrar* relacionados con pedidos tambien entran aqui)
        If c.Contains("VENTASPOS") OrElse c.Contains("VENTASERP") OrElse c.Contains("REGISTROVENTAS") OrElse c.Contains("ADMINISTRARPEDIDOS") OrElse c.Contains("PEDIDO") Then Return "VENTAS"
        If c.Contains("CONFIGAPROBACIONESOC") Then Return "SEGURIDAD"
        ' Abastecimiento
        If c.Contains("ABASTECIMIENTO") OrElse c.Contains("OCOMPRA") OrElse c.Contains("APROBACIONESOC") OrElse c.Contains("DASHBOARDOC") OrElse c.Contains("INGRESOOC") OrElse c.Contains("TRACKINGIMPORTACION") OrElse c.Contains("IMPRESIONQR") OrElse c.Contains("PROVEEDORESOC") OrElse c.Contains("CONFIGOC") OrElse c.Contains("RECEPCION") Then Return "COMPRAS"
        ' Finanzas
        If c.Contains("FINANZAS") OrElse c.Contains("REGISTROCOMPRAS") OrElse c.Contains("MONITORCOMPROBANTES") OrElse c.Contains("CUENTASXPAGAR") OrElse c.Contains("DOCUMENTOSPORCOBRAR") OrElse c.Contains("MOVIMIENTODEBANCOS") OrElse c.Contains("ENTREGASARENDIR") OrElse c.Contains("GESTORES") OrElse c.Contains("CAJACHICA") OrElse c.Contains("CASHER") OrElse c.Contains("SIRE") OrElse c.Contains("CENTROSCOSTO") OrElse c.Contains("TABLASUNAT") Then Return "FINANZAS"
        If c.Contains("COBRARVENDEDOR") OrElse c.Contains("REGENERARSTOCK") OrElse c.Contains("COMISIONESVENDEDORES") Then Return "REPORTES"
        If c.Contains("STOCKTIENDAS") Then Return "MAESTROS"
        ' Almacen & Logistica
        If c.Contains("STOCK") OrElse c.Contains("MOVIMIENTOS") OrElse c.Contains("CONTEOFISICO") OrElse c.Contains("GUIASREMISION") OrElse c.Contains("CONTROLCARGA") OrElse c.Contains("PLANIFICADORRUTAS") OrElse c.Contains("CAMIONES") OrElse c.Contains("CHOFERES") OrElse c.Contains("LOGISTICA") OrElse c.Contains("WAREHOUSE") Then Return "LOGISTICA"
        ' Recetas & Produccion
        If c.Contains("RECETA") OrElse c.Contains("PRODUCCION") Then Return "PRODUCCION"
        ' Maestros (catalogos) - chequeo amplio al final del dominio logistico
        If c.Contains("CUSTOMER") OrElse c.Contains("CLIENTE") OrElse c.Contains("VENDEDOR") OrElse c.Contains("MATERIAL") OrElse c.Contains("ARTICULO") OrElse c.Contains("ALMACEN") OrElse c.Contains("PRECIOS") OrElse c.Contains("STOCKTIENDAS") Then Return "MAESTROS"
        ' Seguridad & Accesos
        If c.Contains("PERMISOSUSUARIO") OrElse c.Contains("PERFILESACCESO") OrElse c.Contains("ROLESOC") OrElse c.Contains("CONFIGAPROBACIONESOC") OrElse c.Contains("USERS") OrElse c.Contains("USUARIO") OrElse c.Contains("CAMBIARPASS") OrElse c.Contains("SEGURIDAD") OrElse c.Contains("EMPRESA") Then Return "SEGURIDAD"
        ' Reportes (analisis/cobros/comisiones)
        If c.Contains("REPORTE") OrElse c.Contains("COBRARVENDEDOR") OrElse c.Contains("REGENERARSTOCK") OrElse c.Contains("COMISIONESVENDEDORES") Then Return "REPORTES"
        ' Configuracion tecnica & Registros - Printers, Parametros, Tareas, Herramientas
        If c.Contains("PRINTERS") OrElse c.Contains("HERRAMIENTAS") OrElse c.Contains("PARAMETROS") OrElse c.Contains("TAREAS") OrElse c.Contains("REGISTROS") Then Return "CONFIGURACION"
        ' Monitoreo
        If c.Contains("MONITOR") Then Return "MONITOR"
        ' Sin match: usar el fallback.
        Return If(String.IsNullOrWhiteSpace(fallback), "OTROS", fallback)
    End Function

End Module
