Imports System.Reflection
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Apoyo común de las pruebas: consultas a la BD, acceso por reflexión a los miembros privados de
''' los formularios y contestación de sus diálogos modales. Además la red de seguridad
''' (VigilarDialogos): un MessageBox que quede abierto más de 8 segundos (nadie lo contestó) se
''' cierra y su texto se escribe en la salida, para que una prueba falle en vez de dejar la corrida
''' colgada.
''' </summary>
Friend Module TestUi
    Private Const Miembros As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Private _vigia As System.Threading.Timer
    Private ReadOnly _vistos As New Dictionary(Of Form, DateTime)
    Private _numero As Integer = 0

    Sub VigilarDialogos()
        If _vigia IsNot Nothing Then Return
        _vigia = New System.Threading.Timer(AddressOf Revisar, Nothing, 1000, 1000)
    End Sub

    Private Sub Revisar(estado As Object)
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If f.GetType().Name <> "MessageBoxForm" OrElse f.IsDisposed Then Continue For
                SyncLock _vistos
                    If Not _vistos.ContainsKey(f) Then _vistos(f) = Now
                    If (Now - _vistos(f)).TotalSeconds < 8 Then Continue For
                    _vistos.Remove(f)
                End SyncLock
                Console.WriteLine("[TestUi] diálogo sin respuesta cerrado: " & f.Text & " | " &
                                  String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                f.BeginInvoke(New MethodInvoker(Sub() f.Close()))
            Next
        Catch
        End Try
    End Sub

    ' ── base de datos ──────────────────────────────────────────────────

    Function Sql(q As String, ParamArray p As MySqlParameter()) As Object
        Return DatabaseHelper.ExecuteScalar(q, p)
    End Function

    Function Parametro(nombre As String, valor As Object) As MySqlParameter
        Return New MySqlParameter(nombre, valor)
    End Function

    ''' <summary>Un número nuevo por prueba y corrida (series, documentos, RUC).</summary>
    Function NumeroNuevo() As Integer
        _numero += 1
        Return CInt(Now.TimeOfDay.TotalSeconds Mod 80000) * 10 + _numero
    End Function

    ' ── reflexión sobre formularios y objetos ──────────────────────────

    ''' <summary>Llama a un método del objeto, también privado (p. ej. un manejador de eventos).</summary>
    Function Llamar(obj As Object, metodo As String, ParamArray args As Object()) As Object
        Return obj.GetType().GetMethod(metodo, Miembros).Invoke(obj, args)
    End Function

    ''' <summary>Corre el manejador de clic <paramref name="handler"/> del objeto, con él como remitente.</summary>
    Sub Clic(obj As Object, handler As String)
        Llamar(obj, handler, obj, EventArgs.Empty)
    End Sub

    ''' <summary>Un miembro del objeto por su nombre: los controles WithEvents son propiedades, lo demás campos.</summary>
    Function Miembro(obj As Object, nombre As String) As Object
        Dim p = obj.GetType().GetProperty(nombre, Miembros)
        If p IsNot Nothing Then Return p.GetValue(obj)
        Return obj.GetType().GetField(nombre, Miembros).GetValue(obj)
    End Function

    ''' <summary>Un control (u otro miembro) del objeto por su nombre, con su tipo.</summary>
    Function Miembro(Of T)(obj As Object, nombre As String) As T
        Return CType(Miembro(obj, nombre), T)
    End Function

    ''' <summary>La instancia por defecto de un formulario (My.Forms), la que usan sus llamadores.</summary>
    Function PorDefecto(Of T)() As T
        Dim forms = GetType(BDTools).Assembly.GetType("RalraLio.My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing)
        Return CType(forms.GetType().GetProperty(GetType(T).Name).GetValue(forms), T)
    End Function

    ''' <summary>Los controles que contiene <paramref name="c"/>, a cualquier profundidad.</summary>
    Function TodosLosControles(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(TodosLosControles(x)))
    End Function

    ' ── diálogos modales ───────────────────────────────────────────────

    ''' <summary>
    ''' Corre la acción contestando cada ventana modal que abra: responder recibe la ventana y la
    ''' llena o la cierra (devuelve True cuando la atendió). Una ventana que sigue abierta pasado un
    ''' minuto se cierra a la fuerza y se informa (devuelve False).
    ''' </summary>
    Function ConDialogos(accion As Action, responder As Func(Of Form, Boolean)) As Boolean
        Dim vistas As New HashSet(Of Form)
        Dim inicio = Date.Now, colgada = False
        Using t As New Timer With {.Interval = 150}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not f.Modal OrElse Not f.Visible Then Continue For
                                       If (Date.Now - inicio).TotalSeconds > 60 Then
                                           colgada = True : f.Enabled = True : f.Close()
                                       ElseIf Not vistas.Contains(f) AndAlso responder(f) Then
                                           vistas.Add(f)
                                       End If
                                   Next
                               End Sub
            t.Start()
            accion()
        End Using
        Return Not colgada
    End Function

    ''' <summary>Cierra con Aceptar el cuadro de mensaje (o cualquier ventana modal sin más datos) y,
    ''' si se da <paramref name="mensajes"/>, guarda allí su texto.</summary>
    Function Aceptar(f As Form, Optional mensajes As List(Of String) = Nothing) As Boolean
        If mensajes IsNot Nothing Then
            ' El cuadro de mensaje de Mono guarda su texto en un campo, no en un control.
            Dim textos = f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).
                Where(Function(c) c.FieldType Is GetType(String)).Select(Function(c) Convert.ToString(c.GetValue(f)))
            mensajes.Add(String.Join(" ", textos) & " " & f.Text)
        End If
        f.DialogResult = DialogResult.OK
        Return True
    End Function

    ''' <summary>Contesta con <paramref name="r"/> cada diálogo modal que se abra mientras dure.</summary>
    Function Responder(r As DialogResult) As Timer
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If f.Modal Then f.DialogResult = r : f.Close()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function
    ''' <summary>A signing certificate for the company made for the test: openssl makes the key and a
    ''' self-signed certificate in a .p12 (legacy algorithms, which every PKCS#12 reader here opens),
    ''' and the program's session (Declaraciones) takes it as the company's certificate.</summary>
    Sub UsarCertificadoDePrueba(carpeta As String, ruc As String)
        IO.Directory.CreateDirectory(carpeta)
        Dim p12 As String = IO.Path.Combine(carpeta, "firma.p12")
        Ejecutar("openssl", $"req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN={ruc} -keyout ""{carpeta}/k.pem"" -out ""{carpeta}/c.pem""")
        Ejecutar("openssl", $"pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -in ""{carpeta}/c.pem"" -inkey ""{carpeta}/k.pem"" -out ""{p12}"" -passout pass:clave123")
        Declaraciones.Certificados = p12
        Declaraciones.CertPassword = "clave123"
    End Sub

    ''' <summary>The program calls SUNAT's WCF services synchronously on the UI thread. Under Mono, on
    ''' a busy core, the HTTP stack may post a continuation to the WinForms context of that blocked
    ''' thread, and the call waits out its timeout: a test that reaches the SOAP stand-in keeps its
    ''' thread on a plain context, which no form put up later replaces.</summary>
    Sub SinContextoDeVentanas()
        WindowsFormsSynchronizationContext.AutoInstall = False
        Threading.SynchronizationContext.SetSynchronizationContext(New Threading.SynchronizationContext())
    End Sub

    Private Sub Ejecutar(exe As String, args As String)
        Using p As Process = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardError = True})
            Dim err As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(exe & ": " & err)
        End Using
    End Sub
    ''' <summary>The logo that login leaves in LogoEmpresaPath (LoginsUser takes it from the company's BLOB).</summary>
    Sub UsarLogoDePrueba()
        Dim logo = IO.Path.Combine(IO.Path.GetTempPath(), "ralralio_logo.png")
        If Not IO.File.Exists(logo) Then
            Using bmp As New Drawing.Bitmap(300, 100), g = Drawing.Graphics.FromImage(bmp)
                g.Clear(Drawing.Color.White)
                g.DrawString("EMPRESA DEMO", New Drawing.Font("DejaVu Sans", 20), Drawing.Brushes.Navy, 10, 30)
                bmp.Save(logo, Drawing.Imaging.ImageFormat.Png)
            End Using
        End If
        Declaraciones.LogoEmpresaPath = logo
    End Sub
End Module

''' <summary>
''' Contesta los diálogos modales que abren los formularios durante una prueba: primero le ofrece
''' cada ventana nueva a la función de la prueba; un cuadro de mensaje se contesta Sí/Aceptar y su
''' texto queda en <see cref="Mensajes"/>.
''' </summary>
Friend Class Respondedor
    Implements IDisposable

    Private ReadOnly _timer As New Timer() With {.Interval = 100}
    Private ReadOnly _vistas As New HashSet(Of Form)
    Private ReadOnly _alAbrir As Func(Of Form, Boolean)
    Public ReadOnly Mensajes As New List(Of String)

    Public Sub New(Optional alAbrir As Func(Of Form, Boolean) = Nothing)
        _alAbrir = alAbrir
        For Each f As Form In Application.OpenForms
            _vistas.Add(f)
        Next
        AddHandler _timer.Tick, AddressOf Revisar
        _timer.Start()
    End Sub

    ''' <summary>Pulsa, después del tic actual, el botón (o elemento de barra) de nombre o texto dado.</summary>
    Public Shared Sub Pulsar(f As Form, cual As String)
        Dim hijos = TodosLosControles(f).ToList()
        Dim b = hijos.OfType(Of Button)().FirstOrDefault(Function(x) x.Name = cual OrElse x.Text.Replace("&", "") = cual)
        If b IsNot Nothing Then f.BeginInvoke(New Action(AddressOf b.PerformClick)) : Return
        Dim t = hijos.OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).First(Function(x) x.Name = cual OrElse x.Text = cual)
        f.BeginInvoke(New Action(AddressOf t.PerformClick))
    End Sub

    Private Sub Revisar(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If _vistas.Contains(f) OrElse Not f.Visible Then Continue For
            _vistas.Add(f)
            If f.GetType().Name = "MessageBoxForm" Then
                Dim campo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                Mensajes.Add(f.Text & ": " & If(campo Is Nothing, "", Convert.ToString(campo.GetValue(f))))
                Dim botones = TodosLosControles(f).OfType(Of Button)().ToList()
                Dim si = botones.FirstOrDefault(Function(b) {"Yes", "Sí", "OK", "Aceptar"}.Contains(b.Text.Replace("&", "")))
                Dim b2 = If(si, botones.FirstOrDefault())
                If b2 IsNot Nothing Then f.BeginInvoke(New Action(AddressOf b2.PerformClick)) Else f.BeginInvoke(New Action(AddressOf f.Close))
            ElseIf _alAbrir Is Nothing OrElse Not _alAbrir(f) Then
                Mensajes.Add(f.Text)
                f.BeginInvoke(New Action(AddressOf f.Close))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class
