Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' Helper para crear iconos de formularios desde emojis
''' </summary>
Public Module FormIconHelper

    ''' <summary>
    ''' Crea un icono ICO desde un emoji de texto
    ''' </summary>
    ''' <param name="emoji">Emoji a convertir (ej: "📋", "📑")</param>
    ''' <param name="size">Tamaño del icono (por defecto 32)</param>
    ''' <param name="backgroundColor">Color de fondo (transparente por defecto)</param>
    ''' <returns>Icono listo para usar en formularios</returns>
    Public Function CrearIconoDesdeEmoji(ByVal emoji As String, _
                                          Optional ByVal size As Integer = 32, _
                                          Optional ByVal backgroundColor As Color = Nothing) As Icon

        ' An omitted argument arrives as the default Color (Empty), which is treated as
        ' transparent.
        If backgroundColor = Nothing Then backgroundColor = Color.Transparent

        ' A new Bitmap starts fully transparent, so skipping Clear leaves a transparent
        ' background.
        Using bmp As New Bitmap(size, size)
            Using g As Graphics = Graphics.FromImage(bmp)
                ' Configurar calidad de renderizado
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

                ' Limpiar fondo
                If backgroundColor <> Color.Transparent Then
                    g.Clear(backgroundColor)
                End If

                ' Configurar fuente para emoji (mayor tamaño = mejor resolución)
                Dim fontSize As Single = size * 0.7F
                ' The size is in pixels and tied to the bitmap, so the glyph scales with it. For
                ' example, 32 gives 22.4 px and 16 gives 11.2 px.
                Using font As New Font("Segoe UI Emoji", fontSize, FontStyle.Regular, GraphicsUnit.Pixel)
                    ' Calcular posición centrada
                    Dim textSize As SizeF = g.MeasureString(emoji, font)
                    ' Centers using the measured box. For example, a 26 px wide measure on a 32 px
                    ' bitmap gives x = 3. A measure wider than the bitmap gives a negative offset.
                    Dim x As Single = (size - textSize.Width) / 2
                    Dim y As Single = (size - textSize.Height) / 2

                    ' Dibujar emoji (color oscuro para visibilidad)
                    Using brush As New SolidBrush(Color.Black)
                        g.DrawString(emoji, font, brush, x, y)
                    End Using
                End Using
            End Using

            ' Convertir bitmap a icono
            Dim hIcon As IntPtr = bmp.GetHicon()
            ' DestroyIcon runs in Finally even on return, so the returned icon must not depend on
            ' hIcon. The Clone is what returns a separate copy.
            Try
                Dim ico As Icon = Icon.FromHandle(hIcon)
                ' Clonar el icono para liberar los recursos del handle
                Return CType(ico.Clone(), Icon)
            Finally
                ' Liberar el handle temporal
                NativeMethods.DestroyIcon(hIcon)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Crea iconos de varios tamaños desde un emoji y devuelve el más grande
    ''' </summary>
    Public Function CrearIconoMultiSize(ByVal emoji As String, ByVal ParamArray sizes() As Integer) As Icon
        ' A call with no sizes (an empty ParamArray) uses 16, 32, 48 and 64.
        If sizes Is Nothing OrElse sizes.Length = 0 Then
            sizes = New Integer() {16, 32, 48, 64}
        End If

        ' Crear iconos en diferentes tamaños
        Dim iconos As New List(Of Icon)
        ' Every size builds a full Icon, but only the widest is returned. With equal widths, the
        ' first one in the list wins.
        For Each sz As Integer In sizes
            iconos.Add(CrearIconoDesdeEmoji(emoji, sz))
        Next

        ' Devolver el icono más grande
        Dim mayor As Icon = iconos.OrderByDescending(Function(i) i.Width).First()
        For Each ico As Icon In iconos
            If ico IsNot mayor Then ico.Dispose()
        Next
        Return mayor
    End Function

    ''' <summary>
    ''' Aplica un emoji como icono a un formulario
    ''' </summary>
    Public Sub AplicarEmojiComoIcono(ByVal form As Form, ByVal emoji As String, _
                                      Optional ByVal size As Integer = 32)
        ' Any failure is swallowed, and the form keeps whatever icon it already had.
        Try
            form.Icon = CrearIconoDesdeEmoji(emoji, size)
        Catch ex As Exception
            ' Debug.WriteLine is compiled only in DEBUG builds, so release builds give no trace of
            ' the failure.
            Debug.WriteLine($"Error al aplicar emoji como icono: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Lista de emojis predefinidos para los formularios del sistema
    ''' </summary>
    Private _EmojisPredefinidos As New Dictionary(Of String, String) From {
        {"grilla", "📋"},
        {"tabla", "📑"},
        {"excel", "📗"},
        {"pdf", "📄"},
        {"descargar", "⬇️"},
        {"subir", "⬆️"},
        {"carpeta", "📁"},
        {"buscar", "🔍"},
        {"nuevo", "➕"},
        {"editar", "✏️"},
        {"eliminar", "🗑️"},
        {"guardar", "💾"},
        {"imprimir", "🖨️"},
        {"email", "✉️"},
        {"calendario", "📅"},
        {"reloj", "🕐"},
        {"configuracion", "⚙️"},
        {"usuario", "👤"},
        {"grupo", "👥"},
        {"documento", "📄"},
        {"grafico", "📊"},
        {"dinero", "💰"},
        {"camion", "🚚"},
        {"paquete", "📦"},
        {"check", "✅"},
        {"error", "❌"},
        {"advertencia", "⚠️"},
        {"info", "ℹ️"}
    }

    ''' <summary>
    ''' Obtiene los emojis predefinidos por nombre
    ''' </summary>
    Public ReadOnly Property EmojisPredefinidos() As Dictionary(Of String, String)
        Get
            ' Returns the live dictionary. Changes made by callers affect every later ObtenerEmoji
            ' lookup.
            Return _EmojisPredefinidos
        End Get
    End Property

    ''' <summary>
    ''' Obtiene un emoji por su nombre clave
    ''' </summary>
    Public Function ObtenerEmoji(ByVal nombre As String) As String
        ' nombre must not be Nothing, or ToLower throws. Keys are all lowercase, so the lookup
        ' ignores the caller's casing.
        If EmojisPredefinidos.ContainsKey(nombre.ToLower()) Then
            Return EmojisPredefinidos(nombre.ToLower())
        End If
        ' Unknown names get the same emoji as the "pdf" and "documento" keys.
        Return "📄" ' Emoji por defecto
    End Function

    ' Método para liberar iconos creados
    Private Class NativeMethods
        <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
        Public Shared Function DestroyIcon(ByVal handle As IntPtr) As Boolean
        End Function
    End Class

End Module
