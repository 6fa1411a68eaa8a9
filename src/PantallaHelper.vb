Imports System.Runtime.CompilerServices

''' <summary>
''' Gestiona el tamaño de las pantallas para que TODO el contenido quede
''' accesible al cargar, sin que quede fuera del área visible.
''' Se apoya en el escritorio de trabajo real (sin barra de tareas): si la
''' pantalla no cabe entera, encoge el formulario y activa scroll automático.
''' • Iniciar() engancha UNA sola vez, al quedar inactiva la aplicación, un
'''   escaneo de los formularios abiertos que aún no se han tratado. Así, sin
'''   tocar ni un solo Load, todos los formularios se adaptan solos al abrirse
'''   (a los MDI hijo sólo se les asegura el scroll).
''' • Adaptar() permite además encajar un formulario concreto al llamarlo en su
'''   Load. Nunca lanza excepción (se envuelve en try/catch).
''' </summary>
Public Module PantallaHelper

    ''' <summary>Margen que se resta al ancho y al alto del escritorio útil
    ''' para las ventanas grandes.</summary>
    Private Const MARGEN As Integer = 16

    ' Formularios ya tratados, para no repetir el ajuste. ConditionalWeakTable
    ' no retiene la referencia: si el formulario se cierra y se destruye, la
    ' entrada se libera sola. Como valor basta una marca.
    Private ReadOnly _yaAdaptados As New ConditionalWeakTable(Of Form, Object)()

    Private _enganchado As Boolean = False

    ''' <summary>
    ''' Activa el ajuste automático de todos los formularios de la aplicación
    ''' SIN tocar cada Load: engancha al quedar inactiva la app un escaneo que
    ''' adapta cualquier formulario abierto todavía no tratado. Idempotente:
    ''' llamarlo más de una vez no duplica el enganche.
    ''' </summary>
    Public Sub Iniciar()
        If _enganchado Then Return
        _enganchado = True
        ' Application.Idle stays subscribed for the life of the application. The _enganchado flag
        ' keeps the handler from being added twice.
        AddHandler Application.Idle, AddressOf AlQuedarOcioso
    End Sub

    ''' <summary>
    ''' Al quedar inactiva la aplicación, repasa los formularios abiertos y
    ''' adapta los que aún no se trataron. No repite los ya tratados, así que el
    ''' coste es despreciable.
    ''' </summary>
    Private Sub AlQuedarOcioso(sender As Object, e As EventArgs)
        ' Recopila primero en una lista: durante el recorrido se pueden abrir
        ' ventanas y tocar OpenForms a la vez provocaría una excepción por
        ' colección modificada.
        Dim abiertos As New List(Of Form)()
        Try
            Dim col As FormCollection = Application.OpenForms
            For i As Integer = 0 To col.Count - 1
                abiertos.Add(col(i))
            Next
        Catch
            ' If the open forms can't be read, this idle pass is skipped. The next Idle event
            ' tries again.
            Return
        End Try

        For Each f As Form In abiertos
            If f Is Nothing Then Continue For
            Dim marca As Object = Nothing
            If _yaAdaptados.TryGetValue(f, marca) Then Continue For
            ' The form is marked before Adaptar runs. A form whose Adaptar fails is therefore not
            ' retried on later idle passes.
            _yaAdaptados.Add(f, Boolean.TrueString)
            Adaptar(f)
        Next
    End Sub

    ''' <summary>
    ''' Encaja el formulario en el área útil de la pantalla. A los formularios
    ''' con padre (MDI hijo) sólo se les asegura el scroll; los sin bordes, los
    ''' maximizados y los minimizados no se redimensionan.
    ''' </summary>
    Public Sub Adaptar(frm As Form)
        If frm Is Nothing OrElse frm.IsDisposed Then Return
        Try
            ' Scroll is checked before the early returns, so MDI children, maximized forms and
            ' borderless forms still get it.
            AsegurarDesplazamiento(frm)
            ' Que vuelva a comprobarse si luego el contenido crece o encoge.
            AddHandler frm.Resize, AddressOf AlCambiarTamano

            ' Los formularios hijo de un padre MDI se dibujan dentro de su área
            ' cliente, no en el escritorio: encajarlos contra el escritorio no
            ' tiene sentido. Para esos sólo se asegura el scroll (ya hecho).
            If frm.Parent IsNot Nothing Then Return

            ' Sólo se encajan los formularios autónomos en estado normal. Los
            ' maximizados, minimizados o sin bordes se dejan.
            If frm.WindowState <> FormWindowState.Normal Then Return
            ' Borderless forms are left as they are.
            If frm.FormBorderStyle = FormBorderStyle.None Then Return

            ' This uses the monitor that holds most of the form. WorkingArea excludes the taskbar.
            Dim area As Rectangle = Screen.FromControl(frm).WorkingArea

            ' Tamaño máximo posible dentro del área de trabajo, siempre dejando MARGEN.
            Dim maxAncho As Integer = Math.Max(320, area.Width - MARGEN)
            ' A 1366x728 working area gives a maximum of 1350x712. The 320x240 floor can exceed a
            ' very small working area.
            Dim maxAlto As Integer = Math.Max(240, area.Height - MARGEN)

            ' El tamaño mínimo se rebaja al máximo cuando el escritorio es más
            ' pequeño que el mínimo declarado del formulario.
            If frm.MinimumSize.Width > maxAncho OrElse frm.MinimumSize.Height > maxAlto Then
                ' MinimumSize is only lowered, never raised. This must come before the resize,
                ' because Size is clamped to MinimumSize.
                frm.MinimumSize = New Size(
                    Math.Min(frm.MinimumSize.Width, maxAncho),
                    Math.Min(frm.MinimumSize.Height, maxAlto))
            End If

            ' Si el formulario es más grande que el área útil, se reduce al máximo
            ' posible y AsegurarDesplazamiento() le activa scroll automático en caso
            ' necesario.
            Dim nuevoAncho As Integer = Math.Min(frm.Width, maxAncho)
            Dim nuevoAlto As Integer = Math.Min(frm.Height, maxAlto)
            ' The form only ever shrinks here. A form smaller than the area keeps its size.
            If nuevoAncho <> frm.Width OrElse nuevoAlto <> frm.Height Then
                frm.Size = New Size(nuevoAncho, nuevoAlto)
            End If

            ' Y por último lo devuelve dentro del área útil si se le quedase fuera.
            Dim x As Integer = frm.Left
            Dim y As Integer = frm.Top
            ' Right and bottom are clamped first, then left and top. If both apply, the top-left
            ' corner stays visible.
            If x + frm.Width > area.Right Then x = area.Right - frm.Width
            If y + frm.Height > area.Bottom Then y = area.Bottom - frm.Height
            If x < area.Left Then x = area.Left
            If y < area.Top Then y = area.Top
            If x <> frm.Left OrElse y <> frm.Top Then frm.Location = New Point(x, y)
        Catch ex As Exception
            Try : EventLogHelper.LogError("PantallaHelper.Adaptar", ex, If(frm IsNot Nothing, frm.Name, "")) : Catch : End Try
        End Try
    End Sub

    Private Sub AlCambiarTamano(sender As Object, e As EventArgs)
        Dim frm As Form = TryCast(sender, Form)
        If frm Is Nothing OrElse frm.IsDisposed Then Return
        ' Once AutoScroll is on, it is never turned off here.
        If frm.AutoScroll Then Return
        AsegurarDesplazamiento(frm)
    End Sub

    ''' <summary>Activa el desplazamiento automático si el contenido real de la
    ''' ventana es más grande que el área visible.</summary>
    Private Sub AsegurarDesplazamiento(frm As Form)
        Try
            If frm.AutoScroll Then Return
            If ContenidoDesborda(frm) Then
                frm.AutoScroll = True
            End If
        Catch
        End Try
    End Sub

    ''' <summary>True si algún control visible (no acoplado) queda fuera del
    ''' área cliente.</summary>
    Private Function ContenidoDesborda(frm As Form) As Boolean
        Dim cliente As Size = frm.ClientSize
        ' A minimized form has a zero client size and never counts as overflowing.
        If cliente.Width <= 0 OrElse cliente.Height <= 0 Then Return False
        ' Before the handle exists, child controls report Visible False. So hidden controls are
        ' skipped only after the handle is created.
        Dim handleCreado As Boolean = frm.IsHandleCreated

        ' Only direct children are measured. Overflow inside a nested panel does not turn on the
        ' form's scroll.
        For Each c As Control In frm.Controls
            If c Is Nothing Then Continue For
            ' Un control oculto no debe activar scroll.
            If handleCreado AndAlso Not c.Visible Then Continue For
            ' Los paneles acoplados se ajustan al formulario; no son guía fiable
            ' de contenido.
            If c.Dock <> DockStyle.None Then Continue For
            ' Only overflow to the right or bottom counts. A control at a negative position is
            ' skipped even if it also overflows the right or bottom edge.
            If c.Left < 0 OrElse c.Top < 0 Then Continue For
            If c.Right > cliente.Width OrElse c.Bottom > cliente.Height Then
                Return True
            End If
        Next
        Return False
    End Function

End Module
