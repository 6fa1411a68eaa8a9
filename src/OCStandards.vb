Imports System.IO

''' <summary>
''' Constantes y helpers de presentación compartidos por los formularios del
''' módulo de Órdenes de Compra. Al centralizar aquí los tokens visuales y los
''' estándares de layout, los forms se mantienen alineados sin tener que copiar
''' valores por toda la UI.
''' </summary>
Public Module OCStandards

    ' ====================== Layout fijo ======================
    ''' <summary>Alto estándar de la barra de herramientas (ToolStrip) principal.
    ''' Aplicar a todos los ToolStrip principales para lograr uniformidad.</summary>
    Public Const ToolbarHeight As Integer = 27

    ''' <summary>Alto estándar del panel de título cuando existe una barra
    ''' superior (icono + título + botonera de acciones).</summary>
    Public Const HeaderPanelHeight As Integer = 40

    ''' <summary>Alto recomendado para paneles de búsqueda/filtros superiores
    ''' cuando conviven con un grid debajo.</summary>
    Public Const SearchPanelHeight As Integer = 70

    ''' <summary>Separación estándar (px) entre filas de controles dentro de un
    ''' panel de búsqueda o detalle.</summary>
    Public Const SpacingEntreFilas As Integer = 6

    ' ====================== Colores tokens ======================
    Public ReadOnly BgPanel As Color = Color.FromArgb(245, 247, 250)
    ''' <summary>
    ''' Same RGB as AcentoAzul, but the two are separate tokens, so changing one leaves the other as
    ''' it is.
    ''' </summary>
    Public ReadOnly BgHeaderAzul As Color = Color.FromArgb(12, 68, 124)
    Public ReadOnly AcentoAzul As Color = Color.FromArgb(12, 68, 124)
    Public ReadOnly TextoSecundario As Color = Color.DimGray
    Public ReadOnly TextoPrincipal As Color = Color.FromArgb(40, 40, 40)
    Public ReadOnly TextoSobreAzul As Color = Color.White
    Public ReadOnly RojoAlerta As Color = Color.FromArgb(163, 45, 45)
    Public ReadOnly VerdeOk As Color = Color.FromArgb(39, 109, 17)
    Public ReadOnly AmbarAviso As Color = Color.FromArgb(212, 130, 30)
    Public ReadOnly BordeSuave As Color = Color.FromArgb(230, 230, 230)

    ' ====================== Espaciado y tipografía ======================
    ''' <summary>Padding estándar del panel de título.</summary>
    Public ReadOnly PaddingHeader As New Padding(8, 6, 8, 6)

    ''' <summary>Padding estándar del panel de búsqueda superior.</summary>
    Public ReadOnly PaddingSearch As New Padding(8, 6, 8, 6)

    ''' <summary>Padding estándar interior de los GroupBox de cabecera/detalle.</summary>
    Public ReadOnly PaddingGroupBox As New Padding(10, 8, 10, 8)

    ''' <summary>Padding estándar para paneles de datos grandes (cabecera, detalle,
    ''' formularios largos). Espacio cómodo entre panel y controles hijos.</summary>
    Public ReadOnly PaddingPanelDatos As New Padding(12, 10, 12, 10)

    ''' <summary>Padding reducido para paneles secundarios/compactos (filtros
    ''' inline, barras delgadas).</summary>
    Public ReadOnly PaddingCompacto As New Padding(6, 4, 6, 4)

    ''' <summary>Fuente normal estándar del módulo.</summary>
    Public ReadOnly FontNormal As New Font("Segoe UI", 9.0!)

    ''' <summary>Fuente negrita para etiquetas de campos y labels importantes.</summary>
    Public ReadOnly FontBold As New Font("Segoe UI", 9.0!, FontStyle.Bold)

    ''' <summary>Fuente del título principal de cada GroupBox (sección).</summary>
    Public ReadOnly FontTituloPanel As New Font("Segoe UI", 10.0!, FontStyle.Bold)

    ''' <summary>Fuente grande para los valores KPI del tablero.</summary>
    Public ReadOnly FontKpiBig As New Font("Segoe UI", 14.0!, FontStyle.Bold)

    ''' <summary>Fuente del título principal del módulo (sobre la barra de
    ''' color azul, color blanco).</summary>
    Public ReadOnly FontHeaderAzul As New Font("Segoe UI Semibold", 13.0!, FontStyle.Bold)

    ' =========================================================
    '  CACHÉ DE ÍCONOS COMPARTIDOS
    ' =========================================================
    Private ReadOnly _iconos As New Dictionary(Of String, Image)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Aplica el estándar visual a un ToolStrip principal: sin grip,
    ''' altura fija <see cref="ToolbarHeight"/> e iconos de 20x20 px.</summary>
    Public Sub AplicarEstandarToolbar(ts As ToolStrip)
        ' A Nothing toolbar is ignored silently, like all the Aplicar helpers here.
        If ts Is Nothing Then Return
        ts.GripStyle = ToolStripGripStyle.Hidden
        ts.ImageScalingSize = New Size(20, 20)
        ' AutoSize must be off first; otherwise the ToolStrip recomputes its own height from its
        ' items and the fixed height is lost.
        ts.AutoSize = False
        ts.Height = ToolbarHeight
        ts.Padding = New Padding(0, 0, 0, 0)
    End Sub

    ''' <summary>Carga un PNG desde la carpeta Iconos junto al ejecutable con
    ''' caché, para que repetidas llamadas no vuelvan a leer del disco. Devuelve
    ''' Nothing si el archivo no existe (no se lanzan excepciones).</summary>
    Public Function Icono(nombre As String) As Image
        Dim img As Image = Nothing
        ' Lookups ignore case, and a cached Nothing counts as a hit, so a file added after a
        ' failed lookup is not found until restart.
        If _iconos.TryGetValue(nombre, img) Then Return img
        Try
            Dim ruta As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Iconos", nombre)
            If File.Exists(ruta) Then
                ' Reading all bytes first means the file on disk is not held open by the image.
                Using ms As New MemoryStream(File.ReadAllBytes(ruta))
                    Using src As Image = Image.FromStream(ms)
                        img = New Bitmap(src)
                    End Using
                End Using
            End If
        Catch
            ' Any read or decode failure ends as Nothing, which is cached like a missing file.
            img = Nothing
        End Try
        ' Every caller gets the same Image instance, so disposing it breaks every other screen
        ' that uses that icon.
        _iconos(nombre) = img
        Return img
    End Function

    ''' <summary>Configuración estándar de un panel de búsqueda superior.</summary>
    Public Sub AplicarEstandarPanelBusqueda(pnl As Panel)
        If pnl Is Nothing Then Return
        pnl.BackColor = BgPanel
        pnl.Padding = PaddingSearch
    End Sub

    ''' <summary>Configuración estándar de un panel de datos grande
    ''' (cabecera, detalle, formularios largos).</summary>
    Public Sub AplicarEstandarPanelDatos(pnl As Panel)
        If pnl Is Nothing Then Return
        pnl.BackColor = BgPanel
        pnl.Padding = PaddingPanelDatos
    End Sub

    ''' <summary>Configuración estándar de cualquier GroupBox de datos
    ''' (cabecera, detalle, totales).</summary>
    Public Sub AplicarEstandarGroupBox(gb As GroupBox)
        If gb Is Nothing Then Return
        gb.Padding = PaddingGroupBox
        ' The bold font is set before QuitarNegritaHijos so children end with an explicit normal
        ' font instead of inheriting bold. ForeColor is not reset, so children without their own
        ' colour inherit the accent.
        gb.Font = FontBold
        gb.ForeColor = AcentoAzul
        QuitarNegritaHijos(gb)
    End Sub

    ''' <summary>
    ''' Ajusta el SplitterDistance del layout típico "panel superior de filtros +
    ''' grid ancho completo", mirando a los controles hoja (no a los paneles de
    ''' agrupación) para decidir el alto. Centraliza el cálculo en un único lugar
    ''' para que todos los forms que comparten layout se comporten idénticamente.
    ''' </summary>
    ''' <param name="divisor">SplitContainer (Panel1=filtros, Panel2=grid).</param>
    ''' <param name="caja">GroupBox contenedor de los filtros.</param>
    Public Sub AjustarAltoPanelFiltros(divisor As SplitContainer, caja As GroupBox)
        If divisor Is Nothing OrElse caja Is Nothing Then Return
        Try
            Dim alto As Integer = 0
            ' Only direct children of the box are measured, and hidden ones are skipped.
            For Each c As Control In caja.Controls
                If Not c.Visible Then Continue For
                ' Si el hijo es un panel con Dock=Fill, el "fondo" real del
                ' filtro son los controles hoja dentro del panel, no el panel
                ' en sí (que ocuparía todo el área cliente de la caja).
                Dim pnl As Panel = TryCast(c, Panel)
                If pnl IsNot Nothing AndAlso pnl.Dock = DockStyle.Fill Then
                    Dim bottomHoja As Integer = 0
                    For Each k As Control In pnl.Controls
                        ' Uses the lowest bottom of the visible leaves plus its bottom margin,
                        ' so every row of filters inside the panel is counted.
                        If k.Visible Then bottomHoja = Math.Max(bottomHoja, k.Bottom + k.Margin.Bottom)
                    Next
                    alto = Math.Max(alto, bottomHoja + pnl.Padding.Vertical)
                Else
                    ' Bottom is relative to the box's client area.
                    alto = Math.Max(alto, c.Bottom)
                End If
            Next
            ' With no visible content the splitter is left untouched.
            If alto <= 0 Then Return
            ' Example: alto 100 gives 122, alto 300 gives 322 and is clamped to 220, alto 10 gives
            ' 32 and is raised to 46.
            Dim margen As Integer = alto + 22
            ' Set before SplitterDistance, which must not fall below Panel1MinSize; 30 stays under
            ' the lower clamp of 46.
            divisor.Panel1MinSize = 30
            ' The result always lies between 46 and 220 px.
            divisor.SplitterDistance = Math.Max(46, Math.Min(margen, 220))
        Catch
            ' No hay que caerse por un ajuste cosmético.
        End Try
    End Sub

    ' Recorre el árbol y deja a todos los hijos con la fuente normal, para
    ' forzar la convención "solo el título del panel va en negrita".
    Private Sub QuitarNegritaHijos(contenedor As Control)
        For Each c As Control In contenedor.Controls
            ' Every descendant, nested group boxes included, gets FontNormal; controls added later
            ' are not touched.
            c.Font = FontNormal
            If c.HasChildren Then QuitarNegritaHijos(c)
        Next
    End Sub

End Module
