' Sign-in stand-in: PrepararPagina_ below takes the signed-in user from the appSetting
' "usuario_conectado" in web.config, as sign-in is not part of this code.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace _Apunte

    ''' <summary>
    ''' Page plumbing shared by every page; a Module because the pages call it unqualified.
    ''' </summary>
    Public Module cUtilMisc
        Public Const SESION_MENSAJE As String = "cUtilMisc.MensajeAnteriorPagina"
        Public Const PAGINA_INICIO As String = "WFPrimerVistazo.aspx"

        Public Enum TooltipPosition
            bottom
            desplegable_centrado
            desplegable_SobreDerecha
        End Enum

        ''' <summary>
        ''' The common area is built for the signed-in user (see the top of this file) on a session's
        ''' first request and reused after. The client libraries (jQuery), the calendar's libraries and the page's own
        ''' script go into the head in that order, so the page's scripts find them.
        ''' </summary>
        Public Function PrepararPagina_(ByVal aPagina As Page, ByRef aPreferencias As cPreferenciasDeUsuario, ByVal aConLibreriasCliente As Boolean,
                ByVal aScriptPagina As String, ByVal aConHojaDeEstilos As Boolean, Optional ByVal aOpcion As Boolean = False,
                Optional ByVal aConCalendario As Boolean = False, Optional ByVal aTipoLiteral As eTipoLiteral = eTipoLiteral.Normal,
                Optional ByVal withHeadCommand As Boolean = False) As cComunArea
            Dim Com As cComunArea = TryCast(aPagina.Session(cComunArea.SESION), cComunArea)
            If Com Is Nothing Then
                Com = New cComunArea(_Comunes.cBasedatos.DesdeConfiguracion(), System.Configuration.ConfigurationManager.AppSettings("usuario_conectado"))
                aPagina.Session(cComunArea.SESION) = Com
            Else
                Com.Reabrir()
            End If
            aPreferencias = New cPreferenciasDeUsuario

            Dim Scripts As New List(Of String)
            If aConLibreriasCliente Then Scripts.Add("./node_modules/jquery/dist/jquery.min.js")
            If aConCalendario Then
                Scripts.AddRange(New String() {"./node_modules/moment/min/moment.min.js", "./node_modules/fullcalendar/dist/fullcalendar.min.js", "./node_modules/fullcalendar/dist/lang/es.js"})
                AniadirEnCabecera(aPagina, New HtmlLink With {.Href = "./node_modules/fullcalendar/dist/fullcalendar.min.css"}, "stylesheet")
            End If
            If Not IsNull(aScriptPagina) Then Scripts.Add(aScriptPagina)
            For Each Ruta As String In Scripts
                Dim Script As New HtmlGenericControl("script")
                Script.Attributes("src") = Ruta
                Script.Attributes("type") = "text/javascript"
                AniadirEnCabecera(aPagina, Script, Nothing)
            Next
            Return Com
        End Function

        Private Sub AniadirEnCabecera(ByVal aPagina As Page, ByVal aControl As HtmlControl, ByVal aRel As String)
            If aRel IsNot Nothing Then aControl.Attributes("rel") = aRel
            aPagina.Header.Controls.Add(aControl)
        End Sub

        ''' <summary>Links the style sheet and the icon that the page's head declares.</summary>
        Public Sub AplicarconfiguracionPagina(ByVal aCom As cComunArea, ByVal aPagina As Page)
            Dim Estilos As HtmlLink = TryCast(aPagina.FindControl("MyStylesheet"), HtmlLink)
            If Estilos IsNot Nothing Then Estilos.Href = "./Estilos/Plan.css"
            Dim Icono As HtmlLink = TryCast(aPagina.FindControl("MyFavicon"), HtmlLink)
            If Icono IsNot Nothing Then Icono.Href = cAppIco.UrlIcoXNombre("favicon.ico", aCom)
        End Sub

        ''' <summary>The connection is reopened by the next request that takes the area from Session.</summary>
        Public Sub SalirDeLaPagina(ByVal aCom As cComunArea, ByVal aSesion As HttpSessionState)
            If aCom IsNot Nothing Then aCom.BaseDatos.Cerrar()
        End Sub

#Region "Mensajes y errores"
        ''' <summary>
        ''' Keeps the message for the home page and ends the request with a redirect there; the
        ''' page argument names where the message comes from. On the home page itself without an
        ''' id there is nowhere to go, so the page goes on and shows the message.
        ''' </summary>
        Public Sub MensajeRedirect(ByVal aMensaje As String, ByVal aResponse As HttpResponse, ByVal aSesion As HttpSessionState, ByVal aPaginaOrigen As String,
                ByVal aOpcion1 As Boolean, ByVal aOpcion2 As Integer, ByVal aOpcion3 As Boolean)
            aSesion(SESION_MENSAJE) = aMensaje
            Dim Peticion As HttpRequest = HttpContext.Current.Request
            If Path.GetFileName(Peticion.FilePath).Equals(PAGINA_INICIO, StringComparison.OrdinalIgnoreCase) AndAlso IsNull(Peticion.QueryString("id")) Then Exit Sub
            aResponse.Redirect("./" & PAGINA_INICIO, True)
        End Sub

        Public Sub EjecutarMensajeDeAnteriorPagina(ByVal aSesion As HttpSessionState, ByVal aBody As HtmlGenericControl)
            Dim Mensaje As String = CStr(aSesion(SESION_MENSAJE))
            If IsNull(Mensaje) Then Exit Sub
            aSesion.Remove(SESION_MENSAJE)
            aBody.Controls.Add(fAux_Script(ScriptAlerta(Mensaje)))
        End Sub

        ''' <summary>A redirect ends the request by aborting the thread: that is no error.</summary>
        Public Sub LogExcepcionYAlert(ByVal aOrigen As Object, ByVal ex As Exception, ByVal aCom As cComunArea, ByVal aProcedimiento As String, ByVal aPagina As Page, ByVal aIdBody As String)
            If TypeOf ex Is Threading.ThreadAbortException Then Exit Sub
            LogErrorYAlert(aOrigen, ex.ToString, aCom, aProcedimiento, aPagina, aIdBody)
        End Sub

        Public Sub LogErrorYAlert(ByVal aOrigen As Object, ByVal aMensaje As String, ByVal aCom As cComunArea, ByVal aProcedimiento As String, ByVal aPagina As Page, ByVal aIdBody As String)
            Console.Error.WriteLine("{0:s} {1}.{2}: {3}", Date.Now, aOrigen.GetType.Name, aProcedimiento, aMensaje)
            AniadirAlerta(aPagina, aIdBody, aProcedimiento & ": " & aMensaje.Split(CChar(vbLf))(0).Trim)
        End Sub

        ''' <summary>An alert in the element aIdBody of the page, or in its form where there is no such element.</summary>
        Public Sub AniadirAlerta(ByVal aPagina As Page, ByVal aIdBody As String, ByVal aMensaje As String)
            Dim Body As Control = aPagina.FindControl(aIdBody)
            If Body Is Nothing Then Body = aPagina.Form
            Body.Controls.Add(fAux_Script(ScriptAlerta(aMensaje)))
        End Sub

        Private Function ScriptAlerta(ByVal aMensaje As String) As String
            Return "alert(" & Str2JavascriptParametro(aMensaje, "'") & ");"
        End Function
#End Region

#Region "Controles"
        Public Sub faux_set_tooltip(ByVal aPagina As Page, ByVal aControl As Control, ByVal aTexto As String, ByVal aPosicion As TooltipPosition, ByVal aIdContenedor As String)
            If TypeOf aControl Is WebControl Then
                DirectCast(aControl, WebControl).ToolTip = aTexto
            ElseIf TypeOf aControl Is HtmlControl Then
                DirectCast(aControl, HtmlControl).Attributes("title") = aTexto
            End If
        End Sub

        Public Function fAux_Script(ByVal aScript As String) As Control
            Dim Script As New HtmlGenericControl("script")
            Script.Attributes("type") = "text/javascript"
            Script.InnerHtml = aScript
            Return Script
        End Function

        Public Sub AniadirScriptEnOnload(ByVal aPagina As Page, ByVal aScript As String)
            Dim Body As HtmlGenericControl = DirectCast(aPagina.FindControl("MyBody"), HtmlGenericControl)
            Body.Attributes("onload") &= aScript
        End Sub

        ''' <summary>Renders a control tree that is on no page, keeping the ids as given.</summary>
        Public Function Control2HTML(ByVal aControl As Control) As String
            Using Texto As New StringWriter, Escritor As New HtmlTextWriter(Texto)
                aControl.RenderControl(Escritor)
                Return Texto.ToString
            End Using
        End Function

        ''' <summary>
        ''' A tree node's text longer than a line: cut with "…", or else broken at spaces into lines
        ''' (vbLf) of at most aMaxCaracteres, a longer word being split.
        ''' </summary>
        Public Function pAuxPreparaTextoArbol(ByVal aTexto As String, ByVal aMaxCaracteres As Integer, ByVal aRecortar As Boolean) As String
            If aRecortar Then Return aTexto.Substring(0, aMaxCaracteres) & "…"
            Return Regex.Replace(aTexto, "(.{1," & aMaxCaracteres & "})(?:\s+|$)|(.{" & aMaxCaracteres & "})", "$1$2" & vbLf).TrimEnd(CChar(vbLf))
        End Function

        Public Function CalcularTituloDePagina(ByVal aCom As cComunArea, ByVal aTitulo As String) As String
            Return aTitulo
        End Function

        Public Function CalcularTituloDePagina(ByVal aCom As cComunArea, ByVal aRepositorio As cRepositorio) As String
            Dim Icono As String = String.Empty
            Dim Titulo As String = String.Empty
            cUtilCaracteresEspeciales.Grupo_Icono_Idioma(aCom, aRepositorio.Nombre, Icono, Titulo)
            Return Titulo
        End Function
#End Region

#Region "Navegador"
        ''' <summary>The major version of Internet Explorer that sent the request, or 0 for another browser.</summary>
        Public Function VersionExplorer(ByVal aUserAgent As String) As Integer
            Dim Coincide As Match = Regex.Match(If(aUserAgent, String.Empty), "MSIE (\d+)")
            Return If(Coincide.Success, CInt(Coincide.Groups(1).Value), 0)
        End Function

        Public Function EsExplorer6YalesVale(ByVal aPagina As Page) As Boolean
            Dim Version As Integer = VersionExplorer(aPagina.Request.UserAgent)
            Return Version > 0 AndAlso Version <= 6
        End Function

        Public Function EsLaMierdaDelExplorer7(ByVal aPagina As Page) As Boolean
            Return VersionExplorer(aPagina.Request.UserAgent) = 7
        End Function

        Public Function EsExplorer8(ByVal aPagina As Page) As Boolean
            Return VersionExplorer(aPagina.Request.UserAgent) = 8
        End Function
#End Region

    End Module

End Namespace
