''' <summary>
''' Draws small line-art icons at run time and returns each as a square bitmap in one colour.
''' GetIcon creates the bitmap and its Graphics, turns on anti-aliasing, and builds a round-capped
''' pen and a solid brush whose widths scale with the requested size. It then hands all of them to
''' DibujarIcono, which selects one drawing per IconType. Every drawing is placed inside a
''' margin-inset box derived from the size, so the same code serves any icon size. The Graphics, pen
''' and brush are disposed before GetIcon returns, while the bitmap goes back undisposed to the
''' caller, who owns it.
''' </summary>
Public Module IconHelper
    ''' <summary>
    ''' Each member has a matching Case in DibujarIcono. A member added here without a Case, or an
    ''' integer cast to IconType that matches no member, produces a blank bitmap instead of an
    ''' error.
    ''' </summary>
    Public Enum IconType
        Check
        Pencil
        Trash
        TimesCircle
        Plus
        Search
        UserPlus
        BoxPlus
        Calculator
        Refresh
        ExitDoor
        Back
        Save
        Print
        Export
        Attach
        Send
        Filter
        FilterClear
        Eye
        Box
        ClipboardCheck
        Hash
        Truck
        Ban
        UserCheck
        User
        MapPin
    End Enum

    ''' <summary>
    ''' The default size is 20. The pen width is size / 12 with a floor of 1.6: at 20 it is about
    ''' 1.67, at 16 the floor of 1.6 applies, and at 48 it is 4, so strokes stay visible on small
    ''' icons. The Bitmap constructor rejects a size of zero or less, so size must be positive.
    ''' </summary>
    Public Function GetIcon(tipo As IconType, color As System.Drawing.Color, Optional size As Integer = 20) As System.Drawing.Bitmap
        ' The bitmap starts fully transparent, so only the strokes and fills drawn below are
        ' visible.
        Dim bmp As New System.Drawing.Bitmap(size, size)
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            ' Most coordinates are fractional Singles, and anti-aliasing together with
            ' high-quality pixel offset keeps these thin strokes from looking jagged at icon
            ' sizes.
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
            Using p As New System.Drawing.Pen(color, Math.Max(1.6F, size / 12.0F))
                ' Round caps and joins make line ends and polyline corners such as the check marks
                ' look the same at every scale.
                p.StartCap = System.Drawing.Drawing2D.LineCap.Round
                p.EndCap = System.Drawing.Drawing2D.LineCap.Round
                p.LineJoin = System.Drawing.Drawing2D.LineJoin.Round
                ' The brush is used only for solid parts: the pencil tip and dot, the refresh
                ' arrowhead, the save shutter, the printer light and the eye pupil.
                Using b As New System.Drawing.SolidBrush(color)
                    DibujarIcono(tipo, g, p, b, size)
                End Using
            End Using
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' The layout box is computed once and shared by every case. M is a 15% margin, W and H are the
    ''' equal sides of the inner box, and CX and CY mark the centre. At s = 20 this gives M = 3, W =
    ''' H = 14 and CX = CY = 10, so the inner box spans 3 to 17. With an odd s the centre falls on a
    ''' half pixel.
    ''' </summary>
    Private Sub DibujarIcono(tipo As IconType, g As System.Drawing.Graphics, p As System.Drawing.Pen, b As System.Drawing.SolidBrush, s As Integer)
        Dim M As Single = s * 0.15F
        Dim W As Single = s - M * 2
        Dim H As Single = s - M * 2
        Dim CX As Single = s / 2
        Dim CY As Single = s / 2

        Select Case tipo
            Case IconType.Check
                ' The short stroke runs down and the long stroke runs up to the top-right. At s =
                ' 20 the points are (3.7, 10.7), (9.3, 14.2) and (17, 4.4).
                g.DrawLines(p, New System.Drawing.PointF() {
                    New System.Drawing.PointF(M + W * 0.05F, CY + H * 0.05F),
                    New System.Drawing.PointF(CX - W * 0.05F, CY + H * 0.3F),
                    New System.Drawing.PointF(s - M, M + H * 0.1F)})

            Case IconType.Pencil
                ' The pencil body runs diagonally from bottom-left to top-right. At s = 20 it goes
                ' from (3.7, 16.3) to (16.3, 3.7).
                Dim x1 As Single = M + W * 0.05F
                Dim y1 As Single = s - M - H * 0.05F
                Dim x2 As Single = s - M - W * 0.05F
                Dim y2 As Single = M + H * 0.05F
                g.DrawLine(p, x1, y1, x2, y2)
                Using puntaGP As New System.Drawing.Drawing2D.GraphicsPath()
                ' The filled triangle hangs back from the top-right end by 0.18 of the box along
                ' each axis to form the tip.
                puntaGP.AddPolygon(New System.Drawing.PointF() {
                    New System.Drawing.PointF(x2, y2),
                    New System.Drawing.PointF(x2 - W * 0.18F, y2 + H * 0.05F),
                    New System.Drawing.PointF(x2 - W * 0.05F, y2 + H * 0.18F)})
                g.FillPath(b, puntaGP)
                End Using
                ' The dot at the lower end is a fixed 4 pixels across, so unlike the rest of the
                ' icon it does not scale with size.
                g.FillEllipse(b, x1 - 2, y1 - 2, 4, 4)

            Case IconType.Trash
                ' The trash body narrows from the lid level down to the base. The lid line
                ' overhangs the body by 0.1W on each side, and the handle sits 0.1H above the lid.
                Dim tl As Single = M + W * 0.15F
                Dim tr As Single = s - M - W * 0.15F
                Dim ttop As Single = M + H * 0.15F
                Dim tbot As Single = M + H * 0.3F
                Dim tbase As Single = s - M - H * 0.05F
                g.DrawLine(p, tl - W * 0.1F, ttop, tr + W * 0.1F, ttop)
                g.DrawLine(p, CX - W * 0.18F, ttop - H * 0.1F, CX + W * 0.18F, ttop - H * 0.1F)
                g.DrawLine(p, CX - W * 0.18F, ttop - H * 0.1F, CX - W * 0.18F, ttop)
                g.DrawLine(p, CX + W * 0.18F, ttop - H * 0.1F, CX + W * 0.18F, ttop)
                g.DrawLine(p, tl, tbot, tl + W * 0.05F, tbase)
                g.DrawLine(p, tr, tbot, tr - W * 0.05F, tbase)
                g.DrawLine(p, tl + W * 0.05F, tbase, tr - W * 0.05F, tbase)
                ' Three ribs are drawn inside the body, stopping 0.1H below its top and 0.05H
                ' above the base.
                g.DrawLine(p, CX - W * 0.12F, tbot + H * 0.1F, CX - W * 0.12F, tbase - H * 0.05F)
                g.DrawLine(p, CX, tbot + H * 0.1F, CX, tbase - H * 0.05F)
                g.DrawLine(p, CX + W * 0.12F, tbot + H * 0.1F, CX + W * 0.12F, tbase - H * 0.05F)

            Case IconType.TimesCircle
                g.DrawEllipse(p, M, M, W, H)
                ' The inset d keeps the cross inside the ring. At s = 20, d = 3.5, so both
                ' diagonals run between 6.5 and 13.5.
                Dim d As Single = W * 0.25F
                g.DrawLine(p, M + d, M + d, s - M - d, s - M - d)
                g.DrawLine(p, s - M - d, M + d, M + d, s - M - d)

            Case IconType.Plus
                g.DrawLine(p, CX, M, CX, s - M)
                g.DrawLine(p, M, CY, s - M, CY)

            Case IconType.Search
                ' The lens is 0.7W across. The handle starts 1.7r from the lens's top-left, which
                ' is about 0.99r from the lens centre, so it begins on the rim and runs to the
                ' bottom-right corner.
                Dim r As Single = W * 0.35F
                Dim lx As Single = M + W * 0.1F
                Dim ly As Single = M + H * 0.1F
                g.DrawEllipse(p, lx, ly, r * 2, r * 2)
                g.DrawLine(p, lx + r * 1.7F, ly + r * 1.7F, s - M, s - M)

            Case IconType.UserPlus
                Dim rr As Single = W * 0.18F
                ' The head is shifted left of centre by 0.15W to leave room for the plus sign.
                g.DrawEllipse(p, CX - rr - W * 0.15F, M + H * 0.05F, rr * 2, rr * 2)
                Dim bx As Single = CX - W * 0.35F
                ' Angles run clockwise from the x-axis, so the sweep from 200° to 340° passes 270°
                ' and draws only the top of the ellipse as shoulders.
                g.DrawArc(p, bx, M + H * 0.4F, W * 0.4F, H * 0.5F, 200, 140)
                Dim pxx As Single = s - M - W * 0.3F
                Dim pyy As Single = s - M - H * 0.3F
                g.DrawLine(p, pxx, pyy - H * 0.15F, pxx, pyy + H * 0.15F)
                g.DrawLine(p, pxx - W * 0.15F, pyy, pxx + W * 0.15F, pyy)

            Case IconType.BoxPlus
                Dim lf As Single = M
                ' The box top is 25% down the inner box, leaving room above it for the plus sign.
                ' The lid line sits at one third of the box height.
                Dim tp As Single = M + H * 0.25F
                Dim rt As Single = s - M
                Dim bt As Single = s - M
                g.DrawRectangle(p, lf, tp, rt - lf, bt - tp)
                g.DrawLine(p, lf, tp + (bt - tp) / 3.0F, rt, tp + (bt - tp) / 3.0F)
                Dim cx2 As Single = CX
                Dim cy2 As Single = M + H * 0.12F
                ' W and H are equal, so using W for the vertical arm as well keeps both arms the
                ' same length.
                g.DrawLine(p, cx2, cy2 - W * 0.1F, cx2, cy2 + W * 0.1F)
                g.DrawLine(p, cx2 - W * 0.1F, cy2, cx2 + W * 0.1F, cy2)

            Case IconType.Calculator
                Dim lb As Single = M + W * 0.1F
                Dim tb As Single = M
                Dim rb As Single = s - M - W * 0.1F
                Dim btb As Single = s - M
                ' The frame is narrowed by 0.1W on each side. The line at 0.2H marks the display.
                ' The line at 0.55H and the centre stroke from 0.3H down split the body into
                ' sections.
                g.DrawRectangle(p, lb, tb, rb - lb, btb - tb)
                g.DrawLine(p, lb + W * 0.05F, tb + H * 0.2F, rb - W * 0.05F, tb + H * 0.2F)
                g.DrawLine(p, lb, tb + H * 0.55F, rb, tb + H * 0.55F)
                g.DrawLine(p, CX, tb + H * 0.3F, CX, btb)

            Case IconType.Refresh
                ' A sweep of 270° from 30° leaves a 90° gap from 300° to 30° on the upper right.
                ' The filled arrowhead is placed in that gap near the right side.
                g.DrawArc(p, M, M, W, H, 30, 270)
                Dim ax As Single = CX + W * 0.4F
                Dim ay As Single = CY - H * 0.15F
                Using puntaR As New System.Drawing.Drawing2D.GraphicsPath()
                puntaR.AddPolygon(New System.Drawing.PointF() {
                    New System.Drawing.PointF(ax, ay),
                    New System.Drawing.PointF(ax - W * 0.2F, ay - H * 0.05F),
                    New System.Drawing.PointF(ax - W * 0.1F, ay + H * 0.18F)})
                g.FillPath(b, puntaR)
                End Using

            Case IconType.ExitDoor
                Dim el As Single = M
                Dim et As Single = M
                ' The door occupies the left 55% of the inner box. The arrow starts just left of
                ' centre, crosses the door edge and ends at the right margin. Its head strokes
                ' reach back 0.2W and spread 0.15H up and down.
                Dim er As Single = M + W * 0.55F
                Dim eb As Single = s - M
                g.DrawRectangle(p, el, et, er - el, eb - et)
                g.DrawLine(p, CX - W * 0.05F, CY, s - M, CY)
                g.DrawLine(p, s - M - W * 0.2F, CY - H * 0.15F, s - M, CY)
                g.DrawLine(p, s - M - W * 0.2F, CY + H * 0.15F, s - M, CY)

            Case IconType.Back
                ' The exit arrow turned round: from the right margin to a head on the left margin.
                g.DrawLine(p, s - M, CY, M, CY)
                ' The head strokes use the same 0.2W and 0.15H proportions as ExitDoor, so the two
                ' arrows match in size.
                g.DrawLine(p, M + W * 0.2F, CY - H * 0.15F, M, CY)
                g.DrawLine(p, M + W * 0.2F, CY + H * 0.15F, M, CY)

            Case IconType.Save
                Dim sl As Single = M
                Dim stp As Single = M
                Dim sr As Single = s - M
                Dim sbt As Single = s - M
                ' The outline fills the whole inner box. The filled shutter sits at the top edge,
                ' inset by 0.2W on each side and 0.3H tall, and the label spans from 0.55H to
                ' 0.95H.
                g.DrawRectangle(p, sl, stp, sr - sl, sbt - stp)
                Dim dsl As Single = sl + W * 0.2F
                Dim dsr As Single = sr - W * 0.2F
                g.FillRectangle(b, dsl, stp, dsr - dsl, H * 0.3F)
                g.DrawRectangle(p, sl + W * 0.15F, stp + H * 0.55F, W * 0.7F, H * 0.4F)

            Case IconType.Print
                Dim fl As Single = M + W * 0.1F
                Dim frg As Single = s - M - W * 0.1F
                ' The printer is built in three bands: a narrower paper tray from 0 to 0.25H, the
                ' body from 0.25H to 0.65H with a small filled light 0.07W across, and an output
                ' sheet from 0.65H to 0.95H with one text line at 0.78H.
                g.DrawRectangle(p, fl + W * 0.05F, M, frg - fl - W * 0.1F, H * 0.25F)
                g.DrawRectangle(p, fl, M + H * 0.25F, frg - fl, H * 0.4F)
                g.FillEllipse(b, frg - W * 0.15F, M + H * 0.4F, W * 0.07F, W * 0.07F)
                g.DrawRectangle(p, fl + W * 0.1F, M + H * 0.65F, frg - fl - W * 0.2F, H * 0.3F)
                g.DrawLine(p, fl + W * 0.18F, M + H * 0.78F, frg - W * 0.18F, M + H * 0.78F)

            Case IconType.Export
                Dim dl As Single = M + W * 0.15F
                Dim dr As Single = s - M - W * 0.15F
                ' The document is 0.7W wide and 0.95H tall. A downward arrow runs down its middle
                ' from 0.25H to 0.7H, with head strokes starting at 0.55H.
                g.DrawRectangle(p, dl, M, dr - dl, H * 0.95F)
                Dim ax2 As Single = CX
                g.DrawLine(p, ax2, M + H * 0.25F, ax2, M + H * 0.7F)
                g.DrawLine(p, ax2 - W * 0.12F, M + H * 0.55F, ax2, M + H * 0.7F)
                g.DrawLine(p, ax2 + W * 0.12F, M + H * 0.55F, ax2, M + H * 0.7F)

            Case IconType.Attach
                Using pAt As New System.Drawing.Drawing2D.GraphicsPath()
                ' The shape is built from three strokes: an upper arc sweeping 200° to 420° (60°),
                ' a diagonal, and a lower arc sweeping -30° to 190°.
                pAt.AddArc(M + W * 0.05F, M + H * 0.05F, W * 0.5F, H * 0.5F, 200, 220)
                g.DrawPath(p, pAt)
                End Using
                g.DrawLine(p, M + W * 0.55F, M + H * 0.15F, s - M - W * 0.05F, s - M - H * 0.55F)
                g.DrawArc(p, M + W * 0.4F, M + H * 0.35F, W * 0.45F, H * 0.45F, -30, 220)

            Case IconType.Send
                Using pS As New System.Drawing.Drawing2D.GraphicsPath()
                ' AddPolygon closes the five-point outline, running from the tail at the left
                ' centre to the tip at the top-right, then through two inner notches and a lower
                ' point. DrawPath strokes the outline without filling it.
                pS.AddPolygon(New System.Drawing.PointF() {
                    New System.Drawing.PointF(M, CY),
                    New System.Drawing.PointF(s - M, M),
                    New System.Drawing.PointF(CX + W * 0.05F, CY + H * 0.1F),
                    New System.Drawing.PointF(s - M - W * 0.2F, s - M),
                    New System.Drawing.PointF(CX - W * 0.1F, CY + H * 0.05F)})
                g.DrawPath(p, pS)
                End Using

            Case IconType.Filter
                Using pF As New System.Drawing.Drawing2D.GraphicsPath()
                ' The funnel top spans the full width. It tapers to a stem 0.2W wide at the centre
                ' height, and the stem runs down to the bottom margin.
                pF.AddPolygon(New System.Drawing.PointF() {
                    New System.Drawing.PointF(M, M),
                    New System.Drawing.PointF(s - M, M),
                    New System.Drawing.PointF(CX + W * 0.1F, CY),
                    New System.Drawing.PointF(CX + W * 0.1F, s - M),
                    New System.Drawing.PointF(CX - W * 0.1F, s - M),
                    New System.Drawing.PointF(CX - W * 0.1F, CY)})
                g.DrawPath(p, pF)
                End Using

            Case IconType.FilterClear
                Using pFC As New System.Drawing.Drawing2D.GraphicsPath()
                ' This funnel matches Filter, except that the stem stops 0.15H short of the bottom
                ' to leave room for the cross.
                pFC.AddPolygon(New System.Drawing.PointF() {
                    New System.Drawing.PointF(M, M),
                    New System.Drawing.PointF(s - M, M),
                    New System.Drawing.PointF(CX + W * 0.1F, CY),
                    New System.Drawing.PointF(CX + W * 0.1F, s - M - H * 0.15F),
                    New System.Drawing.PointF(CX - W * 0.1F, s - M - H * 0.15F),
                    New System.Drawing.PointF(CX - W * 0.1F, CY)})
                g.DrawPath(p, pFC)
                End Using
                ' The cross is centred 0.1 of the box in from the bottom-right corner and has arms
                ' of ±0.12, so it reaches 0.02W into the margin. At s = 20 its extent is about
                ' 13.9 to 17.3.
                Dim xc As Single = s - M - W * 0.1F
                Dim yc As Single = s - M - H * 0.1F
                g.DrawLine(p, xc - W * 0.12F, yc - H * 0.12F, xc + W * 0.12F, yc + H * 0.12F)
                g.DrawLine(p, xc + W * 0.12F, yc - H * 0.12F, xc - W * 0.12F, yc + H * 0.12F)

            Case IconType.Eye
                ' Both calls use the same ellipse, 0.7H tall. A sweep of 0° to -180° draws the
                ' upper half and 0° to 180° draws the lower half, together forming the eye outline
                ' around a filled pupil 0.24W across.
                g.DrawArc(p, M, M + H * 0.15F, W, H * 0.7F, 0, -180)
                g.DrawArc(p, M, M + H * 0.15F, W, H * 0.7F, 0, 180)
                g.FillEllipse(b, CX - W * 0.12F, CY - H * 0.12F, W * 0.24F, H * 0.24F)

            Case IconType.Box
                Using pB As New System.Drawing.Drawing2D.GraphicsPath()
                ' The closed pentagon forms the box silhouette: a peak at the top centre,
                ' shoulders at 0.25H, and the two bottom corners.
                pB.AddPolygon(New System.Drawing.PointF() {
                    New System.Drawing.PointF(CX, M),
                    New System.Drawing.PointF(s - M, M + H * 0.25F),
                    New System.Drawing.PointF(s - M, s - M),
                    New System.Drawing.PointF(M, s - M),
                    New System.Drawing.PointF(M, M + H * 0.25F)})
                g.DrawPath(p, pB)
                End Using
                ' The three inner edges meet at the centre at 0.5H and give the box its
                ' three-dimensional look.
                g.DrawLine(p, M, M + H * 0.25F, CX, M + H * 0.5F)
                g.DrawLine(p, s - M, M + H * 0.25F, CX, M + H * 0.5F)
                g.DrawLine(p, CX, M + H * 0.5F, CX, s - M)

            Case IconType.ClipboardCheck
                Dim cbl As Single = M + W * 0.1F
                Dim cbr As Single = s - M - W * 0.1F
                ' The board is inset 0.1W on each side. The clip is 0.36W wide and overlaps the
                ' board's top edge.
                g.DrawRectangle(p, cbl, M + H * 0.1F, cbr - cbl, H * 0.85F)
                g.DrawRectangle(p, CX - W * 0.18F, M, W * 0.36F, H * 0.18F)
                g.DrawLines(p, New System.Drawing.PointF() {
                    New System.Drawing.PointF(cbl + W * 0.1F, CY + H * 0.1F),
                    New System.Drawing.PointF(CX - W * 0.05F, CY + H * 0.25F),
                    New System.Drawing.PointF(cbr - W * 0.1F, CY - H * 0.1F)})

            Case IconType.Hash
                ' The vertical offset vo trims the ends of the slanted strokes. Each stroke's top
                ' is 0.1W to the right of its bottom, which gives the lean, and the crossbars sit
                ' at ±0.12H from the centre.
                Dim vo As Single = H * 0.05F
                g.DrawLine(p, CX - W * 0.18F, M + vo, CX - W * 0.28F, s - M - vo)
                g.DrawLine(p, CX + W * 0.28F, M + vo, CX + W * 0.18F, s - M - vo)
                g.DrawLine(p, M + W * 0.05F, CY - H * 0.12F, s - M - W * 0.05F, CY - H * 0.12F)
                g.DrawLine(p, M + W * 0.05F, CY + H * 0.12F, s - M - W * 0.05F, CY + H * 0.12F)

            Case IconType.Truck
                Dim cl As Single = M
                Dim ctp As Single = M + H * 0.2F
                Dim cr As Single = s - M
                Dim cb As Single = s - M - H * 0.2F
                ' The cargo box takes the left 40% of the width. The cab outline continues from
                ' the box's right edge, cuts the upper-right corner diagonally, and returns along
                ' the bottom to the box.
                g.DrawRectangle(p, cl, ctp, W * 0.4F, cb - ctp)
                g.DrawLines(p, New System.Drawing.PointF() {
                    New System.Drawing.PointF(M + W * 0.4F, ctp + H * 0.15F),
                    New System.Drawing.PointF(cr - W * 0.05F, ctp + H * 0.15F),
                    New System.Drawing.PointF(cr, ctp + H * 0.4F),
                    New System.Drawing.PointF(cr, cb),
                    New System.Drawing.PointF(M + W * 0.4F, cb)})
                ' The wheels are 0.18 of the box across and start 0.05H above the chassis line, so
                ' they overlap it. At their lowest point they stay 0.07H inside the inner box.
                g.DrawEllipse(p, cl + W * 0.08F, cb - H * 0.05F, W * 0.18F, H * 0.18F)
                g.DrawEllipse(p, cr - W * 0.25F, cb - H * 0.05F, W * 0.18F, H * 0.18F)

            Case IconType.Ban
                g.DrawEllipse(p, M, M, W, H)
                ' The slash ends sit about 0.45W from the centre, just inside the ring's radius of
                ' 0.5W, so they stop short of the outline.
                g.DrawLine(p, M + W * 0.18F, M + H * 0.18F, s - M - W * 0.18F, s - M - H * 0.18F)

            Case IconType.UserCheck
                ' The layout follows UserPlus, with the head shifted 0.18W left and a check mark
                ' drawn on the right in place of the plus.
                Dim ur As Single = W * 0.18F
                g.DrawEllipse(p, CX - ur - W * 0.18F, M + H * 0.05F, ur * 2, ur * 2)
                Dim uxx As Single = CX - W * 0.4F
                g.DrawArc(p, uxx, M + H * 0.45F, W * 0.45F, H * 0.5F, 200, 140)
                g.DrawLines(p, New System.Drawing.PointF() {
                    New System.Drawing.PointF(s - M - W * 0.32F, CY + H * 0.05F),
                    New System.Drawing.PointF(s - M - W * 0.18F, CY + H * 0.2F),
                    New System.Drawing.PointF(s - M, CY - H * 0.1F)})

            Case IconType.User
                Dim ru As Single = W * 0.2F
                ' The head is centred horizontally. The shoulder arc sweeps 200° to 340°, so only
                ' its top part is drawn, starting just below the centre.
                g.DrawEllipse(p, CX - ru, M + H * 0.06F, ru * 2, ru * 2)
                g.DrawArc(p, CX - W * 0.34F, CY + H * 0.08F, W * 0.68F, H * 0.6F, 200, 140)

            Case IconType.MapPin
                ' The pin head has radius 0.3W, and tiPin is the y of its centre. At s = 20, rP =
                ' 4.2, tiPin = 7.48 and the tip is at (10, 17).
                Dim rP As Single = W * 0.3F
                Dim mcx As Single = CX
                Dim tiPin As Single = M + rP + H * 0.02F
                Dim pPuntaP As New System.Drawing.PointF(mcx, s - M)
                ' 0.643 and 0.766 are the cosine and sine of 50°. That places pClip1 at the arc's
                ' end angle of 410° (50°) and pClip2 at its start angle of 130°, so the arc and
                ' the two lines meet without a gap.
                Dim pClip1 As New System.Drawing.PointF(mcx + rP * 0.643F, tiPin + rP * 0.766F)
                Dim pClip2 As New System.Drawing.PointF(mcx - rP * 0.643F, tiPin + rP * 0.766F)
                Using gpPP As New System.Drawing.Drawing2D.GraphicsPath()
                    ' The arc covers 280° over the top, from 130° through 270° to 410°. The path
                    ' then runs from the arc's end to the tip and back to the arc's start, which
                    ' closes the teardrop.
                    gpPP.AddArc(mcx - rP, tiPin - rP, rP * 2, rP * 2, 130, 280)
                    gpPP.AddLine(pClip1, pPuntaP)
                    gpPP.AddLine(pPuntaP, pClip2)
                    g.DrawPath(p, gpPP)
                End Using
                ' The hole is drawn with diameter rHole, half the head radius, and is centred on
                ' the head's centre.
                Dim rHole As Single = rP * 0.5F
                g.DrawEllipse(p, mcx - rHole / 2, tiPin - rHole / 2, rHole, rHole)
        End Select
    End Sub
End Module
