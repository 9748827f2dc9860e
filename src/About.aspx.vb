' Builds an information page as a bulleted list. Page_Load prepares the shared page context, sets
' up the header bar, then appends items through AddInfo, AddTitulo and AddSeparador, which all add
' to the single Ul list placed in the Info container. Everyone sees the version, the file dates of
' WFProceso.aspx and the browser details. The physical path, configuration settings and version
' comments appear only when the context flags a super-administrator. Page_Unload passes the
' context and session to SalirDeLaPagina.
Imports System.IO
Imports System.Web.UI.HtmlControls
Imports _Apunte
Imports _PWResources
Imports _Comunes.cUtilCadena

Partial Class Default2
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region "Area de variables publicas"

    ''' <summary>
    ''' Set by PrepararPagina_ in Page_Load, so it must be assigned before CargarCabeceraInfo and
    ''' the administrator check read it.
    ''' </summary>
    Protected pCom As cComunArea = Nothing
    ''' <summary>
    ''' The one list every Add helper appends to, so the order of the calls is the order shown on
    ''' the page.
    ''' </summary>
    Protected Ul As New HtmlGenericControl("ul")

    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

#End Region


#Region "Procedimientos del Formulario"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        pCom = PrepararPagina_(Me, PreferenciasDeUsuario, False, Nothing, True, withHeadCommand:=True)

        AplicarconfiguracionPagina(pCom, Me)

        CargarCabeceraInfo()

        Info.Controls.Add(Ul)
        AddInfo("Nombre Versión", "Plan 3.2")
        AddInfo("Fecha Versión", "2018.11.28")

        ' The dates shown come from WFProceso.aspx in the application root, not from this page's
        ' own file.
        Dim archivo = Request.PhysicalApplicationPath & "\" & "WFProceso.aspx"
        Dim fichero As New FileInfo(archivo)
        Me.AddInfo("Ultima fecha de modificación", fichero.LastWriteTime.ToString("yyyy.MM.dd"))
        Me.AddInfo("Fecha de Creación", fichero.CreationTime.ToString("yyyy.MM.dd"))

        Me.AddSeparador()

        Me.AddTitulo("Información del navegador")

        ' Request values are HTML-encoded here because AddInfo writes its value into InnerHtml
        ' unchanged.
        Me.AddInfo("Nombre", Server.HtmlEncode(Request.Browser.Browser))
        Me.AddInfo("Versión", Server.HtmlEncode(Request.Browser.Version))
        Me.AddInfo("Tipo", Server.HtmlEncode(Request.Browser.Type))

        Me.AddSeparador()

        Me.AddInfo("User Agent", Server.HtmlEncode(Request.UserAgent))

        Me.AddSeparador()

        ' Ordinary users stop here, so everything below is shown only to super-administrators.
        If Not pCom.SUPERADMINISTRADOR Then Exit Sub


        Me.AddInfo("Path", Request.PhysicalApplicationPath)

        Dim config_info_type As String = System.Configuration.ConfigurationManager.AppSettings.Get("config_info_type")
        ' Falls back to "plan" when IsNull reports the setting as absent.
        Me.AddInfo("Formato Conexión", CStr(IIf(IsNull(config_info_type), "plan", config_info_type)))

        Dim config_pre_auto As String = System.Configuration.ConfigurationManager.AppSettings.Get("modopreautentificacion")
        Me.AddInfo("Modo de pre-autenticacion", config_pre_auto)
        ' The comparison ignores case and surrounding spaces, so " WebConfig " also skips the
        ' rootkey and key lines. A rootkey equal to the built-in default is not shown.
        If IsNull(config_pre_auto) OrElse config_pre_auto.ToLower.Trim <> "webconfig" Then
            Dim config_rootkey As String = System.Configuration.ConfigurationManager.AppSettings.Get("config_info_rootkey")
            If Not IsNull(config_rootkey) AndAlso Not config_rootkey.ToLower.Trim = "SOFTWARE\Solsaro\Bases De Datos".ToLower.Trim Then
                Me.AddInfo("info rootkey", config_rootkey)
            End If

            Me.AddInfo("key", System.Configuration.ConfigurationManager.AppSettings.Get("config_info_name"))
        End If

        Dim NAVEGADOR As String = String.Empty
        Dim UserAgent As String = String.Empty
        Try
            NAVEGADOR = Request.Browser.Browser & " " & Request.Browser.Version
            UserAgent = Request.UserAgent
        Catch ex As Exception
            'no hay navegador porque no rellena el user-agent
        End Try
        Me.AddInfo("Navegador", Server.HtmlEncode(NAVEGADOR))
        Me.AddInfo("User Agent", Server.HtmlEncode(UserAgent))
        Me.AddInfo("Comentarios", String.Empty)
        ' Comentarios is read as rows of two columns, title then value. GetUpperBound(0) is the
        ' last row index, so three rows give i = 0..2 and add three items.
        For i As Integer = 0 To cAppVersionInfo.Comentarios.GetUpperBound(0)
            Me.AddInfo(cAppVersionInfo.Comentarios(i, 0), cAppVersionInfo.Comentarios(i, 1))
        Next
    End Sub

    Protected Sub CargarCabeceraInfo()

        Me.BarraPrincipal.InicializarCabecera(pCom)

        Me.BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)
        Me.BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session)

        Me.BarraPrincipal.TabSeleccionado = String.Empty
        Me.BarraPrincipal.PintarTabs_(False, String.Empty)

        Dim sTEXTO As String = pCom.GetWord("¬Acerca de")
        Dim ICONO As String = String.Empty
        Dim TITULO As String = String.Empty
        ' Fills ICONO and TITULO by reference from the translated text. Only TITULO is used, as
        ' the browser title.
        _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCom, sTEXTO, ICONO, TITULO)
        Me.Header.Title = TITULO

    End Sub

    Protected Sub AddInfo(ByVal Titulo As String, ByVal Valor As String)
        Dim li As New HtmlGenericControl("li")
        ' Produces a bold "Titulo: " label followed by the value, both inserted as raw HTML.
        li.InnerHtml = "<b>" & Titulo & ": </b>" & Valor
        Ul.Controls.Add(li)

    End Sub
    Protected Sub AddTitulo(ByVal Titulo As String)
        Dim li As New HtmlGenericControl("li")
        li.InnerHtml = "<b style='text-decoration:underline;'>" & Titulo.ToUpper & "</b>"
        Ul.Controls.Add(li)
    End Sub
    Protected Sub AddSeparador()
        Dim li As New HtmlGenericControl("li")
        ' A non-breaking space gives the item content, so it shows as a visible blank line.
        li.InnerHtml = "&nbsp;"
        Ul.Controls.Add(li)
    End Sub

    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        SalirDeLaPagina(pCom, Session)
    End Sub
#End Region

End Class
