' Shows a dialog with an embedded WebView2 map where the user places a pin for an address and gets
' its coordinates back. On load the form prepares WebView2, subscribes to page messages and loads
' a page built in memory that uses Leaflet, OpenStreetMap tiles and Nominatim geocoding. The page
' centres on the given coordinates or geocodes the address, and its confirm button posts the pin
' as JSON. The message handler fills Lat and Lng, sets Confirmado and closes with OK, while the
' cancel button closes with Cancel and leaves Confirmado False.
Imports System.IO
Imports System.Text
Imports Microsoft.Web.WebView2.Core
Imports Newtonsoft.Json

Public Class frmMapaDireccion

    Private ReadOnly _direccion As String
    Private ReadOnly _distrito As String
    ''' <summary>
    ''' Initial pin position; a zero in either coordinate means no known point (see ConstruirHtml).
    ''' </summary>
    Private ReadOnly _lat0 As Double
    Private ReadOnly _lng0 As Double

    Public ReadOnly Property Lat As Double
    Public ReadOnly Property Lng As Double
    ''' <summary>
    ''' Becomes True only when a valid message arrives from the page, so callers should read Lat and
    ''' Lng only when this is True.
    ''' </summary>
    Public ReadOnly Property Confirmado As Boolean

    Public Sub New(direccion As String, Optional lat As Double = 0, Optional lng As Double = 0, Optional distrito As String = "")
        ' A null argument becomes an empty string, so ConstruirHtml never serializes Nothing.
        _direccion = (If(direccion, "")).Trim()
        _distrito = (If(distrito, "")).Trim()
        _lat0 = lat
        _lng0 = lng
        InitializeComponent()
        ' Wired after InitializeComponent because that call creates btnCancelar.
        AddHandler btnCancelar.Click, Sub()
                                          DialogResult = DialogResult.Cancel
                                          Close()
                                      End Sub
    End Sub

    ' ─────────────────────────────────────────────────────────────
    '   MESSAGE HANDLER : recibe { lat, lng } del JS al pulsar "Usar esta ubicación"
    ' ─────────────────────────────────────────────────────────────
    Private Sub Web_MessageReceived(sender As Object, e As CoreWebView2WebMessageReceivedEventArgs)
        Try
            ' An empty or blank message is ignored and the dialog stays open.
            Dim json As String = e.TryGetWebMessageAsString()
            If String.IsNullOrWhiteSpace(json) Then Return
            Dim obj As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(json)
            ' Writes the backing fields of the read-only properties; the keys match the object
            ' posted by the page's confirm button.
            _Lat = Convert.ToDouble(obj("lat"))
            _Lng = Convert.ToDouble(obj("lng"))
            _Confirmado = True
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' On malformed JSON the error is logged, nothing is confirmed and the form stays open.
            EventLogHelper.LogError("frmMapaDireccion.MessageReceived", ex, Nothing)
        End Try
    End Sub

    ' ─────────────────────────────────────────────────────────────
    '   HTML (Leaflet + OpenStreetMap, sin API key)
    '   - geocodifica la dirección; pin draggable; click en el mapa
    '   - botones: Buscar, y "Usar esta ubicación" (postMessage al host)
    ' ─────────────────────────────────────────────────────────────
    Private Function ConstruirHtml() As String
        ' Serializing produces a quoted, escaped JavaScript string literal, so quotes in the
        ' address do not break the script.
        Dim dirJs As String = JsonConvert.SerializeObject(_direccion)
        Dim distJs As String = JsonConvert.SerializeObject(_distrito)
        ' Both values must be nonzero; for example lat -12.1 with lng 0 gives "false", and the
        ' page then geocodes instead.
        Dim tieneCentro As String = If(_lat0 <> 0 AndAlso _lng0 <> 0, "true", "false")
        ' Invariant culture keeps the decimal point, so -12.05 is written as -12.05 and not
        ' -12,05, which would be invalid JavaScript.
        Dim latJs As String = _lat0.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Dim lngJs As String = _lng0.ToString(System.Globalization.CultureInfo.InvariantCulture)

        Dim sb As New StringBuilder()
        sb.AppendLine("<!DOCTYPE html><html lang='es'><head><meta charset='utf-8'>")
        sb.AppendLine("<meta name='viewport' content='width=device-width, initial-scale=1'>")
        sb.AppendLine("<link rel='stylesheet' href='https://cdnjs.cloudflare.com/ajax/libs/leaflet/1.9.4/leaflet.min.css'>")
        sb.AppendLine("<style>html,body{margin:0;height:100%;font-family:Segoe UI,Arial,sans-serif}")
        sb.AppendLine("#map{position:absolute;top:0;left:0;right:0;bottom:56px}")
        sb.AppendLine("#bar{position:absolute;left:0;right:0;bottom:0;height:56px;display:flex;gap:8px;align-items:center;padding:0 10px;background:#f4f6f8;box-sizing:border-box}")
        sb.AppendLine("#q{flex:1;height:34px;font-size:14px;padding:0 8px}#b{height:38px;padding:0 16px;font-size:14px;font-weight:600;background:#27ae60;color:#fff;border:0;border-radius:6px;cursor:pointer}")
        sb.AppendLine("#s{height:34px;padding:0 10px;font-size:13px;background:#2980b9;color:#fff;border:0;border-radius:6px;cursor:pointer}")
        sb.AppendLine("#hint{position:absolute;top:8px;left:50px;right:8px;z-index:1000;background:rgba(255,243,205,0.96);color:#7a4b00;border:1px solid #ffe08a;padding:5px 10px;border-radius:6px;font-size:12px;display:none}</style></head><body>")
        sb.AppendLine("<div id='map'></div>")
        sb.AppendLine("<div id='hint'></div>")
        sb.AppendLine("<div id='bar'><input id='q' placeholder='Buscar dirección...'><button id='s'>Buscar</button><button id='b'>Usar esta ubicación</button></div>")
        sb.AppendLine("<script src='https://cdnjs.cloudflare.com/ajax/libs/leaflet/1.9.4/leaflet.min.js'></script>")
        sb.AppendLine("<script>")
        sb.AppendLine("var DIR=" & dirJs & "; var DIST=" & distJs & "; var TIENE=" & tieneCentro & "; var LAT0=" & latJs & ", LNG0=" & lngJs & ";")
        sb.AppendLine("var lima=[-12.0464,-77.0428];")
        ' With a known point the view opens at zoom 17, otherwise at the lima fallback at zoom 12.
        sb.AppendLine("var map=L.map('map').setView(TIENE?[LAT0,LNG0]:lima, TIENE?17:12);")
        sb.AppendLine("L.tileLayer('https://tile.openstreetmap.org/{z}/{x}/{y}.png',{maxZoom:19,attribution:'&copy; OpenStreetMap'}).addTo(map);")
        sb.AppendLine("var mk=L.marker(TIENE?[LAT0,LNG0]:lima,{draggable:true}).addTo(map);")
        ' Clicking the map moves the same draggable marker that the confirm button reads.
        sb.AppendLine("map.on('click',function(e){mk.setLatLng(e.latlng);});")
        sb.AppendLine("document.getElementById('q').value=DIR;")
        ' Normalizador de peruanismos (Jr -> jirón) antes de geocodificar
        sb.AppendLine("function norm(q){q=(q||'').trim();")
        ' Expands abbreviations only when followed by whitespace, e.g. "Jr. Ucayali 123" becomes
        ' "Jirón Ucayali 123".
        sb.AppendLine(" q=q.replace(/\bJr\.?(?=\s)/gi,'Jirón').replace(/\bAv\.?(?=\s)/gi,'Avenida').replace(/\bCa\.?(?=\s)/gi,'Calle').replace(/\b(Psje|Pje)\.?(?=\s)/gi,'Pasaje').replace(/\bMz\.?(?=\s)/gi,'Manzana');")
        ' Appends the country unless it is already named, so the previous example ends as "Jirón
        ' Ucayali 123, Lima, Perú".
        sb.AppendLine(" if(!/per[uú]/i.test(q)) q=q+', Lima, Perú'; return q;}")
        ' Geocodificación por capas: dirección completa -> sin número -> distrito
        sb.AppendLine("function geo1(q){return fetch('https://nominatim.openstreetmap.org/search?format=json&countrycodes=pe&limit=1&q='+encodeURIComponent(q)).then(function(r){return r.json();});}")
        ' Uses only the first hit; returns false on an empty result so geocode can try the next,
        ' broader query.
        sb.AppendLine("function poner(a,z){if(a&&a.length){var p=[parseFloat(a[0].lat),parseFloat(a[0].lon)];mk.setLatLng(p);map.setView(p,z);return true;}return false;}")
        sb.AppendLine("function hint(t){try{var h=document.getElementById('hint');if(t){h.textContent=t;h.style.display='block';}else{h.style.display='none';}}catch(e){}}")
        sb.AppendLine("function geocode(raw){if(!raw)return;hint('');")
        ' Each fallback uses a lower zoom: 17 for the full address, 16 for the street, 15 for the
        ' district.
        sb.AppendLine(" geo1(norm(raw)).then(function(a){ if(poner(a,17)){return;}")
        ' Removes only the last number, one with no digit after it, e.g. "Av. Arequipa 1520,
        ' Lince" becomes "Av. Arequipa , Lince".
        sb.AppendLine("  var sinNum=norm(raw.replace(/\s(\d{1,5}[A-Za-z]?)(?=[\s,]|$)(?![\s\S]*\d)/,' ').replace(/\s{2,}/g,' ').trim());")
        sb.AppendLine("  geo1(sinNum).then(function(b){ if(poner(b,16)){hint('Calle aproximada: arrastra el pin al número exacto.');return;}")
        ' Without a district the search stops and the pin stays where it was.
        sb.AppendLine("   var d=(DIST||'').trim(); if(!d){return;}")
        sb.AppendLine("   geo1(norm(d)).then(function(c){ if(poner(c,15)){hint('No se ubicó la dirección exacta. Centrado en el distrito: arrastra el pin al punto de entrega.');} }); }); }).catch(function(){});}")
        ' A known point from the constructor is kept as is and no search runs at start.
        sb.AppendLine("if(!TIENE) geocode(DIR);")
        sb.AppendLine("document.getElementById('s').onclick=function(){geocode(document.getElementById('q').value);};")
        ' The payload shape must match what Web_MessageReceived reads.
        sb.AppendLine("document.getElementById('b').onclick=function(){ var ll=mk.getLatLng(); window.chrome.webview.postMessage(JSON.stringify({lat:ll.lat,lng:ll.lng})); };")
        sb.AppendLine("</script></body></html>")
        Return sb.ToString()
    End Function

    Private Async Sub frmMapaDireccion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any failure of this styling call is ignored so the map still loads.
        Try : HtmlString.FormBaccolor(Me) : Catch : End Try
        Try
            ' Browser data goes in a per-user folder under LocalApplicationData rather than next
            ' to the executable.
            Dim dataFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "RalraLio", "WebView2")
            Dim env As CoreWebView2Environment = Await CoreWebView2Environment.CreateAsync(Nothing, dataFolder, Nothing)
            Await _web.EnsureCoreWebView2Async(env)
            If _web.CoreWebView2 IsNot Nothing Then
                _web.CoreWebView2.Settings.AreDevToolsEnabled = False
                _web.CoreWebView2.Settings.IsStatusBarEnabled = False
                ' Setting the user agent may throw; the failure is ignored and the default is
                ' kept.
                Try : _web.CoreWebView2.Settings.UserAgent = "Mozilla/5.0 (Windows NT 10.0; Win64; x64) RalraLio-POS (+https://vendor.example; soporte@vendor.example)" : Catch : End Try
                ' Subscribed before navigation so the page's first message is not missed.
                AddHandler _web.CoreWebView2.WebMessageReceived, AddressOf Web_MessageReceived
                _web.CoreWebView2.NavigateToString(ConstruirHtml())
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmMapaDireccion: WebView2 no disponible", ex, Nothing)
            ' Covers a missing WebView2 runtime or a failed setup; the dialog stays usable only
            ' for cancelling.
            lblAyuda.Text = "No se pudo abrir el mapa (falta WebView2 Runtime o internet). Guarda la dirección sin pin."
        End Try
    End Sub

End Class
