''' <summary>
''' UIStyleHelper v4.0 — Paleta Bootstrap + botones responsivos a iconos dinámicos
''' </summary>
Public Module UIStyleHelper

    Public ReadOnly Property PrimaryColor As Color = Color.FromArgb(0, 123, 255)
    Public ReadOnly Property PrimaryHover As Color = Color.FromArgb(0, 105, 217)

    Public ReadOnly Property SuccessColor As Color = Color.FromArgb(40, 167, 69)
    Public ReadOnly Property SuccessHover As Color = Color.FromArgb(33, 136, 56)

    Public ReadOnly Property WarningColor As Color = Color.FromArgb(255, 193, 7)
    Public ReadOnly Property WarningHover As Color = Color.FromArgb(224, 168, 0)

    Public ReadOnly Property DangerColor As Color = Color.FromArgb(220, 53, 69)
    Public ReadOnly Property DangerHover As Color = Color.FromArgb(189, 33, 48)

    Public ReadOnly Property SecondaryColor As Color = Color.FromArgb(108, 117, 125)
    Public ReadOnly Property SecondaryHover As Color = Color.FromArgb(90, 98, 104)

    Public ReadOnly Property InfoColor As Color = Color.FromArgb(23, 162, 184)
    Public ReadOnly Property InfoHover As Color = Color.FromArgb(19, 132, 150)

    Public ReadOnly Property LightColor As Color = Color.FromArgb(248, 249, 250)
    Public ReadOnly Property LightHover As Color = Color.FromArgb(226, 230, 234)

    Public ReadOnly Property DarkText As Color = Color.FromArgb(33, 37, 41)
    Public ReadOnly Property InputBorderColor As Color = Color.FromArgb(206, 212, 218)
    Public ReadOnly Property InputFocusBorderColor As Color = Color.FromArgb(102, 175, 233)
    Public ReadOnly Property DisabledBackColor As Color = Color.FromArgb(233, 236, 239)
    Public ReadOnly Property DisabledForeColor As Color = Color.FromArgb(108, 117, 125)

    Public ReadOnly Property ToolbarBackColor As Color = Color.FromArgb(30, 50, 80)
    Public ReadOnly Property ToolbarBorderColor As Color = Color.FromArgb(20, 38, 64)
    Public ReadOnly Property TSBNeutralBack As Color = Color.FromArgb(40, 64, 100)
    Public ReadOnly Property TSBHoverBack As Color = Color.FromArgb(60, 90, 135)
    Public ReadOnly Property TSBPressedBack As Color = Color.FromArgb(0, 120, 215)
    Public ReadOnly Property TSBTextColor As Color = Color.FromArgb(220, 230, 245)

    Public ReadOnly Property NeutralPadBackColor As Color = Color.FromArgb(240, 240, 240)
    Public ReadOnly Property NeutralPadHoverColor As Color = Color.FromArgb(229, 241, 251)
    Public ReadOnly Property NeutralPadBorderColor As Color = Color.FromArgb(173, 173, 173)

    Public ReadOnly Property SelectedBackColor As Color = Color.FromArgb(0, 120, 215)
    Public ReadOnly Property SelectedBorderColor As Color = Color.FromArgb(0, 84, 153)
    Public ReadOnly Property SelectedHoverBackColor As Color = Color.FromArgb(204, 228, 247)
    Public ReadOnly Property SelectedHoverBorderColor As Color = Color.FromArgb(0, 120, 215)

    Public ReadOnly Property BaseFont As Font = New Font("Segoe UI", 9.5F)
    Public ReadOnly Property BoldFont As Font = New Font("Segoe UI Semibold", 9.5F, FontStyle.Bold)


    ''' <summary>
    ''' Shared base for the AplicarBoton* helpers. The button itself always gets the neutral pad
    ''' look (light fill, grey border, pale-blue hover and press) whatever colors are passed in. The
    ''' fondo argument survives only as the Foreground of the BootstrapButtonColors stored in Tag,
    ''' which AsignarIcono later reads as the icon tint. Example: AplicarBotonGuardar gives a
    ''' neutral button whose icon, once assigned, is drawn in SuccessColor.
    ''' </summary>
    Private Sub EstilizarBotonBase(btn As Button, fondo As Color, hover As Color, textoColor As Color)
        If btn Is Nothing Then Return
        btn.FlatStyle = FlatStyle.Flat
        btn.FlatAppearance.BorderSize = 1
        btn.FlatAppearance.BorderColor = NeutralPadBorderColor
        btn.FlatAppearance.MouseOverBackColor = NeutralPadHoverColor
        btn.FlatAppearance.MouseDownBackColor = NeutralPadHoverColor
        btn.BackColor = NeutralPadBackColor
        btn.ForeColor = DarkText
        btn.Font = BaseFont
        btn.Cursor = Cursors.Hand
        ' Only raises the height, never lowers it: a 23 px button becomes 30, a 40 px button stays
        ' 40.
        If btn.Height < 30 Then btn.Height = 30
        ' Without this, visual styles can repaint the background and hide the flat BackColor just
        ' set.
        btn.UseVisualStyleBackColor = False
        btn.TextAlign = ContentAlignment.MiddleCenter
        btn.ImageAlign = ContentAlignment.MiddleLeft
        ' Relation is set only when there is an image or text to arrange; a button with neither
        ' keeps its previous TextImageRelation.
        If btn.Image IsNot Nothing OrElse Not String.IsNullOrEmpty(btn.Text) Then
            btn.TextImageRelation = TextImageRelation.ImageBeforeText
        End If
        btn.Padding = New Padding(8, 0, 8, 0)
        ' Replaces any value the caller had kept in Tag, so Tag cannot be used for other data on
        ' styled buttons.
        btn.Tag = New BootstrapButtonColors With {
            .Normal = NeutralPadBackColor,
            .Hover = NeutralPadHoverColor,
            .Foreground = fondo
        }
    End Sub

    Public Sub AplicarBotonGuardar(btn As Button)
        EstilizarBotonBase(btn, SuccessColor, SuccessHover, Color.White)
    End Sub

    Public Sub AplicarBotonEditar(btn As Button)
        EstilizarBotonBase(btn, WarningColor, WarningHover, DarkText)
    End Sub

    Public Sub AplicarBotonEliminar(btn As Button)
        EstilizarBotonBase(btn, DangerColor, DangerHover, Color.White)
    End Sub

    Public Sub AplicarBotonPrimario(btn As Button)
        EstilizarBotonBase(btn, PrimaryColor, PrimaryHover, Color.White)
    End Sub

    Public Sub AplicarBotonSecundario(btn As Button)
        EstilizarBotonBase(btn, SecondaryColor, SecondaryHover, Color.White)
    End Sub

    Public Sub AplicarBotonInfo(btn As Button)
        EstilizarBotonBase(btn, InfoColor, InfoHover, Color.White)
    End Sub

    ''' <summary>
    ''' Same base style, then the border is switched to the input border color. The Light colors
    ''' passed in only reach Tag.Foreground, as for the other variants.
    ''' </summary>
    Public Sub AplicarBotonLight(btn As Button)
        EstilizarBotonBase(btn, LightColor, LightHover, DarkText)
        btn.FlatAppearance.BorderSize = 1
        btn.FlatAppearance.BorderColor = InputBorderColor
    End Sub

    ''' <summary>
    ''' Puts a generated icon on a Button. The tint comes from Tag.Foreground when one of this
    ''' module's styling calls has set it, otherwise from ForeColor, so calling a styling method
    ''' first changes the icon color. Any exception here is swallowed and the button keeps whatever
    ''' image and layout it had reached.
    ''' </summary>
    Public Sub AsignarIcono(btn As Button, tipo As IconHelper.IconType, Optional size As Integer = 18)
        If btn Is Nothing Then Return
        Try
            Dim cols = TryCast(btn.Tag, BootstrapButtonColors)
            Dim fg = If(cols IsNot Nothing, cols.Foreground, btn.ForeColor)
            btn.Image = IconHelper.GetIcon(tipo, fg, size)
            ' Icon-only buttons get the image centered. Buttons with text get the image on the
            ' left and the text pushed to the right edge.
            If String.IsNullOrEmpty(btn.Text) Then
                btn.ImageAlign = ContentAlignment.MiddleCenter
                btn.TextAlign = ContentAlignment.MiddleCenter
            Else
                btn.ImageAlign = ContentAlignment.MiddleLeft
                btn.TextAlign = ContentAlignment.MiddleRight
                btn.TextImageRelation = TextImageRelation.ImageBeforeText
            End If
            btn.Padding = New Padding(8, 0, 8, 0)
        Catch : End Try
    End Sub

    ''' <summary>
    ''' Overload for menu and toolbar items. With no color given the icon is drawn in DarkText.
    ''' ImageScaling None keeps the icon at the generated pixel size instead of stretching it to the
    ''' strip's ImageScalingSize. Failures are ignored silently.
    ''' </summary>
    Public Sub AsignarIcono(item As ToolStripItem, tipo As IconHelper.IconType,
                            Optional size As Integer = 18, Optional color As Color? = Nothing)
        If item Is Nothing Then Return
        Try
            Dim c As Color = If(color, UIStyleHelper.DarkText)
            item.Image = IconHelper.GetIcon(tipo, c, size)
            item.ImageScaling = ToolStripItemImageScaling.None
            item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            item.TextImageRelation = TextImageRelation.ImageBeforeText
        Catch : End Try
    End Sub

    ''' <summary>
    ''' Applies flat style, base font and the white/dark color pair. Null input is ignored, as in
    ''' the other Aplicar* helpers that check for it.
    ''' </summary>
    Public Sub AplicarComboBox(cbo As ComboBox)
        If cbo Is Nothing Then Return
        cbo.FlatStyle = FlatStyle.Flat
        cbo.Font = BaseFont
        cbo.BackColor = Color.White
        cbo.ForeColor = DarkText
    End Sub

    Public Sub AplicarTextBox(txt As TextBox)
        If txt Is Nothing Then Return
        txt.Font = BaseFont
        txt.BorderStyle = BorderStyle.FixedSingle
        txt.BackColor = Color.White
        txt.ForeColor = DarkText
    End Sub

    Public Sub AplicarDateTimePicker(dtp As DateTimePicker)
        If dtp Is Nothing Then Return
        dtp.Font = BaseFont
        ' CalendarFont is set separately because it only affects the drop-down calendar, not the
        ' text box part.
        dtp.CalendarFont = BaseFont
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first and styles each control by type. Select Case True runs
    ''' only the first Case whose TypeOf test is true. Controls of other types are left unchanged
    ''' but are still searched for children. Container controls such as panels and group boxes are
    ''' therefore styled all the way down.
    ''' </summary>
    Public Sub AplicarEstiloFormulario(ctrl As Control)
        If ctrl Is Nothing Then Return
        For Each c As Control In ctrl.Controls
            Select Case True
                Case TypeOf c Is TextBox : AplicarTextBox(CType(c, TextBox))
                Case TypeOf c Is ComboBox : AplicarComboBox(CType(c, ComboBox))
                Case TypeOf c Is DateTimePicker : AplicarDateTimePicker(CType(c, DateTimePicker))
                Case TypeOf c Is ToolStrip : AplicarToolStrip(CType(c, ToolStrip))
                Case TypeOf c Is Button : AplicarBotonPorNombre(CType(c, Button))
            End Select
            ' Recursion runs for every control with children, styled or not, so nested layouts are
            ' reached.
            If c.HasChildren Then AplicarEstiloFormulario(c)
        Next
    End Sub

    ''' <summary>
    ''' Picks an icon, icon color and default tooltip from keywords found in the control's
    ''' lowercased Name. Tests run top to bottom and the first match wins, so more specific keywords
    ''' must stay above the generic ones that they contain. Buttons whose name matches nothing get
    ''' only the neutral style: no icon, no tooltip, and Tag is left as it was.
    ''' </summary>
    Public Sub AplicarBotonPorNombre(btn As Button)
        If btn Is Nothing Then Return
        Dim nombre = btn.Name.ToLowerInvariant()
        Dim tipoIcono As IconHelper.IconType = IconHelper.IconType.Plus
        Dim colorIcono As Color = PrimaryColor
        ' Existing button text doubles as the tooltip; the fixed texts below apply only when the
        ' button has no text.
        Dim tooltip As String = btn.Text

        ' Must stay before the filtrar/filtro test: "btnlimpiarfiltros" also contains "filtro" and
        ' would otherwise get the plain filter icon.
        If nombre.Contains("limpiarfiltros") OrElse nombre.Contains("clearfilter") Then
            tipoIcono = IconHelper.IconType.FilterClear : colorIcono = SecondaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Limpiar filtros"
        ElseIf nombre.Contains("filtrar") OrElse nombre.Contains("filtro") Then
            tipoIcono = IconHelper.IconType.Filter : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Filtrar"
        ElseIf nombre.Contains("rechazar") OrElse nombre.Contains("desactivar") Then
            tipoIcono = IconHelper.IconType.Ban : colorIcono = DangerColor
        ElseIf nombre.Contains("eliminar") OrElse nombre.Contains("borrar") OrElse nombre.Contains("delete") Then
            tipoIcono = IconHelper.IconType.Trash : colorIcono = DangerColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Eliminar"
        ElseIf nombre.Contains("guardar") OrElse nombre.Contains("save") OrElse nombre.Contains("aceptar") OrElse nombre.Contains("aprobar") Then
            tipoIcono = IconHelper.IconType.Check : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = If(nombre.Contains("aprobar"), "Aprobar", "Guardar")
        ElseIf nombre.Contains("editar") OrElse nombre.Contains("modificar") Then
            ' The hover shade is used as icon color here instead of WarningColor.
            tipoIcono = IconHelper.IconType.Pencil : colorIcono = WarningHover
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Editar"
        ElseIf nombre.Contains("cancelar") Then
            tipoIcono = IconHelper.IconType.TimesCircle : colorIcono = SecondaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Cancelar"
        ElseIf nombre.Contains("salir") OrElse nombre.Contains("cerrar") OrElse nombre.Contains("volver") Then
            tipoIcono = IconHelper.IconType.ExitDoor : colorIcono = SecondaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Cerrar"
        ElseIf nombre.Contains("imprimir") OrElse nombre.Contains("print") Then
            tipoIcono = IconHelper.IconType.Print : colorIcono = InfoColor
        ElseIf nombre.Contains("exportar") OrElse nombre.Contains("export") OrElse nombre.Contains("descargar") Then
            tipoIcono = IconHelper.IconType.Export : colorIcono = InfoColor
        ElseIf nombre.Contains("adjuntar") OrElse nombre.Contains("attach") Then
            tipoIcono = IconHelper.IconType.Attach : colorIcono = SecondaryColor
        ElseIf nombre.Contains("enviar") OrElse nombre.Contains("send") OrElse nombre.Contains("aprobacion") Then
            tipoIcono = IconHelper.IconType.Send : colorIcono = PrimaryColor
        ElseIf nombre.Contains("verdetalle") OrElse nombre.Contains("detalle") Then
            tipoIcono = IconHelper.IconType.Eye : colorIcono = InfoColor
        ElseIf nombre.Contains("verificar") Then
            tipoIcono = IconHelper.IconType.ClipboardCheck : colorIcono = InfoColor
        ElseIf nombre.Contains("recepcion") OrElse nombre.Contains("recibir") Then
            tipoIcono = IconHelper.IconType.Truck : colorIcono = PrimaryColor
        ElseIf nombre.Contains("generarcodigo") OrElse nombre.Contains("codigo") Then
            tipoIcono = IconHelper.IconType.Hash : colorIcono = InfoColor
        ElseIf nombre.Contains("calcular") Then
            tipoIcono = IconHelper.IconType.Calculator : colorIcono = InfoColor
        ElseIf nombre.Contains("buscar") OrElse nombre.Contains("search") OrElse nombre.Contains("consultar") Then
            tipoIcono = IconHelper.IconType.Search : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Buscar"
        ElseIf nombre.Contains("seleccionar") Then
            tipoIcono = IconHelper.IconType.Check : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Seleccionar"
        ElseIf nombre.Contains("asignar") Then
            tipoIcono = IconHelper.IconType.UserCheck : colorIcono = SuccessColor
        ElseIf nombre.Contains("agregarproveedor") OrElse (nombre.Contains("proveedor") AndAlso (nombre.Contains("agregar") OrElse nombre.Contains("nuevo"))) Then
            tipoIcono = IconHelper.IconType.UserPlus : colorIcono = PrimaryColor
        ElseIf nombre.Contains("agregarproducto") OrElse (nombre.Contains("producto") AndAlso (nombre.Contains("agregar") OrElse nombre.Contains("nuevo"))) Then
            tipoIcono = IconHelper.IconType.BoxPlus : colorIcono = PrimaryColor
        ElseIf nombre.Contains("nuevo") OrElse nombre.Contains("nueva") OrElse nombre.Contains("agregar") OrElse nombre.Contains("add") Then
            tipoIcono = IconHelper.IconType.Plus : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Nuevo"
        ElseIf nombre.Contains("refresh") OrElse nombre.Contains("refrescar") OrElse nombre.Contains("actualizar") OrElse nombre.Contains("recargar") Then
            tipoIcono = IconHelper.IconType.Refresh : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Actualizar"
        ElseIf nombre.Contains("procesar") Then
            tipoIcono = IconHelper.IconType.Check : colorIcono = SuccessColor
        Else
            EstilizarBotonNeutral(btn)
            Return
        End If

        ' The neutral style does not touch Tag, so Tag is rebuilt here with the chosen color as
        ' Foreground.
        EstilizarBotonNeutral(btn)
        btn.Tag = New BootstrapButtonColors With {
            .Normal = NeutralPadBackColor,
            .Hover = NeutralPadHoverColor,
            .Foreground = colorIcono
        }

        ' Must run after Tag is set, because AsignarIcono reads Tag.Foreground to tint the icon.
        ' Swapping the two steps would tint with whatever Tag held before.
        AsignarIcono(btn, tipoIcono, 18)

        If Not String.IsNullOrEmpty(tooltip) Then
            Try
                ' Each call creates a new ToolTip component, so styling the same button again adds
                ' another one. Each one is disposed together with its button.
                Dim tt As New ToolTip()
                tt.SetToolTip(btn, tooltip)
                AddHandler btn.Disposed, Sub(s, ev) tt.Dispose()
            Catch : End Try
        End If
    End Sub

    ''' <summary>
    ''' Like EstilizarBotonBase but with the blue selection colors for hover and press. It leaves
    ''' alignment, padding, image layout and Tag untouched. It has no null check, so callers must
    ''' pass a real button.
    ''' </summary>
    Private Sub EstilizarBotonNeutral(btn As Button)
        btn.FlatStyle = FlatStyle.Flat
        btn.FlatAppearance.BorderSize = 1
        btn.FlatAppearance.BorderColor = NeutralPadBorderColor
        btn.FlatAppearance.MouseOverBackColor = SelectedHoverBackColor
        btn.FlatAppearance.MouseDownBackColor = SelectedBackColor
        btn.BackColor = NeutralPadBackColor
        btn.ForeColor = DarkText
        btn.Font = BaseFont
        btn.Cursor = Cursors.Hand
        If btn.Height < 30 Then btn.Height = 30
        btn.UseVisualStyleBackColor = False
    End Sub

    ''' <summary>
    ''' Installs the custom renderer and toolbar look, then styles each top-level ToolStripButton
    ''' from its name. Other item kinds (labels, drop-downs, separators) keep their settings and are
    ''' only painted by the renderer. Items inside drop-downs are not visited.
    ''' </summary>
    Public Sub AplicarToolStrip(ts As ToolStrip)
        If ts Is Nothing Then Return
        ts.Renderer = New BootstrapToolStripRenderer()
        ts.BackColor = ToolbarBackColor
        ' Icons are generated at 20 px with ImageScaling None, so they draw at 20 px inside this
        ' 22 px slot rather than being scaled.
        ts.ImageScalingSize = New Size(22, 22)
        ts.Padding = New Padding(6, 4, 6, 4)
        ts.GripStyle = ToolStripGripStyle.Hidden
        ts.Font = BaseFont
        ' Needed for the ToolTipText values assigned per button to appear.
        ts.ShowItemToolTips = True
        For Each item As ToolStripItem In ts.Items
            Dim btn = TryCast(item, ToolStripButton)
            If btn IsNot Nothing Then
                btn.AutoSize = True
                btn.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                btn.TextImageRelation = TextImageRelation.ImageBeforeText
                btn.ImageScaling = ToolStripItemImageScaling.None
                btn.ImageAlign = ContentAlignment.MiddleLeft
                btn.TextAlign = ContentAlignment.MiddleRight
                btn.Margin = New Padding(2, 2, 2, 2)
                btn.Padding = New Padding(6, 2, 8, 2)
                AplicarToolStripButtonPorNombre(btn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Toolbar counterpart of AplicarBotonPorNombre with a longer, partly different keyword list.
    ''' Here every branch fills a default tooltip, and unmatched names still get an icon: Plus in
    ''' PrimaryColor. First match wins, so ordering is as important as in the Button version.
    ''' </summary>
    Private Sub AplicarToolStripButtonPorNombre(btn As ToolStripButton)
        Dim nombre = btn.Name.ToLowerInvariant()
        Dim tipoIcono As IconHelper.IconType = IconHelper.IconType.Plus
        Dim colorIcono As Color = DarkText
        Dim tooltip As String = btn.Text

        ' "clearfilt" also catches shortened names; like the Button version this test must precede
        ' the filtro one.
        If nombre.Contains("limpiarfiltros") OrElse nombre.Contains("clearfilter") OrElse nombre.Contains("clearfilt") Then
            tipoIcono = IconHelper.IconType.FilterClear : colorIcono = SecondaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Limpiar filtros"
        ElseIf nombre.Contains("filtrar") OrElse nombre.Contains("filtro") Then
            tipoIcono = IconHelper.IconType.Filter : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Filtrar"
        ElseIf nombre.Contains("rechazar") Then
            tipoIcono = IconHelper.IconType.Ban : colorIcono = DangerColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Rechazar"
        ElseIf nombre.Contains("desactivar") Then
            tipoIcono = IconHelper.IconType.Ban : colorIcono = DangerColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Desactivar"
        ElseIf nombre.Contains("eliminar") OrElse nombre.Contains("borrar") OrElse nombre.Contains("delete") Then
            tipoIcono = IconHelper.IconType.Trash : colorIcono = DangerColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Eliminar"
        ElseIf nombre.Contains("guardar") OrElse nombre.Contains("save") OrElse nombre.Contains("aceptar") OrElse nombre.Contains("aprobar") Then
            tipoIcono = IconHelper.IconType.Check : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Guardar"
        ElseIf nombre.Contains("editar") OrElse nombre.Contains("modificar") OrElse nombre.Contains("edit") Then
            tipoIcono = IconHelper.IconType.Pencil : colorIcono = WarningHover
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Editar"
        ElseIf nombre.Contains("cancelar") Then
            tipoIcono = IconHelper.IconType.TimesCircle : colorIcono = SecondaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Cancelar"
        ElseIf nombre.Contains("salir") OrElse nombre.Contains("cerrar") OrElse nombre.Contains("volver") Then
            tipoIcono = IconHelper.IconType.ExitDoor : colorIcono = SecondaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Cerrar"
        ElseIf nombre.Contains("imprimir") OrElse nombre.Contains("print") Then
            tipoIcono = IconHelper.IconType.Print : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Imprimir"
        ElseIf nombre.Contains("exportar") OrElse nombre.Contains("export") OrElse nombre.Contains("descargar") Then
            tipoIcono = IconHelper.IconType.Export : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Exportar"
        ElseIf nombre.Contains("adjuntar") OrElse nombre.Contains("attach") OrElse nombre.Contains("anexar") Then
            tipoIcono = IconHelper.IconType.Attach : colorIcono = SecondaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Adjuntar"
        ElseIf nombre.Contains("enviar") OrElse nombre.Contains("aprobacion") OrElse nombre.Contains("send") Then
            tipoIcono = IconHelper.IconType.Send : colorIcono = PrimaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Enviar a aprobación"
        ElseIf nombre.Contains("verdetalle") OrElse nombre.Contains("detalle") OrElse (nombre.Contains("ver") AndAlso Not nombre.Contains("verificar")) Then
            tipoIcono = IconHelper.IconType.Eye : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Ver detalle"
        ElseIf nombre.Contains("verificar") Then
            tipoIcono = IconHelper.IconType.ClipboardCheck : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Verificar"
        ElseIf nombre.Contains("nuevarecepcion") OrElse nombre.Contains("registrarrecepcion") Then
            tipoIcono = IconHelper.IconType.Truck : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Registrar recepción"
        ElseIf nombre.Contains("recepcionar") OrElse nombre.Contains("recepcion") OrElse nombre.Contains("recibir") Then
            tipoIcono = IconHelper.IconType.Truck : colorIcono = PrimaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Recepcionar"
        ElseIf nombre.Contains("generarcodigo") OrElse nombre.Contains("codigo") Then
            tipoIcono = IconHelper.IconType.Hash : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Generar código"
        ElseIf nombre.Contains("calcular") Then
            tipoIcono = IconHelper.IconType.Calculator : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Calcular totales"
        ElseIf nombre.Contains("buscar") OrElse nombre.Contains("search") OrElse nombre.Contains("consultar") Then
            tipoIcono = IconHelper.IconType.Search : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Buscar"
        ElseIf nombre.Contains("seleccionar") Then
            tipoIcono = IconHelper.IconType.Check : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Seleccionar"
        ElseIf nombre.Contains("asignar") Then
            tipoIcono = IconHelper.IconType.UserCheck : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Asignar"
        ElseIf nombre.Contains("agregarproveedor") OrElse (nombre.Contains("proveedor") AndAlso (nombre.Contains("agregar") OrElse nombre.Contains("nuevo"))) Then
            tipoIcono = IconHelper.IconType.UserPlus : colorIcono = PrimaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Agregar proveedor"
        ElseIf nombre.Contains("agregarproducto") OrElse (nombre.Contains("producto") AndAlso (nombre.Contains("agregar") OrElse nombre.Contains("nuevo"))) Then
            tipoIcono = IconHelper.IconType.BoxPlus : colorIcono = PrimaryColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Agregar producto"
        ElseIf nombre.Contains("nuevaoc") OrElse nombre.Contains("nuevooc") OrElse nombre.Contains("nuevoorden") Then
            tipoIcono = IconHelper.IconType.Plus : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Nueva orden"
        ElseIf nombre.Contains("nuevo") OrElse nombre.Contains("nueva") OrElse nombre.Contains("agregar") OrElse nombre.Contains("add") Then
            tipoIcono = IconHelper.IconType.Plus : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Nuevo"
        ElseIf nombre.Contains("actualizarestado") Then
            tipoIcono = IconHelper.IconType.ClipboardCheck : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Actualizar estado"
        ElseIf nombre.Contains("recargar") OrElse nombre.Contains("refresh") OrElse nombre.Contains("refrescar") OrElse nombre.Contains("actualizar") Then
            tipoIcono = IconHelper.IconType.Refresh : colorIcono = InfoColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Actualizar"
        ElseIf nombre.Contains("procesar") Then
            tipoIcono = IconHelper.IconType.Check : colorIcono = SuccessColor
            If String.IsNullOrEmpty(tooltip) Then tooltip = "Procesar"
        Else
            ' Fallback keeps the Plus icon from the initial value and only switches its color.
            colorIcono = PrimaryColor
        End If

        ' Resets Tag to the toolbar defaults, then overwrites Foreground with the icon color. The
        ' renderer draws the button text in Tag.Foreground, so text and icon end up the same
        ' color. Example: "tsbeliminar" gets a Trash icon and label text both in DangerColor.
        EstilizarTSBNeutral(btn)
        Dim cols = TryCast(btn.Tag, BootstrapButtonColors)
        If cols IsNot Nothing Then cols.Foreground = colorIcono
        btn.Image = IconHelper.GetIcon(tipoIcono, colorIcono, 20)
        btn.ImageScaling = ToolStripItemImageScaling.None
        btn.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        btn.TextImageRelation = TextImageRelation.ImageBeforeText
        btn.ImageAlign = ContentAlignment.MiddleLeft
        btn.TextAlign = ContentAlignment.MiddleRight
        ' Empty buttons get the tooltip as visible text, so an icon-only designer button ends up
        ' showing a label.
        If String.IsNullOrEmpty(btn.Text) AndAlso Not String.IsNullOrEmpty(tooltip) Then
            btn.Text = tooltip
        End If
        If Not String.IsNullOrEmpty(tooltip) Then
            btn.ToolTipText = tooltip
        End If
    End Sub

    ''' <summary>
    ''' Manual toolbar variant: the icon color defaults to PrimaryColor. Unlike the name-based path,
    ''' Tag.Foreground stays at the toolbar text color, so the label keeps the standard light text
    ''' while only the icon is tinted. Exceptions are swallowed.
    ''' </summary>
    Public Sub AsignarIcono(btn As ToolStripButton, tipo As IconHelper.IconType,
                            Optional colorIcono As Color? = Nothing, Optional tooltip As String = Nothing)
        If btn Is Nothing Then Return
        Try
            EstilizarTSBNeutral(btn)
            Dim c As Color = If(colorIcono, PrimaryColor)
            btn.Image = IconHelper.GetIcon(tipo, c, 20)
            btn.ImageScaling = ToolStripItemImageScaling.None
            btn.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            btn.TextImageRelation = TextImageRelation.ImageBeforeText
            btn.ImageAlign = ContentAlignment.MiddleLeft
            btn.TextAlign = ContentAlignment.MiddleRight
            If String.IsNullOrEmpty(btn.Text) AndAlso Not String.IsNullOrEmpty(tooltip) Then
                btn.Text = tooltip
            End If
            If Not String.IsNullOrEmpty(tooltip) Then
                btn.ToolTipText = tooltip
            End If
        Catch : End Try
    End Sub


    ''' <summary>
    ''' Gives a ToolStripButton the toolbar colors and a fresh BootstrapButtonColors in Tag. The
    ''' renderer paints only buttons whose Tag has that type; any other Tag value makes it fall back
    ''' to the default look.
    ''' </summary>
    Private Sub EstilizarTSBNeutral(btn As ToolStripButton)
        btn.BackColor = TSBNeutralBack
        btn.ForeColor = TSBTextColor
        btn.Tag = New BootstrapButtonColors With {
            .Normal = TSBNeutralBack,
            .Hover = TSBHoverBack,
            .Foreground = TSBTextColor
        }
    End Sub

    ''' <summary>
    ''' The Guardar, Editar, Eliminar, Primario, Secundario and Info variants all apply the same
    ''' neutral toolbar style, so the variant chosen changes nothing visible by itself.
    ''' </summary>
    Public Sub AplicarToolStripButtonGuardar(btn As ToolStripButton)
        EstilizarTSBNeutral(btn)
    End Sub

    Public Sub AplicarToolStripButtonEditar(btn As ToolStripButton)
        EstilizarTSBNeutral(btn)
    End Sub

    Public Sub AplicarToolStripButtonEliminar(btn As ToolStripButton)
        EstilizarTSBNeutral(btn)
    End Sub

    Public Sub AplicarToolStripButtonPrimario(btn As ToolStripButton)
        EstilizarTSBNeutral(btn)
    End Sub

    Public Sub AplicarToolStripButtonSecundario(btn As ToolStripButton)
        EstilizarTSBNeutral(btn)
    End Sub

    Public Sub AplicarToolStripButtonInfo(btn As ToolStripButton)
        EstilizarTSBNeutral(btn)
    End Sub

    ''' <summary>
    ''' Color set carried in a control's Tag. For a Button, Foreground is only the icon tint. For a
    ''' ToolStripButton, Normal and Hover drive the painted background and Foreground the painted
    ''' text color.
    ''' </summary>
    Friend Class BootstrapButtonColors
        Public Property Normal As Color
        Public Property Hover As Color
        Public Property Foreground As Color
    End Class

    ''' <summary>
    ''' Paints toolbars with a flat fill and a bottom border line. ToolStripButtons carrying
    ''' BootstrapButtonColors get state-dependent fills, borders and text colors. Any other item is
    ''' handed to the base professional renderer.
    ''' </summary>
    Friend Class BootstrapToolStripRenderer
        Inherits ToolStripProfessionalRenderer

        Public Sub New()
            ' The color table keeps any painting left to the base renderer in the same toolbar
            ' colors.
            MyBase.New(New BootstrapColorTable())
            Me.RoundedEdges = False
        End Sub

        Protected Overrides Sub OnRenderToolStripBackground(e As ToolStripRenderEventArgs)
            Using brush As New SolidBrush(UIStyleHelper.ToolbarBackColor)
                e.Graphics.FillRectangle(brush, e.AffectedBounds)
            End Using
            ' A 2 px pen centered on Bottom - 1 covers the last two pixel rows. Example: bounds
            ' from 0 to 40 give y = 39, and the line covers rows 38 and 39 inside the strip.
            Using pen As New Pen(UIStyleHelper.ToolbarBorderColor, 2)
                Dim y As Integer = e.AffectedBounds.Bottom - 1
                e.Graphics.DrawLine(pen, e.AffectedBounds.Left, y, e.AffectedBounds.Right, y)
            End Using
        End Sub

        Protected Overrides Sub OnRenderButtonBackground(e As ToolStripItemRenderEventArgs)
            Dim btn As ToolStripButton = TryCast(e.Item, ToolStripButton)

            If btn Is Nothing Then
                MyBase.OnRenderButtonBackground(e)
                Return
            End If

            Dim cols = TryCast(btn.Tag, UIStyleHelper.BootstrapButtonColors)
            If cols Is Nothing Then
                MyBase.OnRenderButtonBackground(e)
                Return
            End If

            ' Item graphics are in the item's own coordinates here, so the fill starts at the
            ' origin rather than at the item's Bounds location.
            Dim r As New Rectangle(Point.Empty, btn.Size)
            Dim fondo As Color = cols.Normal

            ' A checked button is drawn like a pressed one, which keeps toggle buttons visibly on.
            Dim estaActivo As Boolean = btn.Pressed OrElse btn.Checked

            ' State priority is disabled, then pressed or checked, then hovered (Selected), then
            ' normal. The disabled fill uses alpha 80, so the toolbar background already painted
            ' shows through and dims the button.
            If Not btn.Enabled Then
                fondo = Color.FromArgb(80, cols.Normal)
            ElseIf estaActivo Then
                fondo = UIStyleHelper.TSBPressedBack
            ElseIf btn.Selected Then
                fondo = cols.Hover
            End If

            Using b As New SolidBrush(fondo)
                e.Graphics.FillRectangle(b, r)
            End Using

            ' Border colors follow the same states, but a disabled button keeps the default
            ' border.
            Dim borde As Color = Color.FromArgb(70, 100, 145)

            If estaActivo Then
                borde = Color.FromArgb(0, 160, 255)
            ElseIf btn.Selected Then
                borde = Color.FromArgb(100, 150, 210)
            End If

            Using p As New Pen(borde, 1)
                ' One pixel is taken off width and height because DrawRectangle includes the right
                ' and bottom edges. Example: a 60×30 button gets edges at x = 0..59 and y = 0..29,
                ' all inside the item.
                Dim r2 As New Rectangle(r.X, r.Y, r.Width - 1, r.Height - 1)
                e.Graphics.DrawRectangle(p, r2)
            End Using
        End Sub

        ''' <summary>
        ''' Sets the text color by state and then lets the base class draw the text with it. Pressed
        ''' or checked buttons get white text on the pressed fill. Disabled text uses Foreground at
        ''' alpha 170. Items without the color Tag keep the color the base renderer chose.
        ''' </summary>
        Protected Overrides Sub OnRenderItemText(e As ToolStripItemTextRenderEventArgs)
            Dim btn As ToolStripButton = TryCast(e.Item, ToolStripButton)
            If btn IsNot Nothing Then
                Dim cols = TryCast(btn.Tag, UIStyleHelper.BootstrapButtonColors)
                If cols IsNot Nothing Then
                    If btn.Pressed OrElse btn.Checked Then
                        e.TextColor = Color.White
                    Else
                        If btn.Enabled Then
                            e.TextColor = cols.Foreground
                        Else
                            e.TextColor = Color.FromArgb(170, cols.Foreground)
                        End If
                    End If
                End If
            End If
            MyBase.OnRenderItemText(e)
        End Sub

        Protected Overrides Sub OnRenderSeparator(e As ToolStripSeparatorRenderEventArgs)
            ' The base separator painting is not called, so only this single line is drawn.
            Dim rect As Rectangle = e.Item.ContentRectangle
            Using pen As New Pen(Color.FromArgb(70, 100, 145), 1)
                ' A line through the center, inset 4 px at both ends, following the separator's
                ' orientation.
                If e.Vertical Then
                    ' Integer division centers the line. Example: a 6 px wide separator gets x =
                    ' Left + 3.
                    Dim x As Integer = rect.Left + rect.Width \ 2
                    e.Graphics.DrawLine(pen, x, rect.Top + 4, x, rect.Bottom - 4)
                Else
                    Dim y As Integer = rect.Top + rect.Height \ 2
                    e.Graphics.DrawLine(pen, rect.Left + 4, y, rect.Right - 4, y)
                End If
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Color table for the base renderer. All three gradient stops return the same toolbar color,
    ''' so any gradient drawn from them comes out as a flat fill that matches the custom background.
    ''' </summary>
    Friend Class BootstrapColorTable
        Inherits ProfessionalColorTable

        Public Overrides ReadOnly Property ToolStripGradientBegin As Color
            Get
                Return UIStyleHelper.ToolbarBackColor
            End Get
        End Property

        Public Overrides ReadOnly Property ToolStripGradientMiddle As Color
            Get
                Return UIStyleHelper.ToolbarBackColor
            End Get
        End Property

        Public Overrides ReadOnly Property ToolStripGradientEnd As Color
            Get
                Return UIStyleHelper.ToolbarBackColor
            End Get
        End Property

        ''' <summary>
        ''' Border color the base renderer uses wherever it still draws the strip border.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripBorder As Color
            Get
                Return UIStyleHelper.ToolbarBorderColor
            End Get
        End Property
    End Class

End Module
