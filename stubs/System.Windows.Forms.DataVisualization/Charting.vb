' Stand-in for System.Windows.Forms.DataVisualization.Charting (the chart renderer): a Chart control
' with chart areas, legends, series of points and titles that draws column, stacked-column and line
' series with System.Drawing, on screen and into image files (SaveImage).
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Forms

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum Docking
        Top = 0
        Right = 1
        Bottom = 2
        Left = 3
    End Enum

    Public Enum SeriesChartType
        Point = 0
        FastPoint = 1
        Bubble = 2
        Line = 3
        Spline = 4
        StepLine = 5
        FastLine = 6
        Bar = 7
        StackedBar = 8
        StackedBar100 = 9
        Column = 10
        StackedColumn = 11
        StackedColumn100 = 12
        Area = 13
        SplineArea = 14
        StackedArea = 15
        StackedArea100 = 16
        Pie = 17
        Doughnut = 18
    End Enum

    Public Enum ChartImageFormat
        Jpeg = 0
        Png = 1
        Bmp = 2
        Tiff = 3
        Gif = 4
        Emf = 5
    End Enum

    ''' <summary>Named element of a chart collection.</summary>
    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""
    End Class

    Public Class ChartNamedElementCollection(Of T As ChartNamedElement)
        Inherits Collection(Of T)

        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each e In Me
                    If String.Equals(e.Name, name, StringComparison.Ordinal) Then Return e
                Next
                Throw New ArgumentException($"No existe un elemento con el nombre '{name}'.")
            End Get
        End Property

        Public Function FindByName(name As String) As T
            Return Me.FirstOrDefault(Function(e) e.Name = name)
        End Function

        Public Overloads Function IndexOf(name As String) As Integer
            For i = 0 To Count - 1
                If Me(i).Name = name Then Return i
            Next
            Return -1
        End Function
    End Class

    Public Class LabelStyle
        Public Property Enabled As Boolean = True
        Public Property Angle As Integer
        Public Property Format As String = ""
        Public Property Font As Font = New Font("Arial", 8)
        Public Property ForeColor As Color = Color.Black
    End Class

    Public Class Grid
        Public Property Enabled As Boolean = True
        Public Property LineColor As Color = Color.Gray
    End Class

    Public Class Axis
        Public Property Title As String = ""
        Public Property LabelStyle As New LabelStyle()
        Public Property MajorGrid As New Grid()
        Public Property Interval As Double
        Public Property Minimum As Double = Double.NaN
        Public Property Maximum As Double = Double.NaN
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement
        Public Sub New()
        End Sub
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public Property AxisX As New Axis()
        Public Property AxisY As New Axis()
        Public Property BackColor As Color = Color.White
    End Class

    Public Class Legend
        Inherits ChartNamedElement
        Public Sub New()
        End Sub
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public Property Docking As Docking = Docking.Right
        Public Property Alignment As StringAlignment = StringAlignment.Near
        Public Property Font As Font = New Font("Arial", 8)
        Public Property Enabled As Boolean = True
    End Class

    Public Class Title
        Inherits ChartNamedElement
        Public Sub New()
        End Sub
        Public Sub New(text As String)
            Me.Text = text
        End Sub
        Public Property Text As String = ""
        Public Property Alignment As ContentAlignment = ContentAlignment.MiddleCenter
        Public Property Font As Font = New Font("Arial", 10, FontStyle.Bold)
        Public Property ForeColor As Color = Color.Black
    End Class

    Public Class DataPoint
        Public Sub New()
        End Sub
        Public Sub New(xValue As Double, yValue As Double)
            Me.XValue = xValue
            Me.YValues = {yValue}
        End Sub
        Public Property XValue As Double
        Public Property YValues As Double() = {0}
        Public Property AxisLabel As String = ""
        Public Property Label As String = ""
        Public Property Color As Color = Color.Empty
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        ''' <summary>Adds a point; a text x value becomes its axis label.</summary>
        Public Function AddXY(xValue As Object, ParamArray yValue As Object()) As Integer
            Dim p As New DataPoint()
            Dim x As Double
            If xValue IsNot Nothing AndAlso Not (TypeOf xValue Is String) AndAlso Double.TryParse(Convert.ToString(xValue, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, x) Then
                p.XValue = x
            Else
                p.AxisLabel = Convert.ToString(xValue)
                p.XValue = Count + 1
            End If
            p.YValues = Aplanar(yValue).Select(AddressOf ANumero).ToArray()
            If p.YValues.Length = 0 Then p.YValues = {0}
            Add(p)
            Return Count - 1
        End Function

        Public Function AddY(ParamArray yValue As Object()) As Integer
            Return AddXY(Count + 1, yValue)
        End Function

        Private Shared Iterator Function Aplanar(valores As Object()) As IEnumerable(Of Object)
            If valores Is Nothing Then Return
            For Each v In valores
                If TypeOf v Is Array Then
                    For Each w In CType(v, Array)
                        Yield w
                    Next
                Else
                    Yield v
                End If
            Next
        End Function

        Private Shared Function ANumero(v As Object) As Double
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return 0
            Try
                Return Convert.ToDouble(v)
            Catch
                Return 0
            End Try
        End Function
    End Class

    Public Class Series
        Inherits ChartNamedElement
        Private ReadOnly _propiedades As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub
        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public Property Color As Color = Color.Empty
        Public Property BorderWidth As Integer = 1
        Public Property Font As Font = New Font("Arial", 8)
        Public Property IsValueShownAsLabel As Boolean
        Public Property LabelFormat As String = ""
        Public Property IsVisibleInLegend As Boolean = True
        Public Property Enabled As Boolean = True
        Public ReadOnly Property Points As New DataPointCollection()

        ''' <summary>Custom properties of the series, such as StackedGroupName.</summary>
        Default Public Property Item(nombre As String) As String
            Get
                Dim v As String = Nothing
                Return If(_propiedades.TryGetValue(nombre, v), v, "")
            End Get
            Set(value As String)
                _propiedades(nombre) = value
            End Set
        End Property
    End Class

    Public Class ChartAreaCollection
        Inherits ChartNamedElementCollection(Of ChartArea)
        Public Overloads Function Add(name As String) As ChartArea
            Dim a As New ChartArea(name)
            Add(a)
            Return a
        End Function
    End Class

    Public Class LegendCollection
        Inherits ChartNamedElementCollection(Of Legend)
        Public Overloads Function Add(name As String) As Legend
            Dim l As New Legend(name)
            Add(l)
            Return l
        End Function
    End Class

    Public Class SeriesCollection
        Inherits ChartNamedElementCollection(Of Series)
        Public Overloads Function Add(name As String) As Series
            Dim s As New Series(name)
            Add(s)
            Return s
        End Function
    End Class

    Public Class TitleCollection
        Inherits ChartNamedElementCollection(Of Title)
        Public Overloads Function Add(name As String) As Title
            Dim t As New Title() With {.Name = name}
            Add(t)
            Return t
        End Function
    End Class

    ''' <summary>Chart control: draws its titles, legend and series on screen and into images.</summary>
    Public Class Chart
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private Shared ReadOnly Paleta As Color() = {
            Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10),
            Color.FromArgb(5, 100, 146), Color.FromArgb(191, 191, 191), Color.FromArgb(26, 59, 105)}

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
            Size = New Size(300, 300)
        End Sub

        Public ReadOnly Property ChartAreas As New ChartAreaCollection()
        Public ReadOnly Property Legends As New LegendCollection()
        Public ReadOnly Property Series As New SeriesCollection()
        Public ReadOnly Property Titles As New TitleCollection()

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Invalidate()
        End Sub

        Public Sub SaveImage(imageFileName As String, format As ChartImageFormat)
            Using fs As New FileStream(imageFileName, FileMode.Create, FileAccess.Write)
                SaveImage(fs, format)
            End Using
        End Sub

        Public Sub SaveImage(imageStream As Stream, format As ChartImageFormat)
            Using bmp As New Bitmap(Math.Max(Width, 1), Math.Max(Height, 1))
                Using g = Graphics.FromImage(bmp)
                    Dibujar(g, New Rectangle(0, 0, bmp.Width, bmp.Height))
                End Using
                bmp.Save(imageStream, FormatoDe(format))
            End Using
        End Sub

        Private Shared Function FormatoDe(f As ChartImageFormat) As ImageFormat
            Select Case f
                Case ChartImageFormat.Jpeg : Return ImageFormat.Jpeg
                Case ChartImageFormat.Bmp : Return ImageFormat.Bmp
                Case ChartImageFormat.Gif : Return ImageFormat.Gif
                Case ChartImageFormat.Tiff : Return ImageFormat.Tiff
                ' ChartImageFormat.Emf falls through to this case and is written as PNG bitmap
                ' data, unlike the library's Chart, which saves Emf as a vector metafile.
                Case Else : Return ImageFormat.Png
            End Select
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dibujar(e.Graphics, ClientRectangle)
        End Sub

        Private Function ColorDe(s As Series, i As Integer) As Color
            Return If(s.Color.IsEmpty, Paleta(i Mod Paleta.Length), s.Color)
        End Function

        Private Shared Function Texto(valor As Double, formato As String) As String
            Return If(String.IsNullOrEmpty(formato), valor.ToString("0.##"), valor.ToString(formato))
        End Function

        ''' <summary>Titles on top, the legend docked as asked, then the series over category axes.</summary>
        Private Sub Dibujar(g As Graphics, r As Rectangle)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.Clear(BackColor)
            Dim zona As Rectangle = r
            zona.Inflate(-6, -6)

            For Each t In Titles
                Dim alto = CInt(g.MeasureString(t.Text, t.Font).Height) + 2
                Dim fmt As New StringFormat() With {.Alignment = StringAlignment.Center}
                ' Only the left or right part of Alignment is read, and every title stacks at the
                ' top. So BottomLeft and BottomRight come out centred here, while the library
                ' aligns them to their side.
                If t.Alignment = ContentAlignment.TopLeft OrElse t.Alignment = ContentAlignment.MiddleLeft Then fmt.Alignment = StringAlignment.Near
                If t.Alignment = ContentAlignment.TopRight OrElse t.Alignment = ContentAlignment.MiddleRight Then fmt.Alignment = StringAlignment.Far
                Using b As New SolidBrush(t.ForeColor)
                    g.DrawString(t.Text, t.Font, b, New RectangleF(zona.X, zona.Y, zona.Width, alto), fmt)
                End Using
                zona = New Rectangle(zona.X, zona.Y + alto, zona.Width, zona.Height - alto)
            Next

            Dim visibles = Series.Where(Function(s) s.Enabled).ToList()
            Dim enLeyenda = visibles.Where(Function(s) s.IsVisibleInLegend).ToList()
            ' Only the first legend and, below, the first chart area are drawn, and each series'
            ' ChartArea and Legend names are ignored, so all enabled series share one plot. The
            ' library draws every area and legend and places each series by those names.
            Dim ley As Legend = If(Legends.Count > 0, Legends(0), Nothing)
            If ley IsNot Nothing AndAlso ley.Enabled AndAlso enLeyenda.Count > 0 Then
                zona = DibujarLeyenda(g, zona, ley, enLeyenda)
            End If
            If visibles.Count = 0 OrElse zona.Width < 20 OrElse zona.Height < 20 Then Return

            Dim area As ChartArea = If(ChartAreas.Count > 0, ChartAreas(0), New ChartArea())
            DibujarArea(g, zona, area, visibles)
        End Sub

        Private Function DibujarLeyenda(g As Graphics, zona As Rectangle, ley As Legend, series As List(Of Series)) As Rectangle
            Dim anchos = series.Select(Function(s) CInt(g.MeasureString(s.Name, ley.Font).Width) + 22).ToList()
            Dim alto = CInt(g.MeasureString("Xg", ley.Font).Height) + 4
            Dim vertical As Boolean = ley.Docking = Docking.Left OrElse ley.Docking = Docking.Right
            Dim total = If(vertical, anchos.Max(), anchos.Sum())
            Dim x, y As Integer
            Select Case ley.Docking
                Case Docking.Top, Docking.Bottom
                    x = zona.X + If(ley.Alignment = StringAlignment.Center, (zona.Width - total) \ 2, If(ley.Alignment = StringAlignment.Far, zona.Width - total, 0))
                    y = If(ley.Docking = Docking.Top, zona.Y, zona.Bottom - alto)
                Case Docking.Left
                    x = zona.X : y = zona.Y
                Case Else
                    x = zona.Right - total : y = zona.Y
            End Select
            Dim cx = x, cy = y
            For i = 0 To series.Count - 1
                Using b As New SolidBrush(ColorDe(series(i), Me.Series.IndexOf(series(i))))
                    g.FillRectangle(b, cx, cy + 4, 12, alto - 8)
                End Using
                g.DrawString(series(i).Name, ley.Font, Brushes.Black, cx + 16, cy + 1)
                If vertical Then cy += alto Else cx += anchos(i)
            Next
            Select Case ley.Docking
                Case Docking.Top : Return New Rectangle(zona.X, zona.Y + alto + 2, zona.Width, zona.Height - alto - 2)
                Case Docking.Bottom : Return New Rectangle(zona.X, zona.Y, zona.Width, zona.Height - alto - 2)
                Case Docking.Left : Return New Rectangle(zona.X + total + 4, zona.Y, zona.Width - total - 4, zona.Height)
                Case Else : Return New Rectangle(zona.X, zona.Y, zona.Width - total - 4, zona.Height)
            End Select
        End Function

        Private Sub DibujarArea(g As Graphics, zona As Rectangle, area As ChartArea, series As List(Of Series))
            ' Categories: the axis labels of the points in order of first appearance.
            Dim categorias As New List(Of String)
            For Each s In series
                For Each p In s.Points
                    ' Points are placed in one equal-width slot per category, in order of first
                    ' appearance of their axis label or formatted x value. The numeric spacing of
                    ' XValue is lost, unlike the library, which spaces non-indexed points by their
                    ' x values.
                    Dim c = If(p.AxisLabel <> "", p.AxisLabel, Texto(p.XValue, ""))
                    If Not categorias.Contains(c) Then categorias.Add(c)
                Next
            Next
            If categorias.Count = 0 Then Return
            Dim Cat = Function(p As DataPoint) categorias.IndexOf(If(p.AxisLabel <> "", p.AxisLabel, Texto(p.XValue, "")))

            ' Column groups: each stacked group name (or each plain column series) is one bar per category.
            Dim EsApilada = Function(s As Series) s.ChartType = SeriesChartType.StackedColumn OrElse s.ChartType = SeriesChartType.StackedColumn100
            ' Bar and StackedBar are drawn here as vertical columns, and StackedBar is not stacked
            ' because EsApilada leaves it out. The library draws bars horizontally and stacks
            ' StackedBar.
            Dim EsColumna = Function(s As Series) s.ChartType = SeriesChartType.Column OrElse EsApilada(s) OrElse s.ChartType = SeriesChartType.Bar OrElse s.ChartType = SeriesChartType.StackedBar
            Dim grupos As New List(Of String)
            Dim grupoDe As New Dictionary(Of Series, Integer)
            For Each s In series.Where(EsColumna)
                Dim clave = If(EsApilada(s), "S:" & s("StackedGroupName"), "C:" & s.Name)
                If Not grupos.Contains(clave) Then grupos.Add(clave)
                grupoDe(s) = grupos.IndexOf(clave)
            Next

            ' Scale: from the stacked sums and every single value.
            Dim maxY As Double = 0, minY As Double = 0
            Dim acumulado(grupos.Count - 1, categorias.Count - 1) As Double
            Dim acumuladoNeg(grupos.Count - 1, categorias.Count - 1) As Double
            For Each s In series
                For Each p In s.Points
                    ' Only the first y value of each point is ever read, and DataPoint.Color is
                    ' ignored when drawing, whereas the library colours a point by its own Color
                    ' when set.
                    Dim v = p.YValues(0)
                    If grupoDe.ContainsKey(s) AndAlso EsApilada(s) Then
                        ' StackedColumn100 is summed as raw values, the same as StackedColumn, and
                        ' is not scaled to 100 per cent as the library does.
                        If v >= 0 Then acumulado(grupoDe(s), Cat(p)) += v : maxY = Math.Max(maxY, acumulado(grupoDe(s), Cat(p))) _
                        Else acumuladoNeg(grupoDe(s), Cat(p)) += v : minY = Math.Min(minY, acumuladoNeg(grupoDe(s), Cat(p)))
                    Else
                        maxY = Math.Max(maxY, v) : minY = Math.Min(minY, v)
                    End If
                Next
            Next
            If Not Double.IsNaN(area.AxisY.Maximum) Then maxY = area.AxisY.Maximum
            If Not Double.IsNaN(area.AxisY.Minimum) Then minY = area.AxisY.Minimum
            If maxY = minY Then maxY = minY + 1
            ' AxisY.Interval is ignored: the step always comes from PasoRedondo, whereas the
            ' library uses an Interval that has been set.
            Dim paso = PasoRedondo((maxY - minY) / 5)
            maxY = Math.Ceiling(maxY / paso) * paso
            minY = Math.Floor(minY / paso) * paso

            Dim fy = area.AxisY.LabelStyle.Font
            Dim fx = area.AxisX.LabelStyle.Font
            Dim margenIzq = If(area.AxisY.LabelStyle.Enabled, CInt(Math.Max(g.MeasureString(Texto(maxY, area.AxisY.LabelStyle.Format), fy).Width, g.MeasureString(Texto(minY, area.AxisY.LabelStyle.Format), fy).Width)) + 6, 4)
            If area.AxisY.Title <> "" Then margenIzq += CInt(g.MeasureString(area.AxisY.Title, fy).Height) + 2
            ' A non-zero LabelStyle.Angle only doubles the height of the label band. The label
            ' text is never rotated, unlike the library.
            Dim margenInf = If(area.AxisX.LabelStyle.Enabled, CInt(g.MeasureString("Xg", fx).Height) * If(area.AxisX.LabelStyle.Angle <> 0, 2, 1) + 6, 4)
            If area.AxisX.Title <> "" Then margenInf += CInt(g.MeasureString(area.AxisX.Title, fx).Height) + 2
            Dim plot As New Rectangle(zona.X + margenIzq, zona.Y + 4, zona.Width - margenIzq - 6, zona.Height - margenInf - 4)
            If plot.Width < 10 OrElse plot.Height < 10 Then Return
            Using b As New SolidBrush(area.BackColor)
                g.FillRectangle(b, plot)
            End Using
            Dim Y = Function(v As Double) CSng(plot.Bottom - (v - minY) / (maxY - minY) * plot.Height)

            ' Horizontal grid and Y labels.
            Dim v0 = minY
            While v0 <= maxY + paso / 2
                If area.AxisY.MajorGrid.Enabled Then
                    Using pen As New Pen(area.AxisY.MajorGrid.LineColor)
                        g.DrawLine(pen, plot.Left, Y(v0), plot.Right, Y(v0))
                    End Using
                End If
                If area.AxisY.LabelStyle.Enabled Then
                    Dim t = Texto(v0, area.AxisY.LabelStyle.Format)
                    Dim sz = g.MeasureString(t, fy)
                    g.DrawString(t, fy, Brushes.Black, plot.Left - sz.Width - 3, Y(v0) - sz.Height / 2)
                End If
                v0 += paso
            End While
            g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom)
            g.DrawLine(Pens.Black, plot.Left, Y(Math.Max(minY, 0)), plot.Right, Y(Math.Max(minY, 0)))

            ' X labels.
            Dim anchoCat As Single = CSng(plot.Width / categorias.Count)
            ' AxisX.Interval is ignored, so every category gets its own label however many there
            ' are.
            For i = 0 To categorias.Count - 1
                Dim cx = plot.Left + anchoCat * i
                If area.AxisX.MajorGrid.Enabled AndAlso i > 0 Then
                    Using pen As New Pen(area.AxisX.MajorGrid.LineColor)
                        g.DrawLine(pen, cx, plot.Top, cx, plot.Bottom)
                    End Using
                End If
                If area.AxisX.LabelStyle.Enabled Then
                    Dim fmt As New StringFormat() With {.Alignment = StringAlignment.Center}
                    g.DrawString(categorias(i), fx, Brushes.Black, New RectangleF(cx, plot.Bottom + 3, anchoCat, margenInf), fmt)
                End If
            Next
            If area.AxisX.Title <> "" Then
                Dim fmt As New StringFormat() With {.Alignment = StringAlignment.Center}
                g.DrawString(area.AxisX.Title, fx, Brushes.Black, New RectangleF(plot.Left, zona.Bottom - g.MeasureString("Xg", fx).Height, plot.Width, 40), fmt)
            End If
            If area.AxisY.Title <> "" Then
                g.DrawString(area.AxisY.Title, fy, Brushes.Black, zona.X, plot.Top)
            End If

            ' Columns, stacked within their group.
            Dim base(grupos.Count - 1, categorias.Count - 1) As Double
            Dim baseNeg(grupos.Count - 1, categorias.Count - 1) As Double
            Dim anchoBarra As Single = If(grupos.Count > 0, anchoCat * 0.8F / grupos.Count, 0)
            For Each s In series.Where(EsColumna)
                Dim gi = grupoDe(s)
                Using b As New SolidBrush(ColorDe(s, Me.Series.IndexOf(s)))
                    For Each p In s.Points
                        Dim ci = Cat(p)
                        Dim v = p.YValues(0)
                        Dim desde As Double = 0, hasta As Double = v
                        If EsApilada(s) Then
                            If v >= 0 Then desde = base(gi, ci) : base(gi, ci) += v : hasta = base(gi, ci) _
                            Else desde = baseNeg(gi, ci) : baseNeg(gi, ci) += v : hasta = baseNeg(gi, ci)
                        End If
                        Dim x = plot.Left + anchoCat * ci + anchoCat * 0.1F + anchoBarra * gi
                        Dim y1 = Y(Math.Max(desde, hasta)), y2 = Y(Math.Min(desde, hasta))
                        If y2 - y1 > 0 Then g.FillRectangle(b, x, y1, Math.Max(anchoBarra - 2, 1), y2 - y1)
                        If s.IsValueShownAsLabel AndAlso v <> 0 Then
                            Dim t = Texto(v, s.LabelFormat)
                            Dim sz = g.MeasureString(t, s.Font)
                            g.DrawString(t, s.Font, Brushes.Black, x + (anchoBarra - sz.Width) / 2, y1 - sz.Height)
                        End If
                    Next
                End Using
            Next

            ' Lines and other types as polylines through the category centres.
            For Each s In series.Where(Function(x) Not EsColumna(x))
                ' Every type other than the column kinds, including Pie, Doughnut, Area, Point,
                ' Bubble and Spline, is drawn as a straight polyline with dot markers, unlike the
                ' library's own renderings of those types.
                Dim puntos = s.Points.Select(Function(p) New PointF(plot.Left + anchoCat * Cat(p) + anchoCat / 2, Y(p.YValues(0)))).ToArray()
                Using pen As New Pen(ColorDe(s, Me.Series.IndexOf(s)), Math.Max(s.BorderWidth, 1))
                    If puntos.Length > 1 Then g.DrawLines(pen, puntos)
                    For Each pt In puntos
                        g.FillEllipse(pen.Brush, pt.X - 2, pt.Y - 2, 4, 4)
                    Next
                End Using
                If s.IsValueShownAsLabel Then
                    For i = 0 To puntos.Length - 1
                        g.DrawString(Texto(s.Points(i).YValues(0), s.LabelFormat), s.Font, Brushes.Black, puntos(i).X, puntos(i).Y - 14)
                    Next
                End If
            Next
        End Sub

        Private Shared Function PasoRedondo(bruto As Double) As Double
            If bruto <= 0 Then Return 1
            Dim mag = Math.Pow(10, Math.Floor(Math.Log10(bruto)))
            For Each m In {1.0, 2.0, 2.5, 5.0, 10.0}
                If bruto <= m * mag Then Return m * mag
            Next
            Return 10 * mag
        End Function
    End Class

End Namespace
