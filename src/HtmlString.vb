' Provides shared helpers for the application's user interface and notifications. HtmlStr builds a
' self-contained HTML notification message in a single pass of string concatenation, inserting
' only the recipient, issuer and branch names and the current year. NetworkView reads the
' company's activation flag from the database through BDTools and turns it into a display label.
' FormBaccolor applies one common appearance to any form passed to it. None of the three depends
' on another or on any state held in the module.
Imports System.IO.Directory
Imports System.IO.StringReader
Imports System.IO.StringWriter
Imports System.Windows.Forms
Module HtmlString

    Dim myCookie As System.Net.CookieContainer
    Public LicenciaEstado As String = ""

    ''' <summary>
    ''' Builds the whole page in one pass of concatenation, line by line, each line ending in vbCrLf
    ''' except the closing html tag. Cliente, Emite and NombreSucursal are concatenated directly
    ''' into the markup, so whatever characters they contain become part of the HTML. The call has
    ''' no side effects, and its output changes only with the three arguments and the year of the
    ''' clock at call time.
    ''' </summary>
    Function HtmlStr(Cliente As String, Emite As String, NombreSucursal As String) As String
        Dim resp As String = ""
        resp = "<!DOCTYPE html>" & vbCrLf
        resp &= "<html lang='es'>" & vbCrLf
        resp &= "<head>" & vbCrLf
        resp &= "    <meta charset='UTF-8'>" & vbCrLf
        resp &= "    <meta name='viewport' content='width=device-width, initial-scale=1.0'>" & vbCrLf
        resp &= "    <meta name='format-detection' content='telephone=no'>" & vbCrLf
        resp &= "    <title>NANO Invoice - Documento Electrónico</title>" & vbCrLf
        resp &= "    <style>" & vbCrLf
        resp &= "        /* Reset y base */" & vbCrLf
        resp &= "        * { margin: 0; padding: 0; box-sizing: border-box; }" & vbCrLf
        ' The width and height of 100% with !important, together with the dark body colour, make
        ' the page background fill the whole client viewport rather than only the central 600px
        ' column.
        resp &= "        body { margin: 0; padding: 0; width: 100% !important; height: 100% !important; background-color: #2D3445; color: #FFFFFF; font-family: 'Segoe UI', Arial, sans-serif; }" & vbCrLf
        resp &= "        body, table, td, div, p, a { -webkit-font-smoothing: antialiased; -ms-text-size-adjust: 100%; -webkit-text-size-adjust: 100%; line-height: 1.4; }" & vbCrLf
        ' The mso- table spacing properties are aimed at Outlook's renderer, which otherwise adds
        ' gaps around nested layout tables.
        resp &= "        table { border-collapse: collapse; mso-table-lspace: 0pt; mso-table-rspace: 0pt; }" & vbCrLf
        resp &= "        img { border: 0; outline: none; text-decoration: none; -ms-interpolation-mode: bicubic; }" & vbCrLf
        resp &= "        " & vbCrLf
        resp &= "        /* Estilos principales */" & vbCrLf
        ' The max-width of 600px here matches the breakpoint of the media query further down. That
        ' query then only narrows paddings and fonts once the screen is no wider than the
        ' container itself.
        resp &= "        .container { max-width: 600px; margin: 0 auto; background-color: #2D3445; }" & vbCrLf
        resp &= "        .header { background: linear-gradient(135deg, #E9703E 0%, #FF8C42 100%); padding: 30px 0; text-align: center; }" & vbCrLf
        resp &= "        .logo { font-size: 28px; font-weight: bold; color: #FFFFFF; letter-spacing: 1px; }" & vbCrLf
        resp &= "        .content { padding: 40px 30px; background-color: #2D3445; }" & vbCrLf
        resp &= "        .footer { padding: 20px 30px; background-color: #1A1F2C; text-align: center; font-size: 12px; color: #828999; }" & vbCrLf
        resp &= "        " & vbCrLf
        resp &= "        /* Tipografía */" & vbCrLf
        resp &= "        h1 { font-size: 24px; font-weight: 600; margin-bottom: 20px; color: #FFFFFF; }" & vbCrLf
        resp &= "        p { font-size: 16px; line-height: 1.6; margin-bottom: 15px; color: #E8EAED; }" & vbCrLf
        resp &= "        .highlight { color: #E9703E; font-weight: 600; }" & vbCrLf
        resp &= "        .client-name { font-size: 18px; color: #FFFFFF; font-weight: 600; }" & vbCrLf
        resp &= "        " & vbCrLf
        resp &= "        /* Botón */" & vbCrLf
        resp &= "        .btn { display: inline-block; background: linear-gradient(135deg, #E9703E 0%, #FF8C42 100%); color: #FFFFFF !important; text-decoration: none; padding: 15px 30px; border-radius: 6px; font-weight: 600; font-size: 16px; text-align: center; transition: all 0.3s ease; }" & vbCrLf
        resp &= "        .btn:hover { background: linear-gradient(135deg, #D85F2D 0%, #E97A32 100%); transform: translateY(-2px); box-shadow: 0 4px 12px rgba(233, 112, 62, 0.3); }" & vbCrLf
        resp &= "        " & vbCrLf
        resp &= "        /* Responsive */" & vbCrLf
        ' Applies on screens of 600px or less: content padding drops from 40px/30px to 30px/20px
        ' and heading text from 24px to 20px, so the layout still fits a phone.
        resp &= "        @media only screen and (max-width: 600px) {" & vbCrLf
        resp &= "            .content { padding: 30px 20px; }" & vbCrLf
        resp &= "            .footer { padding: 15px 20px; }" & vbCrLf
        resp &= "            h1 { font-size: 20px; }" & vbCrLf
        resp &= "            p { font-size: 14px; }" & vbCrLf
        resp &= "            .btn { padding: 12px 25px; font-size: 14px; }" & vbCrLf
        resp &= "        }" & vbCrLf
        resp &= "        " & vbCrLf
        resp &= "        /* Compatibilidad email */" & vbCrLf
        ' These selectors target webmail clients that wrap the message in their own containers.
        ' They reset link padding and line height that those wrappers would otherwise change.
        resp &= "        #outlook a { padding: 0; }" & vbCrLf
        resp &= "        .ExternalClass, .ExternalClass p, .ExternalClass span, .ExternalClass font, .ExternalClass td, .ExternalClass div { line-height: 100%; }" & vbCrLf
        resp &= "    </style>" & vbCrLf
        resp &= "</head>" & vbCrLf
        resp &= "<body>" & vbCrLf
        ' Layout uses nested tables and a center element rather than CSS positioning, since many
        ' email clients drop or ignore layout CSS but still render table attributes.
        resp &= "    <center>" & vbCrLf
        resp &= "        <table class='container' width='100%' border='0' cellpadding='0' cellspacing='0' align='center'>" & vbCrLf
        resp &= "            <!-- Header -->" & vbCrLf
        resp &= "            <tr>" & vbCrLf
        resp &= "                <td class='header'>" & vbCrLf
        resp &= "                    <table width='100%' border='0' cellpadding='0' cellspacing='0'>" & vbCrLf
        resp &= "                        <tr>" & vbCrLf
        resp &= "                            <td style='text-align: center;'>" & vbCrLf
        resp &= "                                <div class='logo'>NANO INVOICE</div>" & vbCrLf
        resp &= "                                <p style='color: #FFFFFF; font-size: 14px; margin-top: 8px; opacity: 0.9;'>Facturación Electrónica</p>" & vbCrLf
        resp &= "                            </td>" & vbCrLf
        resp &= "                        </tr>" & vbCrLf
        resp &= "                    </table>" & vbCrLf
        resp &= "                </td>" & vbCrLf
        resp &= "            </tr>" & vbCrLf
        resp &= "            " & vbCrLf
        resp &= "            <!-- Contenido principal -->" & vbCrLf
        resp &= "            <tr>" & vbCrLf
        resp &= "                <td class='content'>" & vbCrLf
        ' The recipient name goes into the heading inside the highlight span, so it takes the
        ' accent colour and weight defined in the style block.
        resp = resp & "                    <h1>¡Hola <span class='highlight'>" & Cliente & "</span>!</h1>" & vbCrLf
        resp &= "                    " & vbCrLf
        resp &= "                    <p>Te informamos que has recibido un nuevo documento electrónico.</p>" & vbCrLf
        resp &= "                    " & vbCrLf
        ' Issuer and branch share one paragraph and are separated by a br, so both labelled lines
        ' stay together under a single bottom margin.
        resp = resp & "                    <p><strong>Emisor:</strong> " & Emite & "<br>" & vbCrLf
        resp = resp & "                    <strong>Sucursal:</strong> " & NombreSucursal & "</p>" & vbCrLf
        resp &= "                    " & vbCrLf
        resp &= "                    <p>Este documento ha sido gestionado a través de nuestra plataforma <span class='highlight'>NANO Invoice</span>, garantizando su validez legal y seguridad.</p>" & vbCrLf
        resp &= "                    " & vbCrLf
        resp &= "                    <table width='100%' border='0' cellpadding='0' cellspacing='0' style='margin: 30px 0;'>" & vbCrLf
        resp &= "                        <tr>" & vbCrLf
        resp &= "                            <td align='center'>" & vbCrLf
        ' The button's href is '#', so the text address shown in the paragraph below is the only
        ' place the message gives the document location.
        resp &= "                                <a href='#' class='btn' target='_blank' style='color: #FFFFFF; text-decoration: none;'>VER DOCUMENTO</a>" & vbCrLf
        resp &= "                            </td>" & vbCrLf
        resp &= "                        </tr>" & vbCrLf
        resp &= "                    </table>" & vbCrLf
        resp &= "                    " & vbCrLf
        resp &= "                    <p style='font-size: 14px; color: #B0B3B8; text-align: center;'>" & vbCrLf
        resp &= "                        Si el botón no funciona, copia y pega este enlace en tu navegador:<br>" & vbCrLf
        resp &= "                        <span style='color: #E9703E;'>https://docportal.example/documentos</span>" & vbCrLf
        resp &= "                    </p>" & vbCrLf
        resp &= "                </td>" & vbCrLf
        resp &= "            </tr>" & vbCrLf
        resp &= "            " & vbCrLf
        resp &= "            <!-- Footer -->" & vbCrLf
        resp &= "            <tr>" & vbCrLf
        resp &= "                <td class='footer'>" & vbCrLf
        resp = resp & "                    <p>&copy; " & Date.Now.Year & " NANO Invoice. Todos los derechos reservados.</p>" & vbCrLf
        resp &= "                    <p>Este es un mensaje automático, por favor no respondas a este correo.</p>" & vbCrLf
        resp &= "                    <p style='margin-top: 10px;'>" & vbCrLf
        resp &= "                        <a href='https://docportal.example' style='color: #828999; text-decoration: none;'>Sitio Web</a> | " & vbCrLf
        resp &= "                        <a href='https://docportal.example/privacidad' style='color: #828999; text-decoration: none;'>Política de Privacidad</a> | " & vbCrLf
        resp &= "                        <a href='https://docportal.example/contacto' style='color: #828999; text-decoration: none;'>Contacto</a>" & vbCrLf
        resp &= "                    </p>" & vbCrLf
        resp &= "                </td>" & vbCrLf
        resp &= "            </tr>" & vbCrLf
        resp &= "        </table>" & vbCrLf
        resp &= "    </center>" & vbCrLf
        resp &= "</body>" & vbCrLf
        resp &= "</html>"
        ' The function result is set by assigning to the function name, which returns the finished
        ' string once the function ends.
        HtmlStr = resp

    End Function

    ''' <summary>
    ''' Looks up the estado column of tbl_empresa for the row whose id equals
    ''' Declaraciones.RucdeEmpresa. It returns the activated label when that value is 1 and the
    ''' not-activated label otherwise. When the query returns zero rows or more than one, neither
    ''' branch runs and the untyped function returns Nothing.
    ''' </summary>
    Function NetworkView()

        Dim DS As New DataSet
        ' Prefixing an empty string makes a Nothing RUC become an empty string before
        ' MySqlHelper.EscapeString escapes the quotes and special characters for the quoted SQL
        ' literal.
        DS = BDTools.CargaDS("select estado from tbl_empresa where id='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString("" & Declaraciones.RucdeEmpresa) & "'")
        If DS.Tables(0).Rows.Count = 1 Then
            ' The comparison is late-bound against whatever type the column holds, so a numeric 1
            ' and a value that converts to 1 both count as activated.
            If DS.Tables(0).Rows(0).Item(0) = 1 Then
                NetworkView = "[Licencia activada]"
            Else
                NetworkView = "[Licencia no activada]"
            End If
        End If

    End Function

    ''' <summary>
    ''' Sets a light grey background, black text and GrowAndShrink sizing on the given form, then
    ''' calls Refresh to repaint it at once. In WinForms, GrowAndShrink only takes effect on forms
    ''' whose AutoSize is True.
    ''' </summary>
    Public Sub FormBaccolor(frm As Form)

        frm.BackColor = Color.FromArgb(237, 237, 237)
        frm.ForeColor = Color.Black
        frm.AutoSizeMode = AutoSizeMode.GrowAndShrink
        frm.Refresh()

    End Sub

End Module
