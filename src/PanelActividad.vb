Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' Panel de actividad visible en un Form: se ancla al borde inferior y
''' muestra, en vivo, lo que la aplicación va haciendo (hora, acción,
''' detalle): emitir, consultar, abrir, etc. Cada aviso nuevo queda
''' visible sin tocar nada.
''' </summary>
Public Class PanelActividad

    ''' <summary>
    ''' Tipo only chooses the text color in Registrar. Info, and any value not listed there, is
    ''' shown in gray.
    ''' </summary>
    Public Enum Tipo
        Info = 0
        Exito = 1
        Aviso = 2
        Error_ = 3
    End Enum

    Private ReadOnly _contenedor As Panel
    Private ReadOnly _lista As ListView
    Private ReadOnly _titulo As Label

    ''' <summary>Tope de líneas conservadas (se recorta el backlog).</summary>
    Private Const TOPE_LINEAS As Integer = 300

    Public ReadOnly Property Control As Panel
        Get
            Return _contenedor
        End Get
    End Property

    Public Sub New(destino As Form, Optional alto As Integer = 132)
        _contenedor = New Panel With {
            .Dock = DockStyle.Bottom,
            .Height = alto,
            .BackColor = Color.White,
            .Padding = New Padding(0, 1, 0, 0)
        }

        _titulo = New Label With {
            .Dock = DockStyle.Top, .Height = 22,
            .Text = "  Actividad",
            .TextAlign = ContentAlignment.MiddleLeft,
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(31, 45, 61),
            .BackColor = Color.FromArgb(242, 244, 247)
        }

        _lista = New ListView With {
            .Dock = DockStyle.Fill, .View = View.Details,
            .FullRowSelect = True, .GridLines = False,
            .HeaderStyle = ColumnHeaderStyle.None,
            .BorderStyle = BorderStyle.None,
            .Font = New Font("Segoe UI", 8.5F),
            .BackColor = Color.White
        }
        _lista.Columns.Add("Hora", 58)
        _lista.Columns.Add("Acción", 130)
        ' There is no header row, because HeaderStyle is None. The wide Detalle column keeps
        ' long details on one line.
        _lista.Columns.Add("Detalle", 900)

        Dim menu As New ContextMenuStrip
        menu.Items.Add("Copiar todo", Nothing, Sub(s, e) CopiarTodo())
        menu.Items.Add("Limpiar", Nothing, Sub(s, e) _lista.Items.Clear())
        _lista.ContextMenuStrip = menu

        ' Filete superior de separación con el panel de trabajo.
        Dim filete As New Panel With {
            .Dock = DockStyle.Top, .Height = 1,
            .BackColor = Color.FromArgb(208, 213, 221)
        }

        ' Docked controls are laid out from the last one added to the first. So filete takes
        ' the very top, _titulo sits under it, and _lista fills what is left. Changing the add
        ' order moves the separator line.
        _contenedor.Controls.Add(_lista)
        _contenedor.Controls.Add(_titulo)
        _contenedor.Controls.Add(filete)
        destino.Controls.Add(_contenedor)
        ' Debe acoplarse antes que el contenido (que llena con Fill
        ' el espacio restante); si no, tapa las últimas filas del grid.
        _contenedor.SendToBack()
    End Sub

    ''' <summary>
    ''' Registra una acción en el panel. Hora automática. Nunca levanta
    ''' excepciones (es telemetría visual: no debe afectar al código
    ''' llamante).
    ''' </summary>
    Public Sub Registrar(accion As String, detalle As String, Optional clase As Tipo = Tipo.Info)
        Try
            ' Only the local time with seconds is shown, with no date, so entries from
            ' different days look alike.
            Dim item As New ListViewItem(DateTime.Now.ToString("HH:mm:ss"))
            item.SubItems.Add(accion)
            item.SubItems.Add(detalle)

            Select Case clase
                Case Tipo.Exito
                    item.ForeColor = Color.FromArgb(13, 110, 106)
                Case Tipo.Aviso
                    item.ForeColor = Color.FromArgb(180, 95, 6)
                Case Tipo.Error_
                    item.ForeColor = Color.FromArgb(192, 57, 43)
                Case Else
                    item.ForeColor = Color.FromArgb(70, 80, 92)
            End Select

            _lista.Items.Add(item)

            ' The oldest rows are trimmed after each add, so at most TOPE_LINEAS (300) remain.
            ' Adding the 301st row removes row 0.
            While _lista.Items.Count > TOPE_LINEAS
                _lista.Items.RemoveAt(0)
            End While

            ' Scrolls to the newest row on every call, so the latest notice is always in view.
            item.EnsureVisible()
        Catch
            ' La actividad no debe tumbar nunca el flujo que la reporta.
        End Try
    End Sub

    Public Sub Info(accion As String, detalle As String)
        Registrar(accion, detalle, Tipo.Info)
    End Sub

    Public Sub Exito(accion As String, detalle As String)
        Registrar(accion, detalle, Tipo.Exito)
    End Sub

    Public Sub Aviso(accion As String, detalle As String)
        Registrar(accion, detalle, Tipo.Aviso)
    End Sub

    Public Sub Falla(accion As String, detalle As String)
        Registrar(accion, detalle, Tipo.Error_)
    End Sub

    Private Sub CopiarTodo()
        Try
            Dim txt As New StringBuilder
            For Each item As ListViewItem In _lista.Items
                txt.AppendLine(String.Format("{0}  {1}  {2}",
                      item.Text, item.SubItems(1).Text, item.SubItems(2).Text))
            Next
            ' An empty list skips the copy, because Clipboard.SetText rejects an empty string.
            ' The Catch also absorbs a clipboard held by another program.
            If txt.Length > 0 Then Clipboard.SetText(txt.ToString())
        Catch
        End Try
    End Sub

End Class
