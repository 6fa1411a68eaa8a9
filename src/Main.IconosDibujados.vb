' Draws square icons at run time with GDI+, choosing the icon by a name string that looks like an
' image file name. The single shared function works in two passes over the lowercased name. The
' first pass picks one of four flat colours and returns Nothing for any name it does not know. The
' second pass draws that name's outline strokes, fills and arcs, all laid out on a 24-unit grid
' that is scaled to the requested side. Every name accepted by the colour table has a drawing. The
' caller receives a new transparent Bitmap and owns its disposal.
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.Threading
Imports Newtonsoft.Json
Imports Qios.DevSuite.Components
Imports RalraLio.DevSuiteStyle
Imports System.Net.Mail
Imports System.Drawing.Drawing2D

Partial Public Class Main
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Returns Nothing for unrecognised names, so callers must check the result before use.
    ''' Matching ignores case, so "CFG_General.PNG" selects the same icon as "cfg_general.png". A
    ''' Nothing nombre throws when ToLowerInvariant is called on it. lado must be positive, because
    ''' the Bitmap constructor rejects a zero or negative size.
    ''' </summary>
    Private Shared Function IconoDibujado(ByVal nombre As String, ByVal lado As Integer) As Image
        ' Devuelve un icono dibujado con GDI+ como tile limpio de color plano
        Dim clrAzul  As Color = Color.FromArgb(37, 99, 145)   ' #256391
        ' The four palette colours are shared across icons, and one colour can serve several
        ' names. clrAzul is also used directly for the coin in the finance icons, whatever their
        ' main colour is.
        Dim clrTeal  As Color = Color.FromArgb(13, 110, 106)  ' #0D6E6A
        Dim clrNaranja As Color = Color.FromArgb(217, 143, 20) ' #D98F14
        Dim clrMorado  As Color = Color.FromArgb(124, 58, 180) ' #7C3AB4

        ' Created outside any Using block so it can outlive the Graphics and be returned. The
        ' two-argument Bitmap constructor gives a 32-bit ARGB surface, which is what lets
        ' Clear(Color.Transparent) leave a see-through background.
        Dim bmp As New Bitmap(lado, lado)
        Using g As Graphics = Graphics.FromImage(bmp)
            ' Antialiasing matters here because most shapes are thin diagonals and curves at small
            ' pixel sizes.
            g.SmoothingMode    = SmoothingMode.AntiAlias
            g.Clear(Color.Transparent)

            ' Every coordinate below is written on a 24 by 24 grid and multiplied by sc. For lado
            ' = 32, sc ≈ 1.333, so grid x 18 lands at pixel 24. For lado = 24 the drawing is
            ' one-to-one.
            Dim sc As Single = lado / 24.0F
            ' cx serves as both the horizontal and the vertical centre, which holds only because
            ' the bitmap is square.
            Dim cx As Single = lado / 2.0F
            ' Stroke width scales with the icon but never drops below 1.5 px. lado = 16 gives 1.8
            ' × 0.667 = 1.2, which is raised to 1.5; lado = 32 gives 2.4.
            Dim sw As Single = Math.Max(1.5F, 1.8F * sc)

            ' Color del icono
            Dim clr As Color
            ' This first pass only assigns the colour and filters names. An unknown name leaves
            ' here before any drawing, so clr is always set by the time the pen is built.
            Select Case nombre.ToLowerInvariant()
                Case "cfg_configuracion.png"
                    clr = clrAzul
                Case "cfg_general.png"
                    clr = clrAzul
                Case "cfg_comercial.png"
                    clr = clrTeal
                Case "cfg_logistica.png"
                    clr = clrNaranja
                Case "cfg_finanzas.png"
                    clr = clrTeal
                Case "vta_promociones.png"
                    clr = clrMorado
                Case "cfg_areas_preparacion.png"
                    clr = clrNaranja
                Case "cfg_salones.png"
                    clr = clrAzul
                Case "cfg_mesas.png"
                    clr = clrTeal
                Case "cfg_monitor_cocina.png"
                    clr = clrNaranja
                Case "cfg_modificadores.png"
                    clr = clrMorado
                Case "mnu_monitor_sunat.png"
                    clr = clrAzul
                Case "mnu_comprobantes.png"
                    clr = clrTeal
                Case "mnu_cerrar_sesion.png"
                    clr = clrNaranja
                Case "mnu_cambiar_empresa.png"
                    clr = clrAzul
                Case "cfg_seguridad.png"
                    clr = clrMorado
                Case "fin_tipocambio.png"
                    clr = clrTeal
                Case "fin_tesoreria.png"
                    clr = clrTeal
                Case "menu_seguridad.png"
                    clr = clrMorado
                Case "sec_accesos.png"
                    clr = clrAzul
                Case "sec_gestion_accesos.png"
                    clr = clrAzul
                Case "sec_perfiles.png"
                    clr = clrTeal
                Case "sec_permisos.png"
                    clr = clrMorado
                Case "sec_series.png"
                    clr = clrNaranja
                Case "par_password.png"
                    clr = clrAzul
                Case "par_pin.png"
                    clr = clrTeal
                Case "ventas_rvie.png"
                    clr = clrTeal
                Case "vta_cupon.png"
                    clr = clrMorado
                Case "vta_cupon_reporte.png"
                    clr = clrMorado
                Case "cfg_servidor.png"
                    clr = clrAzul
                Case "cfg_dispositivos.png"
                    clr = clrTeal
                Case "cfg_certificados.png"
                    clr = clrMorado
                Case "cfg_tipos_movimiento.png"
                    clr = clrNaranja
                Case "mnu_reparar_impresion.png"
                    clr = clrAzul
                Case "mnu_bloquear.png"
                    clr = clrNaranja
                Case Else
                    ' The Bitmap has to be disposed by hand, because it is not returned on this
                    ' path. Graphics g is still disposed by its Using block as the Return leaves
                    ' it.
                    bmp.Dispose() : Return Nothing
            End Select

            ' Main pen used by most shapes. Round caps and joins soften line ends and polyline
            ' corners. Thinner, dashed or arrow-capped pens are created inside individual cases
            ' and disposed there.
            Using pn As New Pen(clr, sw)
                pn.StartCap = LineCap.Round : pn.EndCap = LineCap.Round : pn.LineJoin = LineJoin.Round

                ' Second pass draws the shape. A name must appear in both Select blocks: listed
                ' only in the first, it would yield a blank tinted-nothing tile; listed only here,
                ' it is rejected above. Names that share a Case here share a drawing.
                Select Case nombre.ToLowerInvariant()

                    Case "cfg_configuracion.png"
                        ' Rueda dentada
                        Dim rOut As Single = 7.2F * sc
                        ' Outer ring radius 7.2, hub radius 2.6 and tooth tip radius 10.2 grid
                        ' units. At lado 24 the ring spans 4.8 to 19.2 and the teeth reach from
                        ' 1.8 to 22.2.
                        Dim rIn  As Single = 2.6F * sc
                        Dim rTeeth As Single = 10.2F * sc
                        g.DrawEllipse(pn, cx - rOut, cx - rOut, rOut * 2, rOut * 2)
                        g.DrawEllipse(pn, cx - rIn,  cx - rIn,  rIn  * 2, rIn  * 2)
                        ' Eight teeth spaced π/4 radians apart, each a radial stroke from the ring
                        ' out to rTeeth. i = 2 gives 90°, a tooth pointing straight down, since
                        ' GDI+ y grows downward.
                        For i As Integer = 0 To 7
                            Dim ang As Double = i * Math.PI / 4
                            g.DrawLine(pn, cx + CSng(Math.Cos(ang)) * rOut, cx + CSng(Math.Sin(ang)) * rOut, _
                                           cx + CSng(Math.Cos(ang)) * rTeeth, cx + CSng(Math.Sin(ang)) * rTeeth)
                        Next

                    Case "cfg_general.png"
                        ' Hoja con filas de parámetros
                        g.DrawRectangle(pn, 5 * sc, 4 * sc, 14 * sc, 16 * sc)
                        ' Three rows 4 units apart and two columns 5 units apart of short 2.2-unit
                        ' dashes inside the sheet. Row 2, column 1 starts at grid point (13,
                        ' 15.5).
                        For row As Integer = 0 To 2
                            For col As Integer = 0 To 1
                                Dim px2 As Single = 8 * sc + col * 5 * sc
                                Dim py2 As Single = 7.5F * sc + row * 4 * sc
                                g.DrawLine(pn, px2, py2, px2 + 2.2F * sc, py2)
                            Next
                        Next

                    Case "cfg_certificados.png"
                        ' Medalla con cintas
                        Dim sy As Single = 9 * sc
                        Dim sr As Single = 5 * sc
                        g.DrawEllipse(pn, cx - sr, sy - sr, sr * 2, sr * 2)
                        g.DrawEllipse(pn, cx - 2.2F * sc, sy - 2.2F * sc, 4.4F * sc, 4.4F * sc)
                        g.DrawLines(pn, New PointF() {
                            New PointF(cx - 2.8F * sc, sy + 3.6F * sc),
                            New PointF(cx - 3.6F * sc, 21 * sc),
                            New PointF(cx - 1.2F * sc, 19 * sc)
                        })
                        g.DrawLines(pn, New PointF() {
                            New PointF(cx + 2.8F * sc, sy + 3.6F * sc),
                            New PointF(cx + 3.6F * sc, 21 * sc),
                            New PointF(cx + 1.2F * sc, 19 * sc)
                        })

                    Case "mnu_reparar_impresion.png"
                        ' Impresora: bandeja, cuerpo y papel
                        g.DrawRectangle(pn, 7 * sc, 3 * sc, 10 * sc, 5 * sc)
                        g.DrawRectangle(pn, 3 * sc, 8 * sc, 18 * sc, 9 * sc)
                        g.DrawLines(pn, New PointF() {
                            New PointF(7 * sc, 17 * sc),
                            New PointF(7 * sc, 21 * sc),
                            New PointF(17 * sc, 21 * sc),
                            New PointF(17 * sc, 17 * sc)
                        })
                        g.DrawLine(pn, 17.2F * sc, 11.4F * sc, 18 * sc, 11.4F * sc)

                    Case "cfg_tipos_movimiento.png"
                        ' Entrada y salida paralelas
                        g.DrawLine(pn, 3.6F * sc, 8 * sc, 19.6F * sc, 8 * sc)
                        g.DrawLines(pn, New PointF() {
                            New PointF(15.2F * sc, 3.8F * sc),
                            New PointF(19.6F * sc, 8 * sc),
                            New PointF(15.2F * sc, 12.2F * sc)
                        })
                        g.DrawLine(pn, 20.4F * sc, 16 * sc, 4.4F * sc, 16 * sc)
                        g.DrawLines(pn, New PointF() {
                            New PointF(8.8F * sc, 11.8F * sc),
                            New PointF(4.4F * sc, 16 * sc),
                            New PointF(8.8F * sc, 20.2F * sc)
                        })

                    Case "cfg_comercial.png"
                        ' Etiqueta de precio
                        g.DrawPolygon(pn, New PointF() {
                            New PointF(3.4F * sc, 12.6F * sc),
                            New PointF(12.2F * sc, 3.8F * sc),
                            New PointF(20.4F * sc, 3.8F * sc),
                            New PointF(20.4F * sc, 12 * sc),
                            New PointF(11.6F * sc, 20.8F * sc)
                        })
                        ' The small circle sits near the square end of the tag, spanning 15.9 to
                        ' 18.6 horizontally and 6.7 to 9.4 vertically.
                        g.DrawEllipse(pn, 15.9F * sc, 6.7F * sc, 2.7F * sc, 2.7F * sc)

                    Case "cfg_logistica.png"
                        ' Caja cerrada
                        g.DrawRectangle(pn, 3.6F * sc, 7.4F * sc, 16.8F * sc, 12.6F * sc)
                        ' The horizontal line marks a band at the top of the box and the short
                        ' vertical at x 12 divides it. The trapezoid above runs from the box top
                        ' at y 7.4 up to y 4, narrowing to x 7..17.
                        g.DrawLine(pn, 3.6F * sc, 11.6F * sc, 20.4F * sc, 11.6F * sc)
                        g.DrawLine(pn, 12 * sc, 7.4F * sc, 12 * sc, 11.6F * sc)
                        g.DrawPolygon(pn, New PointF() {
                            New PointF(7 * sc, 4 * sc),
                            New PointF(17 * sc, 4 * sc),
                            New PointF(20.4F * sc, 7.4F * sc),
                            New PointF(3.6F * sc, 7.4F * sc)
                        })

                    ' Both names draw the same note and coin. The note uses the case colour, but
                    ' the coin always uses clrAzul, so these are the only two-tone icons.
                    Case "cfg_finanzas.png", "fin_tipocambio.png"
                        ' Billete y moneda
                        g.DrawRectangle(pn, 2.8F * sc, 7 * sc, 14.8F * sc, 9.4F * sc)
                        g.DrawEllipse(pn, 8 * sc, 9.4F * sc, 4.4F * sc, 4.4F * sc)
                        Using pn2 As New Pen(clrAzul, sw)
                            g.DrawEllipse(pn2, 13.6F * sc, 11.6F * sc, 7.6F * sc, 7.6F * sc)
                            g.DrawLine(pn2, 17.4F * sc, 13.4F * sc, 17.4F * sc, 17.4F * sc)
                        End Using

                    Case "fin_tesoreria.png"
                        ' Banco clásico
                        g.DrawPolygon(pn, New PointF() {
                            New PointF(2.6F * sc, 9.4F * sc),
                            New PointF(12 * sc, 3.4F * sc),
                            New PointF(21.4F * sc, 9.4F * sc)
                        })
                        ' Four columns 4.4 units apart stand between the roof base at 9.4 and the
                        ' two step lines at 18.4 and 20.8.
                        For Each xColumna As Single In {5.4F, 9.8F, 14.2F, 18.6F}
                            g.DrawLine(pn, xColumna * sc, 10.8F * sc, xColumna * sc, 18.2F * sc)
                        Next
                        g.DrawLine(pn, 2.6F * sc, 18.4F * sc, 21.4F * sc, 18.4F * sc)
                        g.DrawLine(pn, 3.8F * sc, 20.8F * sc, 20.2F * sc, 20.8F * sc)

                    Case "cfg_areas_preparacion.png"
                        ' Olla con vapor
                        Dim swCuerpo As Single = sw * 1.05F
                        Using pnFuente As New Pen(clr, sw * 0.85F)
                            pnFuente.StartCap = LineCap.Round : pnFuente.EndCap = LineCap.Round
                            For Each xBase As Single In {9.0F, 15.0F}
                                Dim puntosCinta As New List(Of PointF)()
                                ' Each steam wisp is 25 points tracing one full sine period. t
                                ' runs from 0 to 1, x swings ±1.5 units around xBase and y rises
                                ' from 9.2 to 2.8. At i = 6, t = 0.25, giving the point (xBase +
                                ' 1.5, 7.6).
                                For i As Integer = 0 To 24
                                    Dim t As Double = i / 24.0
                                    puntosCinta.Add(New PointF((xBase + CSng(Math.Sin(t * Math.PI * 2)) * 1.5F) * sc, CSng(9.2 - t * 6.4) * sc))
                                Next
                                g.DrawLines(pnFuente, puntosCinta.ToArray())
                            Next
                        End Using
                        ' The pot body is a trapezoid narrowing from 12 units wide at the rim (y
                        ' 13) to 9.6 units at the base (y 20.5).
                        g.DrawPolygon(pn, New PointF() {
                            New PointF(6 * sc, 13 * sc),
                            New PointF(18 * sc, 13 * sc),
                            New PointF(16.8F * sc, 20.5F * sc),
                            New PointF(7.2F * sc, 20.5F * sc)
                        })
                        Using pnBorde As New Pen(clr, swCuerpo)
                            ' The rim line overhangs the body by 1.8 units on each side, where the
                            ' handle arcs begin.
                            g.DrawLine(pnBorde, 4.2F * sc, 13 * sc, 19.8F * sc, 13 * sc)
                        End Using
                        ' GDI+ measures arc angles clockwise from the positive x axis. So start 90
                        ' with sweep 180 draws the left half of a circle, and start 270 with sweep
                        ' 180 draws the right half.
                        g.DrawArc(pn, 2 * sc, 13.6F * sc, 4.2F * sc, 4.2F * sc, 90, 180)
                        g.DrawArc(pn, 17.8F * sc, 13.6F * sc, 4.2F * sc, 4.2F * sc, 270, 180)

                    Case "cfg_salones.png"
                        ' Salón con techo
                        g.DrawLine(pn, 5 * sc, 5.6F * sc, 15 * sc, 5.6F * sc)
                        g.DrawLine(pn, 3.6F * sc, 8.4F * sc, 16.4F * sc, 8.4F * sc)
                        g.DrawRectangle(pn, 2.4F * sc, 11 * sc, 19.2F * sc, 9.6F * sc)
                        ' Alpha 46 of 255 gives a faint tint of the icon colour. The fill is
                        ' painted after the outline, so it also lightly covers the inner half of
                        ' the stroke.
                        Using bh As New SolidBrush(Color.FromArgb(46, clr))
                            g.FillRectangle(bh, 2.4F * sc, 11 * sc, 19.2F * sc, 9.6F * sc)
                        End Using

                    Case "cfg_seguridad.png"
                        ' Candado relleno
                        g.DrawArc(pn, 7.4F * sc, 3.6F * sc, 9.2F * sc, 9.2F * sc, 180, 180)
                        g.DrawLine(pn, 7.4F * sc, 8.2F * sc, 7.4F * sc, 11 * sc)
                        g.DrawLine(pn, 16.6F * sc, 8.2F * sc, 16.6F * sc, 11 * sc)
                        g.DrawRectangle(pn, 4.6F * sc, 11 * sc, 14.8F * sc, 9.4F * sc)
                        Using bh2 As New SolidBrush(Color.FromArgb(46, clr))
                            g.FillRectangle(bh2, 4.6F * sc, 11 * sc, 14.8F * sc, 9.4F * sc)
                        End Using
                        ' The keyhole circle is centred at x 12, the middle of the body.
                        g.DrawEllipse(pn, 10.7F * sc, 14.4F * sc, 2.6F * sc, 2.6F * sc)

                    Case "cfg_monitor_cocina.png"
                        ' Monitor con rótulos sobre pie
                        g.DrawRectangle(pn, 2.6F * sc, 4 * sc, 18.8F * sc, 12.4F * sc)
                        ' The two screen lines use a pen 20% thinner than the frame and have
                        ' different lengths, 8.2 and 5.4 units.
                        Using pnPantalla As New Pen(clr, sw * 0.8F)
                            pnPantalla.StartCap = LineCap.Round : pnPantalla.EndCap = LineCap.Round
                            g.DrawLine(pnPantalla, 5.8F * sc, 8.6F * sc, 14 * sc, 8.6F * sc)
                            g.DrawLine(pnPantalla, 5.8F * sc, 12 * sc, 11.2F * sc, 12 * sc)
                        End Using
                        ' Stand and foot hang below the screen's bottom edge at y 16.4.
                        g.DrawLine(pn, 12 * sc, 16.4F * sc, 12 * sc, 19.4F * sc)
                        g.DrawLine(pn, 7.6F * sc, 19.6F * sc, 16.4F * sc, 19.6F * sc)

                    Case "cfg_mesas.png"
                        ' Mesa redonda con sillas
                        g.DrawEllipse(pn, 7 * sc, 7 * sc, 10 * sc, 10 * sc)
                        g.DrawArc(pn, 2.2F * sc, 9.4F * sc, 4 * sc, 5.2F * sc, 90, 180)
                        g.DrawArc(pn, 17.8F * sc, 9.4F * sc, 4 * sc, 5.2F * sc, 270, 180)
                        g.DrawArc(pn, 9.4F * sc, 2.2F * sc, 5.2F * sc, 4 * sc, 180, 180)
                        g.DrawArc(pn, 9.4F * sc, 17.8F * sc, 5.2F * sc, 4 * sc, 0, 180)

                    Case "cfg_modificadores.png"
                        ' Lista de opciones con casillas
                        Using pnOpcion As New Pen(clr, sw * 0.85F)
                            pnOpcion.StartCap = LineCap.Round : pnOpcion.EndCap = LineCap.Round
                            For Each yOpcion As Single In {6.4F, 12, 17.6F}
                                g.DrawLine(pnOpcion, 11.2F * sc, yOpcion * sc, 20.6F * sc, yOpcion * sc)
                            Next
                            For Each yCaja As Single In {12, 17.6F}
                                ' Subtracting 2.4 centres each 4.8-unit box on its option line:
                                ' for y 12 the box spans 9.6 to 14.4. The first box, 4 to 8.8, is
                                ' centred on 6.4 in the same way.
                                g.DrawRectangle(pnOpcion, 3 * sc, (yCaja - 2.4F) * sc, 4.8F * sc, 4.8F * sc)
                            Next
                        End Using
                        g.DrawRectangle(pn, 3 * sc, 4 * sc, 4.8F * sc, 4.8F * sc)
                        Using bh3 As New SolidBrush(Color.FromArgb(46, clr))
                            g.FillRectangle(bh3, 3 * sc, 4 * sc, 4.8F * sc, 4.8F * sc)
                        End Using
                        ' The tick stays inside the first box, between x 4.1 and 6.9.
                        g.DrawLines(pn, New PointF() {
                            New PointF(4.1F * sc, 6.4F * sc),
                            New PointF(5.2F * sc, 7.5F * sc),
                            New PointF(6.9F * sc, 4.9F * sc)
                        })

                    Case "mnu_monitor_sunat.png"
                        ' Escudo con visto bueno
                        g.DrawLines(pn, New PointF() {
                            New PointF(12 * sc, 3.2F * sc),
                            New PointF(20 * sc, 6.4F * sc),
                            New PointF(20 * sc, 12 * sc)
                        })
                        ' The shield's bottom is two quarter arcs of one ellipse centred at (12,
                        ' 13.6). Start 0 sweep 90 gives the lower right quarter and start 90 sweep
                        ' 90 the lower left, meeting at (12, 20.8).
                        g.DrawArc(pn, 3.4F * sc, 6.4F * sc, 17.2F * sc, 14.4F * sc, 0, 90)
                        g.DrawArc(pn, 3.4F * sc, 6.4F * sc, 17.2F * sc, 14.4F * sc, 90, 90)
                        g.DrawLines(pn, New PointF() {
                            New PointF(12 * sc, 3.2F * sc),
                            New PointF(4 * sc, 6.4F * sc),
                            New PointF(4 * sc, 12 * sc)
                        })
                        ' The tick runs from the left, down to its low point at (11, 15.2), then
                        ' up to the right.
                        g.DrawLines(pn, New PointF() {
                            New PointF(8.2F * sc, 12.4F * sc),
                            New PointF(11 * sc, 15.2F * sc),
                            New PointF(16.2F * sc, 9.4F * sc)
                        })

                    Case "mnu_comprobantes.png"
                        ' Comprobantes superpuestos
                        g.DrawRectangle(pn, 3 * sc, 3 * sc, 12 * sc, 15 * sc)
                        ' Only the front sheet is tinted, at alpha 38. Its three lines are drawn
                        ' after the fill, so the fill does not veil them.
                        g.DrawRectangle(pn, 8 * sc, 6.4F * sc, 12 * sc, 15 * sc)
                        Using bh4 As New SolidBrush(Color.FromArgb(38, clr))
                            g.FillRectangle(bh4, 8 * sc, 6.4F * sc, 12 * sc, 15 * sc)
                        End Using
                        Using pnLineas As New Pen(clr, sw * 0.8F)
                            pnLineas.StartCap = LineCap.Round : pnLineas.EndCap = LineCap.Round
                            For Each yLinea As Single In {10.6F, 14, 17.4F}
                                g.DrawLine(pnLineas, 10.6F * sc, yLinea * sc, 17.4F * sc, yLinea * sc)
                            Next
                        End Using

                    Case "mnu_cerrar_sesion.png"
                        ' Puerta con flecha de salida
                        g.DrawLines(pn, New PointF() {
                            New PointF(13 * sc, 4 * sc),
                            New PointF(5 * sc, 4 * sc),
                            New PointF(5 * sc, 20 * sc),
                            New PointF(13 * sc, 20 * sc)
                        })
                        ' The arrow shaft starts inside the door outline at x 10.6 and exits past
                        ' its open right side to the tip at 20.4.
                        g.DrawLine(pn, 10.6F * sc, 12 * sc, 20.4F * sc, 12 * sc)
                        g.DrawLines(pn, New PointF() {
                            New PointF(17 * sc, 8.6F * sc),
                            New PointF(20.4F * sc, 12 * sc),
                            New PointF(17 * sc, 15.4F * sc)
                        })

                    Case "mnu_cambiar_empresa.png"
                        ' Dos edificios con flechas de intercambio
                        g.DrawRectangle(pn, 2.6F * sc, 7 * sc, 7.4F * sc, 13.4F * sc)
                        g.DrawRectangle(pn, 14 * sc, 4 * sc, 7.4F * sc, 16.4F * sc)
                        Using pnFlecha As New Pen(clr, sw * 0.85F)
                            ' ArrowAnchor on the end cap puts each head at the line's end point.
                            ' The upper arrow therefore points right toward the taller building
                            ' and the lower one points left; the start caps stay flat.
                            pnFlecha.EndCap = LineCap.ArrowAnchor
                            g.DrawLine(pnFlecha, 10.6F * sc, 10 * sc, 13.4F * sc, 10 * sc)
                            g.DrawLine(pnFlecha, 13.4F * sc, 14 * sc, 10.6F * sc, 14 * sc)
                        End Using

                    Case "vta_promociones.png"
                        ' Signo de porcentaje
                        g.DrawEllipse(pn, 4 * sc, 4 * sc, 5.2F * sc, 5.2F * sc)
                        g.DrawEllipse(pn, 14.8F * sc, 14.8F * sc, 5.2F * sc, 5.2F * sc)
                        g.DrawLine(pn, 19.4F * sc, 4.6F * sc, 4.6F * sc, 19.4F * sc)

                    Case "menu_seguridad.png"
                        ' Candado
                        g.DrawArc(pn, 7.4F * sc, 3.6F * sc, 9.2F * sc, 9.2F * sc, 180, 180)
                        g.DrawLine(pn, 7.4F * sc, 8.2F * sc, 7.4F * sc, 11 * sc)
                        g.DrawLine(pn, 16.6F * sc, 8.2F * sc, 16.6F * sc, 11 * sc)
                        g.DrawRectangle(pn, 4.6F * sc, 11 * sc, 14.8F * sc, 9.4F * sc)
                        g.DrawEllipse(pn, 10.7F * sc, 14.4F * sc, 2.6F * sc, 2.6F * sc)

                    Case "par_password.png", "sec_accesos.png"
                        ' Llave
                        g.DrawEllipse(pn, 3.8F * sc, 8 * sc, 7.2F * sc, 7.2F * sc)
                        g.DrawLine(pn, 10.6F * sc, 11.6F * sc, 20.2F * sc, 11.6F * sc)
                        g.DrawLine(pn, 17.4F * sc, 11.6F * sc, 17.4F * sc, 15.2F * sc)
                        g.DrawLine(pn, 20.2F * sc, 11.6F * sc, 20.2F * sc, 14.6F * sc)

                    Case "par_pin.png"
                        ' Teclado numérico
                        g.DrawRectangle(pn, 5 * sc, 3.6F * sc, 14 * sc, 16.8F * sc)
                        ' A 3 by 3 grid of dots, with columns 4 units apart and rows 4.4 apart.
                        ' Each dot centre is (8 + 4·col, 7.6 + 4.4·fila), so the bottom right dot
                        ' is at (16, 16.4).
                        For fila As Integer = 0 To 2
                            For col As Integer = 0 To 2
                                Dim px3 As Single = (8 + col * 4) * sc
                                Dim py3 As Single = (7.6F + fila * 4.4F) * sc
                                g.DrawEllipse(pn, px3 - 0.9F * sc, py3 - 0.9F * sc, 1.8F * sc, 1.8F * sc)
                            Next
                        Next

                    Case "sec_gestion_accesos.png"
                        ' Dos personas
                        g.DrawEllipse(pn, 4.4F * sc, 5.6F * sc, 4.2F * sc, 4.2F * sc)
                        g.DrawArc(pn, 2.6F * sc, 11 * sc, 7.8F * sc, 7 * sc, 180, 180)
                        g.DrawEllipse(pn, 12.4F * sc, 7.2F * sc, 4.6F * sc, 4.6F * sc)
                        g.DrawArc(pn, 10.2F * sc, 13.2F * sc, 9 * sc, 7.6F * sc, 180, 180)

                    Case "sec_perfiles.png"
                        ' Ficha de perfil
                        g.DrawRectangle(pn, 3.4F * sc, 5 * sc, 17.2F * sc, 14 * sc)
                        g.DrawEllipse(pn, 6 * sc, 8 * sc, 4 * sc, 4 * sc)
                        g.DrawArc(pn, 5 * sc, 12.4F * sc, 6 * sc, 5.2F * sc, 180, 180)
                        g.DrawLine(pn, 13 * sc, 9 * sc, 18.2F * sc, 9 * sc)
                        g.DrawLine(pn, 13 * sc, 12 * sc, 18.2F * sc, 12 * sc)
                        g.DrawLine(pn, 13 * sc, 15 * sc, 16.4F * sc, 15 * sc)

                    Case "sec_permisos.png"
                        ' Escudo con visto bueno
                        g.DrawLine(pn, 12 * sc, 3 * sc, 19 * sc, 6 * sc)
                        g.DrawLine(pn, 19 * sc, 6 * sc, 19 * sc, 12 * sc)
                        g.DrawLine(pn, 19 * sc, 12 * sc, 12 * sc, 20.6F * sc)
                        g.DrawLine(pn, 12 * sc, 20.6F * sc, 5 * sc, 12 * sc)
                        g.DrawLine(pn, 5 * sc, 12 * sc, 5 * sc, 6 * sc)
                        g.DrawLine(pn, 5 * sc, 6 * sc, 12 * sc, 3 * sc)
                        g.DrawLine(pn, 8.8F * sc, 11.6F * sc, 11.2F * sc, 14.2F * sc)
                        g.DrawLine(pn, 11.2F * sc, 14.2F * sc, 15.6F * sc, 8.6F * sc)

                    Case "sec_series.png"
                        ' Lista con viñetas
                        For fila As Integer = 0 To 2
                            Dim yLinea As Single = (6.5F + fila * 5.2F) * sc
                            g.DrawEllipse(pn, 4.8F * sc, yLinea - 0.8F * sc, 1.8F * sc, 1.8F * sc)
                            g.DrawLine(pn, 9 * sc, yLinea, 19.2F * sc, yLinea)
                        Next

                    Case "ventas_rvie.png"
                        ' Registro con renglones y visto bueno
                        g.DrawRectangle(pn, 4.6F * sc, 3 * sc, 12 * sc, 16.4F * sc)
                        g.DrawLine(pn, 7.2F * sc, 7.2F * sc, 14 * sc, 7.2F * sc)
                        g.DrawLine(pn, 7.2F * sc, 10.4F * sc, 14 * sc, 10.4F * sc)
                        g.DrawLine(pn, 7.2F * sc, 13.6F * sc, 11.4F * sc, 13.6F * sc)
                        g.DrawLine(pn, 12.6F * sc, 16.2F * sc, 15.2F * sc, 19 * sc)
                        g.DrawLine(pn, 15.2F * sc, 19 * sc, 20.4F * sc, 12.6F * sc)

                    Case "vta_cupon.png"
                        ' Cupón descuento con muesca lateral
                        g.DrawRectangle(pn, 3 * sc, 6.4F * sc, 18 * sc, 11.2F * sc)
                        ' The semicircular notches are centred on the top edge (4.9 + 1.5 = 6.4)
                        ' and bottom edge (16.1 + 1.5 = 17.6) at x 13.6 + 1.5 = 15.1, the same x
                        ' as the dashed line.
                        g.DrawArc(pn, 13.6F * sc, 4.9F * sc, 3 * sc, 3 * sc, 90, 180)
                        g.DrawArc(pn, 13.6F * sc, 16.1F * sc, 3 * sc, 3 * sc, 270, 180)
                        Using pnCorte As New Pen(clr, sw * 0.9F)
                            ' The dashed pen keeps flat caps, because only the main pen sets round
                            ' caps.
                            pnCorte.DashStyle = DashStyle.Dash
                            g.DrawLine(pnCorte, 15.1F * sc, 6.4F * sc, 15.1F * sc, 17.6F * sc)
                        End Using
                        g.DrawEllipse(pn, 5.6F * sc, 9 * sc, 5.4F * sc, 5.4F * sc)

                    Case "vta_cupon_reporte.png"
                        ' Estadística de barras
                        g.DrawLine(pn, 4.4F * sc, 4 * sc, 4.4F * sc, 19.6F * sc)
                        g.DrawLine(pn, 4.4F * sc, 19.6F * sc, 20.6F * sc, 19.6F * sc)
                        ' Because GDI+ y grows downward, each bar's top is baseEje minus its
                        ' height. The loop bound 0 To 3 must match the four entries of
                        ' alturasBarra. Bar 3 sits at x 7 + 3 × 3.4 = 17.2, with its top at 19.6 −
                        ' 12.5 = 7.1.
                        Dim baseEje As Single = 19.6F * sc
                        Dim alturasBarra As Single() = {6, 10, 4.5F, 12.5F}
                        For iBarra As Integer = 0 To 3
                            Dim xBarra As Single = (7 + iBarra * 3.4F) * sc
                            g.DrawRectangle(pn, xBarra, baseEje - alturasBarra(iBarra) * sc, 2.2F * sc, alturasBarra(iBarra) * sc)
                        Next

                    Case "cfg_servidor.png"
                        ' Servidor de dos bahías
                        g.DrawRectangle(pn, 4 * sc, 4.2F * sc, 16 * sc, 6.6F * sc)
                        g.DrawRectangle(pn, 4 * sc, 13.2F * sc, 16 * sc, 6.6F * sc)
                        ' The dots are filled with the full, opaque colour. Each is centred
                        ' vertically in its bay (6.5 + 1 = 7.5 and 15.5 + 1 = 16.5), level with
                        ' the line beside it.
                        Using bh5 As New SolidBrush(clr)
                            g.FillEllipse(bh5, 6.4F * sc, 6.5F * sc, 2 * sc, 2 * sc)
                            g.FillEllipse(bh5, 6.4F * sc, 15.5F * sc, 2 * sc, 2 * sc)
                        End Using
                        g.DrawLine(pn, 10.6F * sc, 7.5F * sc, 17.2F * sc, 7.5F * sc)
                        g.DrawLine(pn, 10.6F * sc, 16.5F * sc, 17.2F * sc, 16.5F * sc)

                    Case "cfg_dispositivos.png"
                        ' Teléfono móvil con pantalla
                        g.DrawRectangle(pn, 5 * sc, 3 * sc, 14 * sc, 18 * sc)
                        g.DrawLine(pn, 10.5F * sc, 18.4F * sc, 13.5F * sc, 18.4F * sc)
                        ' Four filled 2.4-unit squares form a 2 by 2 grid inside the phone
                        ' outline, above the short line at y 18.4.
                        Using bh6 As New SolidBrush(clr)
                            g.FillRectangle(bh6, 8 * sc, 6.5F * sc, 2.4F * sc, 2.4F * sc)
                            g.FillRectangle(bh6, 13.6F * sc, 6.5F * sc, 2.4F * sc, 2.4F * sc)
                            g.FillRectangle(bh6, 8 * sc, 12.1F * sc, 2.4F * sc, 2.4F * sc)
                            g.FillRectangle(bh6, 13.6F * sc, 12.1F * sc, 2.4F * sc, 2.4F * sc)
                        End Using

                    Case "mnu_bloquear.png"
                        ' Candado simple
                        g.DrawArc(pn, 7.5F * sc, 4 * sc, 9 * sc, 9 * sc, 180, 180)
                        ' The body spans x 5.5 to 18.5, centred on 12. The shackle arc (7.5 to
                        ' 16.5) and the keyhole at cx are centred the same way, which works
                        ' because cx equals 12 grid units.
                        Dim rectCandado As RectangleF = New RectangleF(5.5F * sc, 10 * sc, 13 * sc, 10 * sc)
                        g.DrawRectangle(pn, rectCandado.X, rectCandado.Y, rectCandado.Width, rectCandado.Height)
                        Using bh7 As New SolidBrush(clr)
                            g.FillEllipse(bh7, cx - 1.4F * sc, 12.6F * sc, 2.8F * sc, 2.8F * sc)
                        End Using
                        ' The keyhole slot runs from just below the dot's bottom edge at 15.4 down
                        ' to 17.4.
                        g.DrawLine(pn, cx, 15 * sc, cx, 17.4F * sc)

                End Select
            End Using
        End Using
        ' Reached only after both Using blocks have closed, so the Graphics object is released
        ' before the bitmap is returned. Ownership passes to the caller.
        Return bmp
    End Function


End Class
