''' <summary>
''' Leyenda que explica el ciclo de estados de una recepción de mercadería, qué
''' representa cada uno y qué hace el sistema al llegar a ese paso. La explicación
''' no se deja librada al usuario: vive acá, junto al código, para que se actualice
''' cuando cambia el proceso.
''' </summary>
Public Class frmLeyendaEstadosRecepcion

    ''' <summary>
    ''' Holds one card's content. Icono and Nombre become the text of the colored badge, Color is
    ''' the badge background, Significa is the bold line and Hace is the longer explanation under
    ''' it. Because it is a Structure, Tarjeta gets its own copy of each element.
    ''' </summary>
    Private Structure Estado
        Dim Nombre As String
        Dim Icono As String
        Dim Color As Color
        Dim Significa As String
        Dim Hace As String
    End Structure

    ' Los estados reales que maneja el módulo, con su color y su explicación.
    Private ReadOnly _estados As Estado() = {
        New Estado() With {
            .Nombre = "BORRADOR", .Icono = "✎", .Color = Color.FromArgb(120, 134, 150),
            .Significa = "Se está capturando todavía.",
            .Hace = "No toca el almacén ni el avance de la orden. Se puede editar y dar de baja."},
        New Estado() With {
            .Nombre = "REGISTRADA", .Icono = "⏳", .Color = Color.FromArgb(217, 143, 20),
            .Significa = "Capturada y confirmada, a la espera de revisión.",
            .Hace = "Suma al avance de la orden de compra. Todavía NO mueve el almacén. Se puede editar."},
        New Estado() With {
            .Nombre = "VERIFICADA", .Icono = "✔", .Color = Color.FromArgb(46, 139, 87),
            .Significa = "Revisada y conforme. Es el paso que cuenta.",
            .Hace = "INGRESA la mercadería al almacén, valorizada en soles con el tipo de " &
                    "cambio de la fecha del comprobante, más el prorrateo de los gastos ya pagados. " &
                    "Desde acá ya no se edita."},
        New Estado() With {
            .Nombre = "CONTABILIZADA", .Icono = "●", .Color = Color.FromArgb(13, 110, 106),
            .Significa = "El ingreso ya fue tomado por contabilidad.",
            .Hace = "Estado final. No admite cambios ni baja."},
        New Estado() With {
            .Nombre = "RECHAZADA", .Icono = "✕", .Color = Color.FromArgb(192, 57, 43),
            .Significa = "Dada de baja. Es la salida del flujo.",
            .Hace = "Deja de contar para el avance de la orden. OJO: si ya estaba VERIFICADA, " &
                    "el stock NO se devuelve — el movimiento de almacén queda en pie y hay que " &
                    "corregirlo aparte."}
    }

    ''' <summary>
    ''' All layout is built in code by Armar during construction, so the dialog is complete as soon
    ''' as the form is created.
    ''' </summary>
    Public Sub New()
        Armar()
    End Sub

    Private Sub Armar()
        Text = "Estados de recepción"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ' The 620 px width fits the 560 px cards plus 14 px of padding on each side, which is 588
        ' px, and leaves about 32 px for the scrollbar.
        ClientSize = New Size(620, 500)
        BackColor = Color.White
        Font = New Font("Segoe UI", 9.0F)

        Dim lblGuia = New Label() With {
            .Text = "Cada estado dispara algo distinto. Esto es lo que hace el sistema en cada uno.",
            .Dock = DockStyle.Top, .Height = 42,
            .TextAlign = ContentAlignment.MiddleLeft,
            .BackColor = Color.FromArgb(242, 244, 247),
            .ForeColor = Color.FromArgb(70, 80, 92),
            .Padding = New Padding(14, 0, 14, 0)
        }

        ' The cards stack top to bottom without wrapping. Five cards take 5 × (84 + 8 margin) + 20
        ' padding = 480 px, but only 500 − 42 header − 50 footer = 408 px are free. AutoScroll
        ' therefore shows a vertical scrollbar.
        Dim flujo = New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown,
            .WrapContents = False, .AutoScroll = True,
            .Padding = New Padding(14, 10, 14, 10), .BackColor = Color.White
        }
        ' The cards appear in the order of _estados, which follows the cycle. RECHAZADA comes last
        ' because it is the exit.
        For Each e In _estados
            flujo.Controls.Add(Tarjeta(e))
        Next

        ' The width is fixed before docking so that the button position can be taken from
        ' ClientSize. For example, 620 − 106 = 514, so the 92 px button ends 14 px from the right
        ' edge, matching the card padding. The Right anchor keeps that gap if the width changes.
        Dim pnlPie = New Panel() With {.Width = ClientSize.Width, .Dock = DockStyle.Bottom, .Height = 50, .BackColor = Color.White}
        Dim btnCerrar = New Button() With {
            .Text = "Cerrar",
            .Size = New Size(92, 30),
            .Location = New Point(ClientSize.Width - 106, 10),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right,
            .DialogResult = DialogResult.OK,
            .FlatStyle = FlatStyle.Flat,
            .ForeColor = Color.FromArgb(90, 100, 112)
        }
        btnCerrar.FlatAppearance.BorderColor = Color.FromArgb(208, 213, 221)
        pnlPie.Controls.Add(btnCerrar)

        ' WinForms docks the last-added controls first. lblGuia and pnlPie therefore claim the top
        ' and bottom edges. BringToFront moves flujo to the front so it is laid out last and fills
        ' only the space that remains between them.
        Controls.Add(flujo)
        Controls.Add(pnlPie)
        Controls.Add(lblGuia)
        flujo.BringToFront()

        ' Both Enter and Esc trigger Cerrar. Its DialogResult.OK ends the dialog when it is shown
        ' with ShowDialog.
        AcceptButton = btnCerrar
        CancelButton = btnCerrar
    End Sub

    ''' <summary>
    ''' Builds a fixed 560 × 84 card. The badge spans 0 to 132, and the text column starts at 146
    ''' and is 410 wide, so it ends at 556, inside the card.
    ''' </summary>
    Private Function Tarjeta(e As Estado) As Control
        Dim pnl = New Panel() With {.Size = New Size(560, 84), .Margin = New Padding(0, 0, 0, 8)}

        Dim lblNombre = New Label() With {
            .Text = e.Icono & "  " & e.Nombre,
            .Location = New Point(0, 4), .Size = New Size(132, 24),
            .TextAlign = ContentAlignment.MiddleCenter,
            .BackColor = e.Color, .ForeColor = Color.White,
            .Font = New Font("Segoe UI", 8.25F, FontStyle.Bold)
        }
        Dim lblSig = New Label() With {
            .Text = e.Significa, .Location = New Point(146, 2), .Size = New Size(410, 20),
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(31, 45, 61)
        }
        ' The label size is fixed at 56 px tall, which allows about three lines of Hace text at 9
        ' pt.
        Dim lblHace = New Label() With {
            .Text = e.Hace, .Location = New Point(146, 24), .Size = New Size(410, 56),
            .ForeColor = Color.FromArgb(90, 100, 112)
        }

        pnl.Controls.Add(lblNombre)
        pnl.Controls.Add(lblSig)
        pnl.Controls.Add(lblHace)
        Return pnl
    End Function

End Class
