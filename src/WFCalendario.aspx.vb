Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports _Comunes
Imports _Apunte

''' <summary>
''' Page that shows one calendar repository in three synchronized parts: a mini month grid, a
''' navigation and view header, and a jQuery fullCalendar script. Each part is rebuilt on the server
''' by the shared Ajax methods further down. Per-calendar state lives in a cWFCalendarioAux_ kept in
''' session under VSESSIONPAGINA plus the repository id, so the page and the Ajax calls share the
''' same object.
''' </summary>
Public Class WFCalendario
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents MiXUACOMPATIBLE As System.Web.UI.HtmlControls.HtmlMeta
    Protected WithEvents MyFavicon As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents MyStylesheet As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents errnoscript As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DynamicStyles As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents modalista As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents MyScriptManager As System.Web.UI.ScriptManager
    Protected WithEvents Hidden_IndicativoModal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DivCapaOpaca As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivCapaModal As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ImgCapaRecarga As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents DivCapaRecarga As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents BarraPrincipal As WUCCabeceraPrincipal3
    Protected WithEvents DivCabecera As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivCalendarioMini As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivCalendarioFiltros As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tdCalendarioMini As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents DivFullCalendar As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivCalendarioAnual As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents CalendarioMiniCuerpo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PWCalendario_SelectorDeAltasTitulo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PWCalendario_SelectorDeAltasCancel As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PWCalendario_SelectorDeAltasCab As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PWCalendario_SelectorDeAltasLista As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PWCalendario_SelectorDeAltas As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents INFO_Tocado As System.Web.UI.WebControls.HiddenField
    Protected WithEvents INFO_position_scroll_info As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenFieldFecha As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenFieldFiltros As System.Web.UI.WebControls.HiddenField
    Protected WithEvents PWCalendario_ClickOnEvent As System.Web.UI.WebControls.Button
    Protected WithEvents HiddenFieSelectFini As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenFieSelectFfin As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenFieSelectTipo As System.Web.UI.WebControls.HiddenField
    Protected WithEvents PWCalendario_Select As System.Web.UI.WebControls.Button
    Protected WithEvents HiddenFielEvento As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenFieldCalendario As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenCurrentValueFormXPage As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents WFCalendario_refresh As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HiddenDIV_FormularioOculto As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivControlesOcultos As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents content As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MyBody As System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Returns the Explorer 8 flag as text ("True" or "False"). aDay and aWeek use it in an If,
    ''' where Visual Basic converts the text back to a Boolean.
    ''' </summary>
    Public Shared Function IEOld(ByVal aCom As cComunArea) As String
        Return CStr(aCom.EsExplorer8)
    End Function

    ''' <summary>
    ''' Prefix of the session key. Page_Unload stores pAux under this prefix plus IdRep, and every
    ''' Shrd_ method reads it back with prefix plus idCal.ToString. Ajax calls therefore find the
    ''' state only when IdRep is the plain integer text of the calendar id.
    ''' </summary>
    Public Const VSESSIONPAGINA As String = "WFCalendarioValues"
    ''' <summary>
    ''' Per-request holder of the page state. RecuperarDatosDeVistaAnterior replaces it with the
    ''' object saved in session, so fields set on it before that call belong to the fresh instance.
    ''' </summary>
    Protected pAux As New cWFCalendarioAux_
    ''' <summary>
    ''' Always reads through pAux. Once RecuperarDatosDeVistaAnterior swaps pAux, this returns the
    ''' restored object's common area instead of the one PrepararPagina_ just built.
    ''' </summary>
    Protected Overloads ReadOnly Property CCom() As cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property

    Protected IdRep As String = String.Empty 'id del repositorio
    ''' <summary>
    ''' Date the page opens on. It comes from the "fecha" query value (or the database clock) in
    ''' Page_Load, and Page_SaveStateComplete may replace it with the last date the client reported.
    ''' </summary>
    Protected pFecha As DateTime
    ''' <summary>
    ''' The calendar repository loaded in Page_Load. CargarFiltros and the two postback handlers
    ''' read and change its filters and events.
    ''' </summary>
    Protected pCal As cCalendario = Nothing

    Protected SoloBasic As Boolean = False
    ''' <summary>
    ''' Form control built by CargarFormularioVacio. It is handed to the modal helpers and to the
    ''' result executors, so it must exist before any postback handler runs.
    ''' </summary>
    Protected CFAuxiliarVacio As cControlFormulario = Nothing
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing
    ''' <summary>
    ''' Set from the "sc" query value. When true, CargarCabeceraInfo hides and empties the main bar
    ''' instead of loading tabs from session.
    ''' </summary>
    Protected SinCabecera As Boolean = True
    ''' <summary>
    ''' View name taken from the "defview" query value. It is used only on a first load when no
    ''' previous view is remembered.
    ''' </summary>
    Protected DefaultView As String = String.Empty


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Reads the query options before anything else, because the session key, the header mode
        ' and the default view all depend on them.
        IdRep = Request.QueryString("id")
        SinCabecera = Str2Bool(Request.QueryString("sc"), False)
        DefaultView = Request.QueryString("defview")
        ' The session name is built from IdRep, so two tabs on different repositories keep
        ' separate state.
        pAux.vSesionName = "WFCalendario" & IdRep
        ' On a first load, the stored state for this repository and the view state are wiped, so
        ' nothing from an earlier visit leaks into the new page.
        If Not IsPostBack Then
            Session(VSESSIONPAGINA & IdRep) = Nothing
            ViewState.Clear()
        End If

        ' Clears any body onload handler so it cannot run alongside the fullCalendar
        ' initialisation, which the scripts start through their own ready handler.
        MyBody.Attributes("onload") = String.Empty 'Para fullcalendar

        'Creamos CABECERA y para aprovechar gramatica
        pAux.pb_Com = cUtilMisc.PrepararPagina_(Page, PreferenciasDeUsuario, True, "./JsLibs/paginas/JSCalendario.js", True, False, True, eTipoLiteral.AlertaInconfundible, True)

        Dim lcFecha As cCIBFecha
        Dim strFecha As String

        AplicarconfiguracionPagina(CCom, Page)



        ' Year view shows only the annual container and hides the mini and full calendars. Any
        ' other view does the opposite by removing the inline display rule.
        If pAux.LastVista = "year" Then
            DivCalendarioMini.Style("display") = "none"
            DivFullCalendar.Style("display") = "none"
            DivCalendarioAnual.Style.Remove("display")
        Else
            DivCalendarioAnual.Style("display") = "none"
            DivFullCalendar.Style.Remove("display")
            DivCalendarioMini.Style.Remove("display")
        End If


        ' A missing repository id sends the user to an error message before the repository lookup
        ' is tried.
        If IsNull(IdRep) Then
            MensajeRedirect(pAux.pb_Com.GetWord("¬Error. Repositorio no válido", Nothing), Response, Session, "WFCalendario.aspx", True, 0, False)
        End If

        ' The id must resolve to a repository of calendar type. Otherwise the form is emptied and
        ' the same error redirect is used.
        If Not (Es_Una_Estructura_Valida(IdRep, CCom.RepositorioXId(IdRep, Nothing))) Then
            form1.Controls.Clear()
            MensajeRedirect(pAux.pb_Com.GetWord("¬Error. Repositorio no válido", Nothing), Response, Session, "WFCalendario.aspx", True, 0, False)
        End If
        strFecha = Request.QueryString("fecha")
        ' The "fecha" query value is parsed as dd/MM/yyyy. An unreadable or absent value falls
        ' back to the current database time.
        lcFecha = New cCIBFecha(strFecha, "dd/MM/yyyy", Nothing)
        If lcFecha.IsNothing Then
            lcFecha = New cCIBFecha(CCom.BaseDatos.Now)
        End If


        pFecha = lcFecha.Fecha
        ' Restores the state saved by an earlier request. It must run after pFecha is set and
        ' before pCal is read, because it swaps pAux and with it CCom.
        RecuperarDatosDeVistaAnterior()


        ' On the first load only, filters and cached events are reset and a consultation audit
        ' entry is written. Postbacks keep whatever the Ajax calls left in the repository object.
        pCal = CCom.RepositorioXId(IdRep, Nothing)
        If Not IsPostBack Then
            pCal.ReiniciaFiltros()
            pCal.ReiniciaEventos()
            cAuditoria.LogAudit_Calendario_(CCom, CCom.RepositorioXId(IdRep, Nothing), cAuditoria.eAuditoriaAccion.Consulta)
        End If
        ' Registers this page type with the Ajax library. This is what makes the client-side
        ' WFCalendario.Shrd_... calls in the script constants reach the shared methods below.
        Ajax.Utility.RegisterTypeForAjax(GetType(WFCalendario), Page)



        ' Fills the header and creates the auxiliary form. It must run before the handlers, which
        ' pass CFAuxiliarVacio to their executors.
        CargarCabeceraInfo()


        ' Tells client script which calendar id this page is showing.
        HiddenFieldCalendario.Value = IdRep
        ' SeleccionarTipoElementoAlta takes the type from the clicked checkbox id by stripping
        ' "AniadirTipo", the prefix CargarFiltros gives those checkboxes. It stores the type in
        ' HiddenFieSelectTipo, ticks the matching legend filter, and posts back through the hidden
        ' PWCalendario_Select button.
        MyBody.Controls.Add(fAux_Script(" function SeleccionarTipoElementoAlta(item) {  var Tipo = item.id.replace('AniadirTipo','');  document.getElementById('HiddenFieSelectTipo').value=Tipo;  var checkFiltro = document.getElementById('WFCalendario_Filtro_Check'+Tipo); if (checkFiltro) { checkFiltro.checked=true; } document.getElementById('PWCalendario_Select').click();  } "))
        ' CancelarSeleccionTipoElementoAlta clears the selected type and range, moves the selector
        ' markup back from the modal layer into DivSelectorDeAltas, and hides the opaque and modal
        ' layers.
        MyBody.Controls.Add(fAux_Script(" function CancelarSeleccionTipoElementoAlta() {        document.getElementById('HiddenFieSelectTipo').value='';        document.getElementById('HiddenFieSelectFini').value='';        document.getElementById('HiddenFieSelectFfin').value='';        var CapaOpaca_ = document.getElementById('DivCapaOpaca');        var CapaModal_ = document.getElementById('DivCapaModal');        var SelectorDeAltas_ = document.getElementById('DivSelectorDeAltas');        var Aux = CapaModal_.innerHTML;        CapaModal_.innerHTML='';        SelectorDeAltas_.style.display='none'; SelectorDeAltas_.innerHTML=Aux;        CapaOpaca_.style.display='none'; CapaOpaca_.style.width='0'; CapaOpaca_.style.height='0';         CapaModal_.style.display='none';        AjustarCapas(); } "))

        ' Applies the "defview" view only on a first request with no remembered view, so later
        ' navigation is not overridden by the query string.
        If Not IsPostBack And IsNull(pAux.LastVista) AndAlso Not IsNull(DefaultView) Then
            pAux.LastVista = DefaultView
        End If

        ' The refresh button reloads the exact current URL, which counts as a first load and
        ' resets filters and events.
        WFCalendario_refresh.Attributes.Item("onclick") = "location.href=" & Str2JavascriptParametro(Request.Url.ToString, "'")
    End Sub


    ''' <summary>
    ''' Runs after view state is saved, so the filter legend and scripts added here are rebuilt on
    ''' every request and never stored in view state.
    ''' </summary>
    Protected Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete
        Dim strScript As String
        ' The last date the client reported wins over the query date. When none is stored yet, the
        ' current page date is written back so the Ajax calls have one to fall back on.
        If Not IsNull(pAux.LastStrFecha) Then
            Dim lcFecha As New cCIBFecha(pAux.LastStrFecha, "dd/MM/yyyy", Nothing)
            If Not lcFecha.IsNothing Then pFecha = lcFecha.Fecha
        Else
            pAux.LastStrFecha = pFecha.ToString("dd/MM/yyyy")
        End If
        ' The legend is built here rather than in Page_Load, so it reflects filter changes made by
        ' the click handlers in this same request.
        CargarFiltros()
        strScript = _FunctionCargarCalendarioMini
        If EsExplorer6YalesVale(Page) Or EsLaMierdaDelExplorer7(Page) Or EsExplorer8(Page) Then strScript = _FunctionCargarCalendarioMini
        ' Fills the loader script placeholders. For repository 12 opened on the fifth of March,
        ' the call becomes WFCalendario_call_Shrd_CargarCalendario(12, yyyy0305, ...) with the
        ' four-digit year in front.
        strScript = strScript.Replace("[SUSTITUIRXID]", IdRep)
        strScript = strScript.Replace("[SUSTITUIRXFECHA]", pFecha.ToString("yyyyMMdd"))
        ' When no view is remembered, the configured week view from aWeek is the default, so a new
        ' page opens in agendaWeek or basicWeek.
        strScript = strScript.Replace("[SUSTITUIRXDEFAULTVIEW]", HttpUtility.JavaScriptStringEncode(CStr(IIf(IsNull(pAux.LastVista), cControlesParaCalendarioBase.aWeek(pAux.pb_Com), pAux.LastVista))))
        MyBody.Controls.Add(fAux_Script(strScript))

        If EsExplorer6YalesVale(Page) OrElse EsLaMierdaDelExplorer7(Page) Then
            MyBody.Controls.Add(fAux_Script(_FunctionCambiarFiltroConsulta))
            MyBody.Controls.Add(fAux_Script(_FunctionCambiarFiltroConsultaAll))
            MyBody.Controls.Add(fAux_Script(_FunctionCambiarFiltroConsultaSame))
        ElseIf EsExplorer8(Page) Then
            MyBody.Controls.Add(fAux_Script(_FunctionCambiarFiltroConsulta))
            MyBody.Controls.Add(fAux_Script(_FunctionCambiarFiltroConsultaAll))
            MyBody.Controls.Add(fAux_Script(_FunctionCambiarFiltroConsultaSame))
        Else
            MyBody.Controls.Add(fAux_Script(_FunctionCambiarFiltroConsulta))
            MyBody.Controls.Add(fAux_Script(_FunctionCambiarFiltroConsultaAll))
            MyBody.Controls.Add(fAux_Script(_FunctionCambiarFiltroConsultaSame))
        End If
        ' Wires the modal layers to the hidden indicator and the auxiliary form. It runs after
        ' CargarFiltros so the selector list it may show is already filled.
        cUtilModal.GestionDeCamposModales(DivCapaModal, DivCapaOpaca, Hidden_IndicativoModal, Page, pAux.pControlesOcultosParaVisualizarCapaModal, CFAuxiliarVacio)

        ' Publishes the session name so client code can tell which stored state belongs to this
        ' page.
        HiddenCurrentValueFormXPage.Value = pAux.vSesionName
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Saves the page state at the very end of the request under prefix plus IdRep. The Shrd_
        ' methods read exactly this object, so the view and date they record survive into the next
        ' postback.
        Session(VSESSIONPAGINA & IdRep) = pAux

        SalirDeLaPagina(pAux.pb_Com, Session)
    End Sub


    ''' <summary>
    ''' Reuses the state left by the previous request for the same repository. If nothing is stored,
    ''' the freshly built pAux from Page_Load stays.
    ''' </summary>
    Protected Sub RecuperarDatosDeVistaAnterior()
        Dim ValueAux As cWFCalendarioAux_
        ValueAux = Session(VSESSIONPAGINA & IdRep)
        If (Not (ValueAux Is Nothing)) Then
            pAux = ValueAux
            ' The stored object comes back from session with its database link closed, so it is
            ' reopened before CCom is used.
            pAux.ReabrirBD_()
            pAux.vSesionName = VSESSIONPAGINA & IdRep
            pAux.LastStrFecha = ValueAux.LastStrFecha
            pAux.LastVista = ValueAux.LastVista

            ' The translation mode is taken again from the current query string each time, not
            ' kept from the stored state.
            pAux.pb_Com.Traducir = Request.QueryString("traducir")
        End If
    End Sub

    ''' <summary>
    ''' Accepts only a repository that exists and whose type is calendar. A Nothing repository
    ''' returns False rather than failing.
    ''' </summary>
    Protected Function Es_Una_Estructura_Valida(ByVal aIdRep As String, ByVal aRep As cRepositorio) As Boolean
        If aRep Is Nothing Then
            Return False
        Else
            Return (aRep.Tipo = _Apunte.cRepositorio.eTipo.tCalendario)
        End If
    End Function

    ''' <summary>
    ''' Builds the main bar. With SinCabecera its first bar and bar zero are hidden, emptied and
    ''' stop showing notices. Otherwise the process and repository tabs come from session and this
    ''' repository's tab is selected.
    ''' </summary>
    Protected Sub CargarCabeceraInfo()
        BarraPrincipal.InicializarCabecera(CCom, True)
        If SinCabecera Then
            BarraPrincipal.ContenedorPrimeraBarra.Style.Item("display") = "none"
            BarraPrincipal.ContenedorBarraCero.Style.Item("display") = "none"

            BarraPrincipal.ContenedorPrimeraBarra.Controls.Clear()

            BarraPrincipal.MostrarAvisos = False
        Else
            BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)
            BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session)
            BarraPrincipal.TabSeleccionado = "Repositorio" & IdRep
        End If

        ' Tabs are painted after the mode is set, because PintarTabs_ receives the same flag. The
        ' page title is derived from the common area and the calendar.
        BarraPrincipal.PintarTabs_(SinCabecera, String.Empty)
        Me.Header.Title = CalcularTituloDePagina(CCom, pCal)

        ' The auxiliary form is created here and immediately given to the bar, so modal elements
        ' opened from the header use the same form as the handlers.
        CargarFormularioVacio()
        BarraPrincipal.CFParaElmentosModales = CFAuxiliarVacio
    End Sub

#Region "Cargar Filtros"
    ''' <summary>
    ''' Renders the filter legend, the select all and none buttons, and the list of item types a
    ''' user may add. Any error is logged and shown as an alert rather than breaking the page.
    ''' </summary>
    Public Sub CargarFiltros()
        Try
            PWCalendario_SelectorDeAltasTitulo.InnerText = CCom.GetWord("¬Seleccione el tipo de elemento a añadir", Nothing)
            PWCalendario_SelectorDeAltasCancel.Attributes("class") = " PWicono PWicono_app_toolbar "
            ' The cancel icon is set through generated CSS rules keyed on the element id, one for
            ' the normal state and one for hover.
            DynamicStyles.InnerHtml &= "#" & PWCalendario_SelectorDeAltasCancel.ID & "{ background:url('" & cAppIco.UrlIcoXNombre("calendario_cancelaraniadir.png", CCom) & "') no-repeat scroll center center;}"
            DynamicStyles.InnerHtml &= "#" & PWCalendario_SelectorDeAltasCancel.ID & ":hover{ background:url('" & cAppIco.UrlIcoXNombre("calendario_cancelaraniadir_hover.png", CCom) & "') no-repeat scroll center center;}"
            PWCalendario_SelectorDeAltasCancel.Attributes("onclick") = "javascript:CancelarSeleccionTipoElementoAlta();"
            PWCalendario_SelectorDeAltasCab.Attributes("class") = " PWcabecera_toolbar "
            PWCalendario_SelectorDeAltasLista.Attributes("class") = " PWCalendarioAniadir_Tipo "


            faux_set_tooltip(Page, PWCalendario_SelectorDeAltasCancel, CCom.GetWord("¬Cancelar", Nothing), cUtilMisc.TooltipPosition.desplegable_centrado, "")


            Dim Checkbox As HtmlInputCheckBox
            ' One ul holds a li per filter. It is attached to DivCalendarioFiltros before the loop
            ' fills it.
            Dim ControlLeyendaChecks As New System.Web.UI.HtmlControls.HtmlGenericControl("ul")
            Dim LeyendaDeLaDerecha As HtmlGenericControl
            Dim LeyendaDeLaDerecha_Color As HtmlGenericControl
            Dim LeyendaDeLaDerecha_Texto As HtmlGenericControl
            ' Counts filters the user can switch off. Locked filters are excluded, and the count
            ' decides whether the select all and none buttons appear.
            Dim NumeroDeFiltrosQueSePuedenQuitar As Integer


            ControlLeyendaChecks.Attributes("class") = " PWCalendarioLeyendaBloque "
            NumeroDeFiltrosQueSePuedenQuitar = 0



            DivCalendarioFiltros.Controls.Add(ControlLeyendaChecks)
            For Each MiFiltro As cCalendarioFiltro In pCal.Filtros
                LeyendaDeLaDerecha = New HtmlGenericControl("li")
                ControlLeyendaChecks.Controls.Add(LeyendaDeLaDerecha)

                ' Filters that allow additions also get an entry in the add-type selector. Its
                ' checkbox id "AniadirTipo" plus the filter id is what SeleccionarTipoElementoAlta
                ' strips to recover the type.
                If MiFiltro.PermiteAniadirEventos Then
                    Dim ItemSelectorDeAltas As HtmlGenericControl
                    Dim CheckboxSelectorDeAltas As HtmlInputCheckBox
                    Dim SpanSelectorDeAltas As HtmlGenericControl
                    ItemSelectorDeAltas = New HtmlGenericControl("li")
                    CheckboxSelectorDeAltas = New HtmlInputCheckBox
                    SpanSelectorDeAltas = New HtmlGenericControl("span")
                    ItemSelectorDeAltas.Controls.Add(CheckboxSelectorDeAltas)
                    ItemSelectorDeAltas.Controls.Add(SpanSelectorDeAltas)
                    PWCalendario_SelectorDeAltasLista.Controls.Add(ItemSelectorDeAltas)
                    SpanSelectorDeAltas.InnerText = CCom.GetWord(MiFiltro.Nombre, Nothing)
                    CheckboxSelectorDeAltas.Checked = False
                    CheckboxSelectorDeAltas.Attributes("onclick") = "javascript:SeleccionarTipoElementoAlta(this);"
                    CheckboxSelectorDeAltas.ID = "AniadirTipo" & MiFiltro.Id
                End If

                If Not IsNull(MiFiltro.Descripcion) Then
                    faux_set_tooltip(Page, LeyendaDeLaDerecha, CCom.GetWord(MiFiltro.Descripcion, Nothing), cUtilMisc.TooltipPosition.desplegable_SobreDerecha, "")
                End If
                Checkbox = New HtmlInputCheckBox
                ' The legend checkbox is ticked when the filter is not disabled, so it mirrors the
                ' repository state after any earlier Ajax change.
                Checkbox.Checked = Not MiFiltro.Deshabilitado
                LeyendaDeLaDerecha.Controls.Add(Checkbox)
                ' A locked filter keeps a hidden, disabled checkbox so the legend rows stay
                ' aligned, but it gets no id or handler and is not counted.
                If MiFiltro.Bloqueado Then
                    Checkbox.Disabled = True
                    Checkbox.Style.Item("visibility") = "hidden"
                Else
                    NumeroDeFiltrosQueSePuedenQuitar += 1
                    ' The id "WFCalendario_Filtro_Check" plus the filter id lets
                    ' SeleccionarTipoElementoAlta tick this box. The class WFCalendariochk is what
                    ' the select all script targets.
                    Checkbox.ID = "WFCalendario_Filtro_Check" & MiFiltro.Id
                    ' Clicking calls the client wrapper with the calendar id, the filter id with
                    ' apostrophes doubled, and the checkbox itself, whose checked state becomes
                    ' the new enabled value.
                    Checkbox.Attributes("onclick") = "javascript:WFCalendario_call_Shrd_CambioDeFiltro(" & pCal.Id & ",'" & MiFiltro.Id.Replace("'", "''") & "',this);"
                    Checkbox.Attributes("class") = "WFCalendariochk"
                End If


                LeyendaDeLaDerecha_Color = New HtmlGenericControl("span")
                LeyendaDeLaDerecha_Color.Attributes("class") = " PWCalendarioLeyenda_Color "

                ' The colour swatch takes the filter background. When no border colour is set, the
                ' border reuses the background so the swatch looks uniform.
                If Not IsNull(MiFiltro.Color.RGBFondo) Then LeyendaDeLaDerecha_Color.Style.Item("background-color") = MiFiltro.Color.RGBFondo

                If IsNull(MiFiltro.Color.RGBBorde) Then
                    LeyendaDeLaDerecha_Color.Style.Item("border-color") = MiFiltro.Color.RGBFondo
                Else
                    LeyendaDeLaDerecha_Color.Style.Item("border-color") = MiFiltro.Color.RGBBorde
                End If

                ' A colour CSS class is added to the whole li, not to the swatch, so the class can
                ' style the text too.
                If _Comunes.cUtilCadena.IsNotNull(MiFiltro.Color.CssClass) Then
                    With LeyendaDeLaDerecha.Attributes
                        .Item("class") = .Item("class") & " " & MiFiltro.Color.CssClass
                    End With
                End If
                LeyendaDeLaDerecha_Color.InnerText = "  "
                LeyendaDeLaDerecha.Controls.Add(LeyendaDeLaDerecha_Color)
                LeyendaDeLaDerecha_Texto = New HtmlGenericControl("span")
                LeyendaDeLaDerecha_Texto.InnerText = CCom.GetWord(MiFiltro.Nombre, Nothing)
                LeyendaDeLaDerecha_Texto.Attributes("class") = " PWCalendarioLeyenda_Texto "

                LeyendaDeLaDerecha.Controls.Add(LeyendaDeLaDerecha_Texto)
            Next


            ' The bulk buttons appear only with more than three removable filters. With four
            ' removable and two locked filters they appear; with three removable they do not.
            If NumeroDeFiltrosQueSePuedenQuitar > 3 Then
                Dim LiSeleccionarTodos As HtmlGenericControl
                Dim LiDesseleccionarTodos As HtmlGenericControl
                LiSeleccionarTodos = New HtmlGenericControl("li")
                ControlLeyendaChecks.Controls.Add(LiSeleccionarTodos)
                LiSeleccionarTodos.InnerText = CCom.GetWord("¬Seleccionar todos", Nothing)
                ' Both buttons call the same server method with an empty filter id, which
                ' Shrd_CambioDeFiltro reads as every unlocked filter.
                LiSeleccionarTodos.Attributes("onclick") = "WFCalendario_call_Shrd_CambioDeFiltroAll(" & pCal.Id & ",true);"
                LiSeleccionarTodos.Attributes("class") = " PWCalendarioLeyenda_Seleccionar all  btn btn-default PWButton "

                LiDesseleccionarTodos = New HtmlGenericControl("li")
                ControlLeyendaChecks.Controls.Add(LiDesseleccionarTodos)
                LiDesseleccionarTodos.InnerText = CCom.GetWord("¬Deseleccionar todos", Nothing)
                LiDesseleccionarTodos.Attributes("onclick") = "WFCalendario_call_Shrd_CambioDeFiltroAll(" & pCal.Id & ",false);"
                LiDesseleccionarTodos.Attributes("class") = " PWCalendarioLeyenda_Seleccionar none  btn btn-default PWButton "
            End If

            ' Stores the enabled filter ids for client use after the legend reflects the current
            ' state.
            HiddenFieldFiltros.Value = pCal.strListaIdFiltrosHabilitados

        Catch ex As Exception
            LogErrorYAlert(Me, ex.Message, CCom, "CargarFiltros", Page, "Mybody")
        End Try
    End Sub
#End Region 'Cargar Filtros

#Region " Ajax "
    ''' <summary>
    ''' Renders the twelve-month year grid for a calendar and year. It returns Nothing when there is
    ''' no session state or database, or when the year view is not visible to the user. On an error,
    ''' element 0 carries the message instead of HTML.
    ''' </summary>
    <Ajax.AjaxMethod(Ajax.HttpSessionStateRequirement.ReadWrite)> Public Shared Function Shrd_CargaryearView(ByVal idCal As Integer, ByVal aYear As Integer) As String()
        Dim LaBaseDedatos As cBasedatos = Nothing
        Dim retorno(0) As String
        Try
            Dim pAux As cWFCalendarioAux_ = _
                CType(HttpContext.Current.Session(VSESSIONPAGINA & idCal.ToString), cWFCalendarioAux_)
            ' State is looked up by prefix plus idCal. A page that never ran Page_Unload for this
            ' id gets Nothing back.
            If pAux Is Nothing Then Return Nothing
            With pAux.pb_Com
                LaBaseDedatos = .BaseDatos
                If LaBaseDedatos Is Nothing Then Return Nothing
                ' The common area came from session, so its database link is reopened before
                ' loading data. The Finally block closes it again on every exit after this point.
                .Reabrir()
                If Not .EsVisible("CALENDARIO_YEAR_VIEW") Then Return Nothing

                Dim miCal As cCalendario
                miCal = CType(.RepositorioXId(idCal.ToString, Nothing), cCalendario)

                Dim aFecha As cCIBFecha = New cCIBFecha(aYear, 1, 1, 0, 0, 0)
                If aFecha.IsNothing Then aFecha = New cCIBFecha(LaBaseDedatos.Now)

                ' Loads the whole year's data before the annual control builds its twelve mini
                ' grids from it.
                miCal.CargarCalendarioXYear(aYear, False)

                Dim elControl As cControlCalendarioAnual = New cControlCalendarioAnual(miCal)
                Dim laFecha As cCIBFecha = New cCIBFecha(aYear, 1, 1, 0, 0, 0)
                retorno(0) = elControl.CreateControl(laFecha.Fecha)

                Return retorno
            End With
        Catch ex As Exception
            retorno(0) = ex.Message
            Return retorno
        Finally
            If Not LaBaseDedatos Is Nothing Then LaBaseDedatos.Cerrar()
        End Try
    End Function

    ''' <summary>
    ''' Returns three strings for the client loader: the mini month grid, the header bar, and the
    ''' fullCalendar initialisation script in that order. The client places [0] and [1] as HTML and
    ''' evals [2], so the order must match _FunctionCargarCalendarioMini.
    ''' </summary>
    <Ajax.AjaxMethod(Ajax.HttpSessionStateRequirement.ReadWrite)> Public Shared Function Shrd_CargarCalendario(ByVal idCal As Integer, ByVal fecha As Integer, ByVal actView As String, ByVal actDate As String, ByVal IsYearView As Boolean) As String()
        Dim LaBaseDedatos As cBasedatos = Nothing
        Dim retorno(2) As String
        Try
            Dim pAux As cWFCalendarioAux_ = _
                CType(HttpContext.Current.Session(VSESSIONPAGINA & idCal.ToString), cWFCalendarioAux_)
            If pAux Is Nothing Then Return Nothing
            With pAux.pb_Com
                LaBaseDedatos = .BaseDatos
                If LaBaseDedatos Is Nothing Then Return Nothing
                .Reabrir()
                Dim LaFechaActual As cCIBFecha
                Dim miCal As cCalendario
                miCal = CType(.RepositorioXId(idCal.ToString, Nothing), cCalendario)

                ' With no day from the client, the day falls back to the day of the last stored
                ' date. For example, a stored "17/03/…" gives actDate "17", so the full calendar
                ' reopens on that day of the newly loaded month.
                If IsNull(actDate) Then
                    LaFechaActual = New cCIBFecha(pAux.LastStrFecha, "dd/MM/yyyy", Nothing)
                    If Not LaFechaActual.IsNothing Then
                        actDate = LaFechaActual.Dia.ToString
                    End If
                End If

                ' fecha is the yyyyMMdd integer built by the client. An unreadable value loads the
                ' current month instead, although the controls below are still built from the
                ' original value.
                Dim aFecha As cCIBFecha = New cCIBFecha(fecha)
                If aFecha.IsNothing Then aFecha = New cCIBFecha(LaBaseDedatos.Now)

                ' Loading by date fills the repository's day and event tables that the mini,
                ' header and full controls read next.
                miCal.CargarCalendarioXFecha(aFecha.Fecha, False)
                Dim elControl As cControlCalendarioMini = New cControlCalendarioMini(miCal)

                Dim laFecha As cCIBFecha = New cCIBFecha(fecha)
                retorno(0) = elControl.CreateControl(laFecha.Fecha)

                'Ahora el control de la cabecera
                Dim elControlCabecera As cControlCalendarioCabecera = New cControlCalendarioCabecera(miCal)

                retorno(1) = elControlCabecera.CreateControl(laFecha.Fecha, actView, IsYearView)


                Dim elControlCalendarioGrande As cControlFullCalendar = New cControlFullCalendar(miCal)
                retorno(2) = elControlCalendarioGrande.CreateControl(laFecha.Fecha, "DivFullCalendar", actView, actDate)
                Return retorno
            End With
        Catch ex As Exception
            retorno(0) = ex.Message
            Return retorno
        Finally
            If Not LaBaseDedatos Is Nothing Then LaBaseDedatos.Cerrar()
        End Try
    End Function
    ''' <summary>
    ''' Changes one filter, or every unlocked filter when idFiltro is empty, then reloads from the
    ''' calendar's start date. It returns the same three strings as Shrd_CargarCalendario plus a
    ''' year-view marker in [3].
    ''' </summary>
    <Ajax.AjaxMethod(Ajax.HttpSessionStateRequirement.ReadWrite)> _
    Public Shared Function Shrd_CambioDeFiltro(ByVal idCal As Integer, ByVal idFiltro As String, ByVal value As Boolean, ByVal actView As String, ByVal actDate As String, ByVal IsYearView As Boolean) As String()
        Dim LaBaseDedatos As cBasedatos = Nothing
        Dim retorno(3) As String
        Try
            Dim LocalPaux As cWFCalendarioAux_ = _
              CType(HttpContext.Current.Session(VSESSIONPAGINA & idCal.ToString), cWFCalendarioAux_)
            If LocalPaux Is Nothing Then Return Nothing
            With LocalPaux.pb_Com
                LaBaseDedatos = .BaseDatos
                If LaBaseDedatos Is Nothing Then Return Nothing
                .Reabrir()
                Dim miCal As cCalendario = CType(.RepositorioXId(idCal.ToString, Nothing), cCalendario)

                'Activación de filtro y vuelta a calcular
                If IsNull(idFiltro) Then
                    ' The bulk case skips locked filters, so select all and none never touch
                    ' filters the legend shows without a checkbox.
                    For Each MiFiltro As cCalendarioFiltro In miCal.Filtros
                        If MiFiltro.Bloqueado Then Continue For
                        MiFiltro.Deshabilitado = Not value
                    Next
                Else
                    ' A single id that is not a key of Filtros changes nothing. The calendar is
                    ' then only reloaded, which is how the "Same" client wrapper forces a refresh.
                    If miCal.Filtros.Contains(idFiltro) Then
                        Dim MiFiltro As cCalendarioFiltro = DirectCast(miCal.Filtros.Item(idFiltro), cCalendarioFiltro)
                        MiFiltro.Deshabilitado = Not value
                    End If

                End If
                'Cargamos el calendario
                miCal.CargarCalendarioXFecha(miCal.FechaInicio, True)

                Dim miControl As cControlCalendarioMini = New cControlCalendarioMini(miCal)
                retorno(0) = miControl.CreateControl(miCal.FechaInicio)

                'Ahora el control de la cabecera
                Dim elControlCabecera As cControlCalendarioCabecera = New cControlCalendarioCabecera(miCal)
                retorno(1) = elControlCabecera.CreateControl(miCal.FechaInicio, actView, IsYearView)

                Dim elControlCalendarioGrande As cControlFullCalendar = New cControlFullCalendar(miCal)
                retorno(2) = elControlCalendarioGrande.CreateControl(miCal.FechaInicio, "DivFullCalendar", actView, actDate)

                retorno(3) = "year view NO"
                ' Only the exact view name "year" sets the OK marker. The client checks isYearView
                ' itself before deciding how to use the result.
                If actView = "year" Then
                    retorno(3) = "year view OK"
                End If

                Return retorno
            End With
        Catch ex As Exception
            retorno(0) = ex.Message
            Return retorno
        Finally
            If Not LaBaseDedatos Is Nothing Then LaBaseDedatos.Cerrar()
        End Try
    End Function

    ''' <summary>
    ''' Records the view and date the client is showing. Page_SaveStateComplete and
    ''' Shrd_CargarCalendario then reopen on them. A missing session entry is ignored silently.
    ''' </summary>
    <Ajax.AjaxMethod(Ajax.HttpSessionStateRequirement.ReadWrite)> Public Shared Sub Shrd_Act(ByVal idCal As String, ByVal actDate As String, ByVal actView As String)
        Dim pAux_ As cWFCalendarioAux_ = _
              CType(System.Web.HttpContext.Current.Session(VSESSIONPAGINA & idCal), cWFCalendarioAux_)
        If Not pAux_ Is Nothing Then
            pAux_.LastVista = actView
            pAux_.LastStrFecha = actDate
        End If
    End Sub

#End Region 'AjaxCalendario

#Region " Classes serializables "

    ''' <summary>
    ''' Page state kept between requests. It is marked Serializable so session stores that serialize
    ''' their contents can hold it. LastVista is a fullCalendar view name or "year"; LastStrFecha is
    ''' a dd/MM/yyyy date.
    ''' </summary>
    <Serializable()> _
    Protected Class cWFCalendarioAux_
        Inherits cAuxPage_

        Public LastVista As String = String.Empty
        Public LastStrFecha As String
    End Class

#End Region ' Classes

#Region " Boton de selección de Control del calendario "
    ''' <summary>
    ''' Runs when the client clicks an event: eventclick copies the event's encrypted action into
    ''' HiddenFielEvento and clicks this hidden button. An empty field does nothing.
    ''' </summary>
    Protected Sub PWCalendario_ClickOnEvent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PWCalendario_ClickOnEvent.Click
        Try
            Dim aCadena As String = HiddenFielEvento.Value
            If IsNull(aCadena) Then Exit Sub
            ' Decrypts with the same key pair that cControlFullCalendar uses to encrypt,
            ' RANDOMNUMBER plus the class name. Both sides must keep that exact key text.
            aCadena = _Comunes.cUtilCrypto.FastDecrypt(aCadena, cControlFullCalendar.RANDOMNUMBER & GetType(cControlFullCalendar).Name, "")
            ' The decrypted text is parsed into a result action and run against the auxiliary
            ' form. Any failure is logged and alerted instead of breaking the postback.
            Dim laAccion As New cCalculoAccionResultados(CCom.BaseDatos, aCadena)
            Dim miEjecutor As New cEjecutorDeFuncionesResultado_ParaUsarEnFormularios(CFAuxiliarVacio, Page)
            Dim Ignorar As String = String.Empty
            miEjecutor.EjecutarFuncionesResultado(laAccion, Ignorar)
        Catch ex As Exception
            LogErrorYAlert(Me, ex.Message, CCom, "PWCalendario_ClickOnEvent_Click", Page, "Mybody")
        End Try


    End Sub
    ''' <summary>
    ''' Runs after a range is selected on the full calendar. The range comes from
    ''' HiddenFieSelectFini and HiddenFieSelectFfin in yyyyMMddHHmm form, and the type from
    ''' HiddenFieSelectTipo.
    ''' </summary>
    Protected Sub PWCalendario_Select_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PWCalendario_Select.Click
        Try
            Dim aTipoDeAlta As String = HiddenFieSelectTipo.Value
            Dim ColFiltrosquePuedenAniadirEventos As Collection = pCal.Filtros_Con_Permiso_Aniadir
            ' With exactly one filter that allows additions, its id is used whatever the hidden
            ' field holds. That case's select script never sets a type. Item(1) is the first entry
            ' because the Collection is one-based.
            If ColFiltrosquePuedenAniadirEventos.Count = 1 Then
                aTipoDeAlta = DirectCast(ColFiltrosquePuedenAniadirEventos.Item(1), cCalendarioFiltro).Id
            End If
            ' A Nothing action means the calendar had nothing to run for this range and type, so
            ' only the event cache is reset.
            Dim laAccion As cCalculoAccionResultados = pCal.EjecutarAccionSelect(HiddenFieSelectFini.Value, HiddenFieSelectFfin.Value, aTipoDeAlta)
            If Not laAccion Is Nothing Then
                Dim miEjecutor As New cEjecutorDeFuncionesResultado_ParaUsarEnFormularios(CFAuxiliarVacio, Page)
                Dim Ignorar As String = String.Empty
                miEjecutor.EjecutarFuncionesResultado(laAccion, Ignorar)
                ' The filter of the added type is switched on, so the new item is visible when the
                ' calendar redraws.
                If pCal.Filtros.Contains(aTipoDeAlta) Then
                    DirectCast(pCal.Filtros.Item(aTipoDeAlta), cCalendarioFiltro).Deshabilitado = False
                End If
            Else
                'No hay accion devuelta, no hacemos nada
            End If
            ' Clears cached events so the next load reads them again and picks up anything the
            ' action created.
            pCal.ReiniciaEventos()
        Catch ex As Exception
            LogErrorYAlert(Me, ex.Message, CCom, "PWCalendario_Select_Click", Page, "Mybody")
        End Try
    End Sub
#End Region ' Boton de selección de Control del calendario

#Region " Control de Formulario Auxiliar "
    ''' <summary>
    ''' Keeps one empty form object per page state. It is created on a first load or when the
    ''' restored state has none, and its control is rebuilt into the hidden div on every request.
    ''' </summary>
    Protected Sub CargarFormularioVacio()
        If IsPostBack = False Or pAux.Formulario Is Nothing Then
            pAux.Formulario = New cCatalogFormularioDePalo(CCom)
        End If

        ' Creamos el formulario Auxiliar
        Me.CFAuxiliarVacio = cUtilForm.CrearControlFormulario_(pAux.Formulario, _
           Me.HiddenDIV_FormularioOculto, Me, False, "DIVControlFormulario", Me.INFO_Tocado, _
            False, False, False, False, Nothing, Nothing)


    End Sub

#End Region

#Region "Constantes y funciones para el cliente "

    ''' <summary>
    ''' Client loader that the page defines and calls at once. It leaves year view, fetches the
    ''' three parts synchronously through result.value, places the mini grid and header, clears the
    ''' full calendar and evals its script. It also reuses the view already open, or the default
    ''' view on first display.
    ''' </summary>
    Private Const _FunctionCargarCalendarioMini As String = "function WFCalendario_call_Shrd_CargarCalendario(aIdCal,aFecha,view,date) {" & vbCrLf & _
                                                 " YearView(false); " & vbCrLf & _
                                                 " result = WFCalendario.Shrd_CargarCalendario(aIdCal,aFecha,view,date,isYearView());" & vbCrLf & _
                                                 " DivCalendarioMini.innerHTML = result.value[0]; " & vbCrLf & _
                                                 " /*tdCalendarioCabecera.innerHTML=result.value[1];*/" & vbCrLf & _
                                                 " BarraPrincipal_segundaBarra.innerHTML=result.value[1];" & vbCrLf & _
                                                 " DivFullCalendar.innerHTML=''; " & vbCrLf & _
                                                 " eval(result.value[2]); " & vbCrLf & _
                                                 " fSelectTable(aFecha,view); } " & vbCrLf & _
                                                 " actVista=fullcalendar_getView(); actDate=fullcalendar_getDate();  WFCalendario_call_Shrd_CargarCalendario ([SUSTITUIRXID],[SUSTITUIRXFECHA],(actVista?actVista:""[SUSTITUIRXDEFAULTVIEW]""),actDate);"
    ''' <summary>
    ''' Legend checkbox handler. It sends the checkbox state with the current view and date. In year
    ''' view it hands over to YearView(true) instead of using the returned HTML; otherwise it
    ''' redraws the same three parts as the loader.
    ''' </summary>
    Private Const _FunctionCambiarFiltroConsulta As String = "function WFCalendario_call_Shrd_CambioDeFiltro(aIdCal,aIdFiltro, CHKControl) {" & vbCrLf & _
                                                 " actVista=fullcalendar_getView();  actDate=fullcalendar_getDate();  result = WFCalendario.Shrd_CambioDeFiltro(aIdCal,aIdFiltro,CHKControl.checked,actVista,actDate,isYearView());" & vbCrLf & _
                                                 " if (isYearView()) { YearView(true); return; }  DivCalendarioMini.innerHTML = result.value[0]; " & vbCrLf & _
                                                 " BarraPrincipal_segundaBarra.innerHTML=result.value[1];" & vbCrLf & _
                                                 " DivFullCalendar.innerHTML=''; " & vbCrLf & _
                                                 " eval(result.value[2]); " & vbCrLf & _
                                                 " fSelectTable();  } "
    ''' <summary>
    ''' Bulk version. It first sets every WFCalendariochk checkbox on the client so the legend
    ''' matches at once, then sends an empty filter id, which the server applies to all unlocked
    ''' filters.
    ''' </summary>
    Private Const _FunctionCambiarFiltroConsultaAll As String = "function WFCalendario_call_Shrd_CambioDeFiltroAll(aIdCal,CHKValue) {" & vbCrLf & _
                                                 " $('.WFCalendariochk' ).prop('checked', CHKValue ); actVista=fullcalendar_getView();  actDate=fullcalendar_getDate();  result = WFCalendario.Shrd_CambioDeFiltro(aIdCal,'',CHKValue,actVista,actDate,isYearView());" & vbCrLf & _
                                                 " if (isYearView()) { YearView(true); return; }  DivCalendarioMini.innerHTML = result.value[0]; " & vbCrLf & _
                                                 " BarraPrincipal_segundaBarra.innerHTML=result.value[1];" & vbCrLf & _
                                                 " DivFullCalendar.innerHTML=''; " & vbCrLf & _
                                                 " eval(result.value[2]); " & vbCrLf & _
                                                 " fSelectTable();  } "
    ''' <summary>
    ''' Refresh wrapper. It sends a fixed id with false; because an id missing from Filtros changes
    ''' nothing, it only reloads with the current view and date.
    ''' </summary>
    Private Const _FunctionCambiarFiltroConsultaSame As String = "function WFCalendario_call_Shrd_CambioDeFiltroSame(aIdCal) {" & vbCrLf & _
                                                 " actVista=fullcalendar_getView();  actDate=fullcalendar_getDate();  result = WFCalendario.Shrd_CambioDeFiltro(aIdCal,'[@pgs!notset]',false,actVista,actDate,isYearView());" & vbCrLf & _
                                                 " if (isYearView()) { YearView(true); return; }  DivCalendarioMini.innerHTML = result.value[0]; " & vbCrLf & _
                                                 " BarraPrincipal_segundaBarra.innerHTML=result.value[1];" & vbCrLf & _
                                                 " DivFullCalendar.innerHTML=''; " & vbCrLf & _
                                                 " eval(result.value[2]); " & vbCrLf & _
                                                 " fSelectTable();  } "

    Private Const SeleccionarDiaCalendarioMini As String = ""
#End Region 'Calendario Cliente

#Region "Calendario fullcalendar"
    ''' <summary>
    ''' Base of the server-side renderers. It holds the calendar they draw and exposes its common
    ''' area. The shared helpers choose the concrete day and week view names used everywhere else.
    ''' </summary>
    Class cControlesParaCalendarioBase
        Public MiCalendario As cCalendario = Nothing
        Public ReadOnly Property MiCom() As cComunArea
            Get
                Return MiCalendario.MiCom
            End Get
        End Property
        ''' <summary>
        ''' Day view name. It is "basicDay" for Explorer 8 or when the CALENDARIO_FORMATO_DIA
        ''' setting is "basicday" in any case or padding, and "agendaDay" otherwise.
        ''' </summary>
        Public Shared Function aDay(ByVal aCom As cComunArea) As String
            If IEOld(aCom) Then
                Return "basicDay"
            End If
            Dim aValue As String = aCom.Get_ConfigValue2("CALENDARIO_FORMATO_DIA")
            If aValue.ToLower.Trim = "basicday" Then
                Return "basicDay"
            End If
            Return "agendaDay"
        End Function
        ''' <summary>
        ''' Week view name, chosen the same way from CALENDARIO_FORMATO_SEMANA. It is also the
        ''' page's default view when none is remembered.
        ''' </summary>
        Public Shared Function aWeek(ByVal aCom As cComunArea) As String
            If IEOld(aCom) Then
                Return "basicWeek"
            End If
            Dim aValue As String = aCom.Get_ConfigValue2("CALENDARIO_FORMATO_SEMANA")
            If aValue.ToLower.Trim = "basicweek" Then
                Return "basicWeek"
            End If
            Return "agendaWeek"
        End Function

        Public Sub New(ByVal C As cCalendario)
            MiCalendario = C
        End Sub
    End Class
    ''' <summary>
    ''' Builds the header bar HTML: month and year navigation, a today link, a refresh button and
    ''' the view switches. It caches the configured view names so it can tell which switch to mark
    ''' active.
    ''' </summary>
    Public Class cControlCalendarioCabecera
        Inherits cControlesParaCalendarioBase

        Protected IEOld As Boolean = False
        Protected Svista As String = String.Empty
        Protected Dvista As String = String.Empty
        Protected MostrarVistaAnual As Boolean = False
        Public Sub New(ByVal C As cCalendario)
            MyBase.New(C)
            IEOld = MiCom.EsExplorer8
            Svista = aWeek(C.MiCom)
            Dvista = aDay(C.MiCom)
            ' Read once here so CreateControl adds the Year switch only for users who can see the
            ' year view.
            MostrarVistaAnual = MiCom.EsVisible("CALENDARIO_YEAR_VIEW")
        End Sub
        ''' <summary>
        ''' aFecha is the month being shown, actView the current fullCalendar view, and isYearView
        ''' whether the year grid is open. The result is an HTML string; on error it is the
        ''' exception message.
        ''' </summary>
        Public Function CreateControl(ByVal aFecha As Date, ByVal actView As String, ByVal isYearView As Boolean) As String
            Try
                Dim hoy As Date = cCIBFechaBase.Truncar(MiCom.BaseDatos.Now)
                Dim Meses() As String
                ' The translated month list is stripped of double quotes and split on commas, so
                ' it is indexed 0 to 11 by month minus one.
                Meses = MiCom.GetWord("¬""Enero"",""Febrero"",""Marzo"",""Abril"",""Mayo"",""Junio"",""Julio"",""Agosto"",""Septiembre"",""Octubre"",""Noviembre"",""Diciembre""", Nothing).Replace("""", "").Split(CChar(","))

                Dim divControl As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
                divControl.Attributes("class") = " PWCalendarioCabeceraBloque "
                divControl.ID = "DivCalendarioCabecera"

                Dim SpanNavegacion As HtmlGenericControl = New HtmlGenericControl("span")
                SpanNavegacion.ID = "CalendarioCabeceraNavCal"
                divControl.Controls.Add(SpanNavegacion)

                Dim divControlMenosUno As HtmlGenericControl = New HtmlGenericControl("span")
                divControlMenosUno.Attributes("class") = " PWMiniButton "
                ' Previous and next arrows reload one month back or forward in month view with no
                ' day, so the full calendar opens on the first day.
                divControlMenosUno.Attributes("onclick") = "javascript:WFCalendario_call_Shrd_CargarCalendario(" & MiCalendario.Id & "," & aFecha.AddMonths(-1).ToString("yyyyMMdd") & ",""month"",""" & """ );"
                Dim ControlMenosUno As HtmlImage
                ControlMenosUno = New HtmlImage
                ControlMenosUno.Src = cAppIco.UrlIcoXNombre("calendario_anterior.png", MiCom)
                divControlMenosUno.Controls.Add(ControlMenosUno)
                SpanNavegacion.Controls.Add(divControlMenosUno)

                Dim TextoEnmedio As HtmlGenericControl
                TextoEnmedio = New HtmlGenericControl("span")
                TextoEnmedio.ID = "CalendarioCabeceraTitulo"
                divControl.Controls.Add(TextoEnmedio)

                Dim Selectmes As HtmlSelect
                Selectmes = New HtmlSelect
                Selectmes.ID = "CalendarioCabeceraTituloMES"
                Selectmes.Attributes("class") = " form-control PWTextBoxMini "
                Dim Literal As System.Web.UI.WebControls.ListItem
                ' Lists months 1 to 12 and selects the one of aFecha. Changing it calls
                ' Carga_Fecha, which reads this select and the year input.
                For i As Integer = 0 To 11
                    Literal = New System.Web.UI.WebControls.ListItem(MiCom.GetWord(Meses(i), Nothing), (i + 1).ToString)
                    Literal.Selected = (i = aFecha.Month - 1)
                    Selectmes.Items.Add(Literal)
                Next
                Selectmes.Attributes("onchange") = "javascript:Carga_Fecha("""");"
                SpanNavegacion.Controls.Add(Selectmes)

                Dim divControlMas1 As HtmlGenericControl = New HtmlGenericControl("span")
                divControlMas1.Attributes("class") = " PWMiniButton "
                divControlMas1.Attributes("onclick") = "javascript:WFCalendario_call_Shrd_CargarCalendario(" & MiCalendario.Id & "," & aFecha.AddMonths(1).ToString("yyyyMMdd") & ",""month"",""" & """ );"
                Dim ControlMas1 As HtmlImage
                ControlMas1 = New HtmlImage
                ControlMas1.Src = cAppIco.UrlIcoXNombre("calendario_siguiente.png", MiCom)
                divControlMas1.Controls.Add(ControlMas1)
                SpanNavegacion.Controls.Add(divControlMas1)

                ' Hidden free-text year box. It is shown only when "[...]" is picked in the year
                ' list, and Carga_Fecha reads it for the year.
                Dim TBoxanios As HtmlInputText
                TBoxanios = New HtmlInputText()
                TBoxanios.ID = "CalendarioCabeceraTituloANIO"
                TBoxanios.Attributes("class") = " form-control PWTextBoxMini "
                TBoxanios.Style.Item("width") = "40px"
                TBoxanios.Attributes("maxlength") = 4
                TBoxanios.Value = aFecha.Year.ToString
                TBoxanios.Attributes("onchange") = "javascript:Carga_Fecha("""");"
                TBoxanios.Attributes("onblur") = "javascript:Carga_Fecha("""");"
                TBoxanios.Style.Item("display") = "none"
                SpanNavegacion.Controls.Add(TBoxanios)

                Dim Selectanios As HtmlSelect
                Selectanios = New HtmlSelect()
                Selectanios.ID = "CalendarioCabeceraTituloANIOS"
                Selectanios.Attributes("class") = " form-control PWTextBoxMini "

                Dim Literalanios As System.Web.UI.WebControls.ListItem
                ' Offers ten years either side of the shown year, 21 entries in all, then "[...]"
                ' with value -1 for a year outside that range. Picking a listed year copies it
                ' into the hidden box before reloading.
                For i As Integer = aFecha.Year - 10 To aFecha.Year + 10
                    Literalanios = New System.Web.UI.WebControls.ListItem(i.ToString, i.ToString)
                    Literalanios.Selected = (i = aFecha.Year)
                    Selectanios.Items.Add(Literalanios)
                Next
                Selectanios.Items.Add(New System.Web.UI.WebControls.ListItem("[...]", "-1"))
                Selectanios.Attributes("onchange") = "javascript: if (this.value==""-1"") { " & vbCrLf & _
                                                     " document.getElementById(""CalendarioCabeceraTituloANIOS"").style.display=""none""; " & vbCrLf & _
                                                     " document.getElementById(""CalendarioCabeceraTituloANIO"").style.display=""inline""; document.getElementById(""CalendarioCabeceraTituloANIO"").focus(); " & vbCrLf & _
                                                     " } else { " & vbCrLf & _
                                                     " document.getElementById(""CalendarioCabeceraTituloANIO"").value=this.value; " & vbCrLf & _
                                                     " Carga_Fecha("""");}"
                SpanNavegacion.Controls.Add(Selectanios)

                Dim SpanHoy As HtmlGenericControl = New HtmlGenericControl("span")
                SpanHoy.ID = "CalendarioCabeceraVista_Hoy"
                SpanHoy.Attributes("class") = " text-links PWLink "
                SpanHoy.Style.Item("margin-left") = "5px;"
                ' Today reloads the current database date in day view and passes today's day
                ' number, so the full calendar lands on today rather than the first of the month.
                SpanHoy.Attributes("onclick") = _
                    "javascript:WFCalendario_call_Shrd_CargarCalendario(" & MiCalendario.Id & "," & MiCom.BaseDatos.Now.ToString("yyyyMMdd") & ",""" & aDay(MiCom) & """,""" & hoy.Day & """ );"

                SpanHoy.InnerText = MiCom.GetWord("¬Hoy", Nothing)
                SpanNavegacion.Controls.Add(SpanHoy)

                Dim divControlButtons As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                divControlButtons.ID = "CalendarioCabeceraButtons"
                divControl.Controls.Add(divControlButtons)

                Dim SpanRefresh As HtmlGenericControl = New HtmlGenericControl("span")
                SpanRefresh.ID = "CalendarioCabeceraButtons_Refresh"
                SpanRefresh.Attributes("class") = " btn btn-plan navbar-btn  refreshButton "
                ' The header refresh button simply clicks the page's own refresh input, which
                ' reloads the whole URL.
                SpanRefresh.Attributes("onclick") = "$(""#WFCalendario_refresh"").click();"
                SpanRefresh.Attributes("title") = MiCom.GetWord("¬Refrescar", Nothing)
                divControlButtons.Controls.Add(SpanRefresh)

                Dim Vistas As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                Vistas.ID = "CalendarioCabeceraVistas"
                divControl.Controls.Add(Vistas)


                If MostrarVistaAnual Then
                    Dim SpanYear As HtmlGenericControl = New HtmlGenericControl("span")
                    SpanYear.ID = "CalendarioCabeceraVista_Year"
                    ' In year view only Year is marked active. The other switches check isYearView
                    ' first so they never show active at the same time.
                    SpanYear.Attributes("class") = CStr(IIf(isYearView, " text-links PWLink active ", " text-links PWLink "))
                    SpanYear.Attributes("onclick") = _
                        "YearView(true);"
                    SpanYear.InnerText = MiCom.GetWord("¬Año", Nothing)
                    Vistas.Controls.Add(SpanYear)
                End If

                Dim SpanMes As HtmlGenericControl = New HtmlGenericControl("span")
                SpanMes.ID = "CalendarioCabeceraVista_Mes"
                SpanMes.Attributes("class") = CStr(IIf(isYearView, " text-links PWLink ", IIf(actView = "month", " text-links PWLink active ", " text-links PWLink ")))
                SpanMes.Attributes("onclick") = _
                    "YearView(false); $(""#DivFullCalendar"").fullCalendar(""changeView"", ""month""); SelectedView(this); "
                SpanMes.InnerText = MiCom.GetWord("¬Mes", Nothing)
                Vistas.Controls.Add(SpanMes)

                Dim SpanSemana As HtmlGenericControl = New HtmlGenericControl("span")
                SpanSemana.ID = "CalendarioCabeceraVista_Semana"
                ' Week is also marked active when actView is empty, matching the default view
                ' chosen in Page_SaveStateComplete.
                SpanSemana.Attributes("class") = CStr(IIf(isYearView, " text-links PWLink ", IIf(actView = Svista Or IsNull(actView), " text-links PWLink active ", " text-links PWLink ")))
                SpanSemana.Attributes("onclick") = _
                    "YearView(false); $(""#DivFullCalendar"").fullCalendar(""changeView"", """ & Svista & """); SelectedView(this); "
                SpanSemana.InnerText = MiCom.GetWord("¬Semana", Nothing)
                Vistas.Controls.Add(SpanSemana)

                Dim SpanDia As HtmlGenericControl = New HtmlGenericControl("span")
                SpanDia.ID = "CalendarioCabeceraVista_Dia"
                SpanDia.Attributes("class") = CStr(IIf(isYearView, " text-links PWLink ", IIf(actView = Dvista, " text-links PWLink active ", " text-links PWLink ")))
                SpanDia.Attributes("onclick") = _
                    "YearView(false); $(""#DivFullCalendar"").fullCalendar(""changeView"", """ & Dvista & """);  SelectedView(this);   "
                SpanDia.InnerText = MiCom.GetWord("¬Día", Nothing)
                Vistas.Controls.Add(SpanDia)

                ' Renders the built control tree to an HTML string for the Ajax result.
                Return Control2HTML(divControl)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Builds the year view as twelve mini month grids in a responsive row: one per row on
    ''' extra-small screens, up to four per row on large ones.
    ''' </summary>
    Public Class cControlCalendarioAnual
        Inherits cControlesParaCalendarioBase
        Protected IEOld As Boolean = False
        Protected MisControlesCalendario(12) As cControlCalendarioMini
        Public Sub New(ByVal C As cCalendario)
            MyBase.New(C)
            IEOld = MiCom.EsExplorer8
        End Sub
        Public Function CreateControl(ByVal aFecha As Date) As String
            Dim elAño As Integer = aFecha.Year
            Dim HTML As New System.Text.StringBuilder("<div class="" PWCalendarYearView container-fluid "" >")
            HTML.Append("<div class=""row"">")
            For i As Integer = 0 To 11
                HTML.Append("<div class="" month col-xs-12 col-sm-6 col-md-4 col-lg-3 "">")
                MisControlesCalendario(i) = New cControlCalendarioMini(MiCalendario)
                MisControlesCalendario(i).Nombre_Mes_Visible = True
                ' Only January shows the leading days of the previous month and only December the
                ' trailing days of the next. Inner months hide other-month days so neighbouring
                ' grids do not repeat them.
                MisControlesCalendario(i).Ver_Primera_Semana_Completa = IIf(i = 0, True, False)
                MisControlesCalendario(i).Ver_Ultima_Semana_Completa = IIf(i = 11, True, False)
                ' YearView adds a CSS class and makes each table id carry a month number, so the
                ' twelve grids do not share one id.
                MisControlesCalendario(i).YearView = True
                HTML.Append("<span class=""PWYearView_month"">" & MisControlesCalendario(i).CreateControl(New Date(elAño, i + 1, 1)) & "</span>")
                HTML.Append("</div>")
            Next
            HTML.Append("</div></div>")
            Return HTML.ToString
        End Function
    End Class
    ''' <summary>
    ''' Builds one month as a Monday-first grid with a week-selector column. It marks days of other
    ''' months, today and days with activity, and wires clicks to SelectDiaCalendarioMini. The Ver_
    ''' flags decide whether leading and trailing days from other months are shown.
    ''' </summary>
    Public Class cControlCalendarioMini
        Inherits cControlesParaCalendarioBase
        Protected IEOld As Boolean = False
        Protected Svista As String = String.Empty
        Protected Dvista As String = String.Empty
        Public Nombre_Mes_Visible As Boolean = False
        Public Seleccionado As Boolean = False
        Public Ver_Primera_Semana_Completa As Boolean = True
        Public Ver_Ultima_Semana_Completa As Boolean = True
        Public YearView As Boolean = False


        Public Sub New(ByVal C As cCalendario)
            MyBase.New(C)
            IEOld = MiCom.EsExplorer8
            Svista = aWeek(C.MiCom)
            Dvista = aDay(C.MiCom)

        End Sub
        ''' <summary>
        ''' Returns the grid HTML for the month of aFecha, or the exception message on error.
        ''' </summary>
        Public Function CreateControl(ByVal aFecha As Date) As String
            Dim F, primerDia, ultimoDia, aOtroMes As Date
            Dim primerDiaVista, ultimoDiaVista As Date
            Dim DiasSemana() As String
            Dim NombresDias() As String
            Dim Meses() As String
            Dim aindex As Integer
            Dim TD As HtmlGenericControl
            Dim Tabla As HtmlGenericControl
            Dim Cuerpo As HtmlGenericControl
            Dim TR As HtmlGenericControl
            Dim SpanDiasSeamana As HtmlGenericControl
            Dim hoy As Date
            Dim Empezado As Boolean
            Dim Inicio As Boolean
            Dim Fin As Boolean
            Dim DayOfMonth As Boolean
            Dim ConActividades As Boolean
            Dim DivMarco As HtmlGenericControl
            Dim tooltipString As String
            Dim DivControl As HtmlGenericControl

            Try


                hoy = cCIBFechaBase.Truncar(MiCom.BaseDatos.Now)
                primerDia = New Date(aFecha.Year, aFecha.Month, 1)
                aOtroMes = aFecha.AddMonths(1)
                ' The last day of the month is the first of the next month minus one day. Deriving
                ' it from AddMonths keeps month lengths and year ends right.
                ultimoDia = New Date(aOtroMes.Year, aOtroMes.Month, 1)
                ultimoDia = ultimoDia.AddDays(-1)
                ' Moves back to the Monday on or before the first. A month starting on a Wednesday
                ' (DayOfWeek 3) shifts by 1-3 = -2 days; a month starting on a Sunday shifts by
                ' -6.
                primerDiaVista = primerDia.AddDays(IIf(primerDia.DayOfWeek = DayOfWeek.Sunday, -6, 1 - CInt(primerDia.DayOfWeek)))
                ' Moves forward to the Sunday on or after the last day. A Thursday end (4) adds
                ' 7-4 = 3 days; a Sunday end adds nothing. The grid therefore always spans whole
                ' weeks.
                ultimoDiaVista = ultimoDia.AddDays(IIf(ultimoDia.DayOfWeek = DayOfWeek.Sunday, 0, 7 - CInt(ultimoDia.DayOfWeek)))
                F = primerDiaVista
                ' Short and long weekday names start with Sunday at index 0, matching DayOfWeek
                ' numbering; the header loop relies on this.
                DiasSemana = MiCom.GetWord("¬""Do"",""Lu"",""Ma"",""Mi"",""Ju"",""Vi"",""Sá""", Nothing).Replace("""", "").Split(",")
                NombresDias = MiCom.GetWord("¬""Domingo"",""Lunes"",""Martes"",""Miércoles"",""Jueves"",""Viernes"",""Sábado""", Nothing).Replace("""", "").Split(CChar(","))


                Meses = MiCom.GetWord("¬""Enero"",""Febrero"",""Marzo"",""Abril"",""Mayo"",""Junio"",""Julio"",""Agosto"",""Septiembre"",""Octubre"",""Noviembre"",""Diciembre""", Nothing).Replace("""", "").Split(",")

                DivControl = New HtmlGenericControl("div")
                DivControl.Attributes("class") = IIf(Me.YearView, " PWCalendarioMiniBloque YearView ", " PWCalendarioMiniBloque ")
                DivControl.ID = "ControlCalendarioMini"

                Tabla = New HtmlGenericControl("table")
                Tabla.ID = "cMiniMes" & CType(IIf(Me.YearView, F.Month.ToString, String.Empty), String)
                DivControl.Controls.Add(Tabla)

                Dim CabeceraThead As HtmlGenericControl = New HtmlGenericControl("thead")
                Dim CabeceraThead_TR As HtmlGenericControl = New HtmlGenericControl("tr")
                Dim CabeceraThead_TH As HtmlGenericControl = New HtmlGenericControl("th")
                ' With the month name visible, an extra thead row spans the week column plus seven
                ' day columns.
                If Me.Nombre_Mes_Visible Then
                    Tabla.Controls.Add(CabeceraThead)
                    CabeceraThead.Controls.Add(CabeceraThead_TR)
                    CabeceraThead_TH.Attributes("colspan") = "" & 8
                    CabeceraThead_TH.Attributes("class") = " PWCalendarioMiniNombreMes "
                    CabeceraThead_TR.Controls.Add(CabeceraThead_TH)
                    CabeceraThead_TH.InnerText = Meses(aFecha.Month - 1) & "  " & aFecha.Year.ToString
                End If

                CabeceraThead = New HtmlGenericControl("thead")
                Tabla.Controls.Add(CabeceraThead)
                CabeceraThead_TR = New HtmlGenericControl("tr")
                CabeceraThead.Controls.Add(CabeceraThead_TR)
                CabeceraThead_TH = New HtmlGenericControl("th")
                CabeceraThead_TR.Controls.Add(CabeceraThead_TH)

                ' iSPAN runs 1 to 7 and iSPAN Mod 7 gives 1 to 6 and then 0, so the columns read
                ' Monday to Sunday. Values 6 and 7, Saturday and Sunday, get the holiday class.
                For iSPAN As Integer = 1 To 7
                    CabeceraThead_TH = New HtmlGenericControl("th")
                    CabeceraThead.Controls.Add(CabeceraThead_TH)
                    CabeceraThead_TH.Attributes("class") = IIf(iSPAN > 5 Or iSPAN = 0, " PWCalendarioMiniDiaSemanaFestivo ", " PWCalendarioMiniDiaSemana ")
                    SpanDiasSeamana = New HtmlGenericControl("span")
                    SpanDiasSeamana.Attributes("title") = NombresDias(iSPAN Mod 7)
                    SpanDiasSeamana.InnerText = DiasSemana(iSPAN Mod 7)
                    CabeceraThead_TH.Controls.Add(SpanDiasSeamana)
                    CabeceraThead_TR.Controls.Add(CabeceraThead_TH)
                Next

                Cuerpo = New HtmlGenericControl("tbody")
                Tabla.Controls.Add(Cuerpo)
                ' This first row stays empty because the grid starts on a Monday, which opens a
                ' new row straight away. Visible week rows are therefore numbered from cMiniWEEK2.
                aindex = 1
                TR = New HtmlGenericControl("tr")
                TR.ID = "cMiniWEEK" & aindex.ToString
                TR.Attributes("class") = " PWCalendarioMiniSemana "
                ' Empezado stays true through the first week and turns false once the walk reaches
                ' the first Sunday. Before that, other-month days count as leading days; after it,
                ' as trailing days.
                Empezado = True
                Do While F <= ultimoDiaVista
                    Dim oColor As _Apunte.cCalendario.cColor

                    oColor = Nothing
                    tooltipString = ""
                    ConActividades = False

                    ' Only days between the first and the last of the month count as month days.
                    ' For the Wednesday-start example, the Monday and Tuesday in front are leading
                    ' days from the previous month.
                    DayOfMonth = IIf(F >= primerDia And F <= ultimoDia, True, False)
                    Inicio = Empezado And Not (DayOfMonth)
                    Fin = Not Empezado And Not (DayOfMonth)
                    ' Days present in the calendar's Dias table bring a colour and a translated
                    ' tooltip and count as having activity. That lets a visible other-month day be
                    ' styled like a month day.
                    If MiCalendario.Dias.Keys.Contains(F) Then
                        With MiCalendario.Dias.Item(F)
                            oColor = .Color
                            tooltipString = MiCom.GetWord(.Tooltip, Nothing)
                            ConActividades = True
                        End With
                    End If
                    ' Each Monday closes the previous row if it holds cells and opens a new one.
                    ' Its first cell selects the week in week view.
                    If F.DayOfWeek = DayOfWeek.Monday Then
                        If TR.Controls.Count > 0 Then Cuerpo.Controls.Add(TR)
                        aindex += 1
                        TR = New HtmlGenericControl("tr")
                        TR.ID = "cMiniWEEK" & aindex.ToString
                        TR.Attributes("class") = " PWCalendarioMiniSemana "
                        'Añadimos el botón de '+/-' una semana.
                        Dim ElTD As New HtmlGenericControl("td")
                        Dim Aux_Fecha As Date
                        ' The week selector opens the week at its Monday when that Monday is in
                        ' the month, otherwise at the first of the month, so the full calendar
                        ' stays on the month being shown.
                        Aux_Fecha = IIf(DayOfMonth, F, primerDia)
                        ElTD.Attributes("onclick") = "javascript:SelectDiaCalendarioMini(" & Aux_Fecha.Year.ToString & "," & Aux_Fecha.Month.ToString & "," & Aux_Fecha.Day.ToString & ",""" & Svista & """);"
                        ElTD.Style.Item("cursor") = "pointer"
                        TR.Controls.Add(ElTD)
                        Dim imagenSemana As New HtmlImage()
                        imagenSemana.Src = cAppIco.UrlIcoXNombre("calendario_selectorsemana.png", MiCom)
                        ElTD.Controls.Add(imagenSemana)
                    End If
                    TD = New HtmlGenericControl("td")
                    DivMarco = New HtmlGenericControl("div")
                    TD.Controls.Add(DivMarco)
                    TD.ID = "cMiniDAY" & F.ToString("yyyyMMdd")
                    TD.Attributes("class") = " PWCalendarioMiniDiaMarco "
                    If Not IsNull(tooltipString) Then TD.Attributes("title") = tooltipString
                    ' Clicking a day opens it in the configured day view.
                    TD.Attributes("onclick") = "javascript:SelectDiaCalendarioMini(" & F.Year.ToString & "," & F.Month.ToString & "," & F.Day.ToString & ",""" & Dvista & """);"
                    ' Month days get weekday or weekend styling. Other-month days are shown only
                    ' when they fall in a first or last week the Ver_ flags allow; otherwise they
                    ' are hidden.
                    If DayOfMonth Then
                        DiaDelMes(F, TD, DivMarco)
                    ElseIf ((Inicio And Ver_Primera_Semana_Completa) Or (Fin And Ver_Ultima_Semana_Completa)) Then
                        If ConActividades Then
                            ' Día de otro mes con actividades
                            DiaNoDelMes_visible_ConActividades(F, TD, DivMarco)
                        Else
                            ' Día de otro mes sin actividades
                            DiaNoDelMes_visible(F, TD, DivMarco)
                        End If
                    Else
                        ' Días de otro mes no visibles
                        DiaNoDelMes_NoVisible(F, TD, DivMarco)
                    End If

                    ' Today's day gets an extra class on top of whatever styling was chosen above.
                    If hoy = F Then DivMarco.Attributes("class") &= "  PWCalendarioMiniDiaHoy "

                    ' The day number is written for every cell, but cells hidden by
                    ' DiaNoDelMes_NoVisible keep display none, so they still show nothing.
                    DivMarco.InnerText = F.Day.ToString

                    ' Colours from the day's entry in Dias override the CSS classes, each one only
                    ' when it is set.
                    If Not oColor Is Nothing AndAlso Not oColor.isNull Then
                        If Not IsNull(oColor.RGBFondo) Then DivMarco.Style.Item("background") = oColor.RGBFondo
                        If Not IsNull(oColor.RGBTexto) Then DivMarco.Style.Item("color") = oColor.RGBTexto
                        If Not IsNull(oColor.RGBBorde) Then DivMarco.Style.Item("border-color") = oColor.RGBBorde
                    End If
                    TR.Controls.Add(TD)
                    ' The Empezado check runs after advancing, so the first Sunday is itself
                    ' treated as past the start. It is always a month day, so its styling does not
                    ' change.
                    F = F.AddDays(1)
                    If F.DayOfWeek = DayOfWeek.Sunday Then Empezado = False
                Loop
                ' The last row is added after the loop because only a following Monday would
                ' otherwise close it.
                Cuerpo.Controls.Add(TR)
                Return Control2HTML(DivControl)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
        ''' <summary>
        ''' Other-month day shown plainly, with only the other-month class on its inner div.
        ''' </summary>
        Protected Sub DiaNoDelMes_visible(ByVal F As Date, ByVal TD As HtmlGenericControl, ByVal TDDiv As HtmlGenericControl)
            TDDiv.Attributes("class") = " PWCalendarioMiniDiaOtroMes "
        End Sub
        ''' <summary>
        ''' Other-month day with activity, styled exactly like a day of the month so its colour and
        ''' tooltip stand out.
        ''' </summary>
        Protected Sub DiaNoDelMes_visible_ConActividades(ByVal F As Date, ByVal TD As HtmlGenericControl, ByVal TDDiv As HtmlGenericControl)
            DiaDelMes(F, TD, TDDiv)
        End Sub
        ''' <summary>
        ''' Hidden other-month day. It loses its click handler and tooltip so an invisible cell does
        ''' not react.
        ''' </summary>
        Protected Sub DiaNoDelMes_NoVisible(ByVal F As Date, ByVal TD As HtmlGenericControl, ByVal TDDiv As HtmlGenericControl)
            TDDiv.InnerText = String.Empty
            TDDiv.Style.Item("display") = "none"
            TD.Attributes.Remove("onclick")
            TD.Attributes.Remove("title")
        End Sub
        ''' <summary>
        ''' Saturday and Sunday get the weekend class and the other days the normal class. Both keep
        ''' the base day class.
        ''' </summary>
        Protected Sub DiaDelMes(ByVal F As Date, ByVal TD As HtmlGenericControl, ByVal TDDiv As HtmlGenericControl)
            If F.DayOfWeek = DayOfWeek.Saturday Or F.DayOfWeek = DayOfWeek.Sunday Then
                TDDiv.Attributes("class") = " PWCalendarioMiniDia PWCalendarioMiniDiaFinSemana "
            Else
                TDDiv.Attributes("class") = " PWCalendarioMiniDia PWCalendarioMiniDiaNormal "
            End If
        End Sub


    End Class
    ''' <summary>
    ''' Produces the jQuery script that rebuilds fullCalendar in a given div for one month. It fills
    ''' the templates below with dates, translated names, selection behaviour and the list of
    ''' events. The client runs the result with eval.
    ''' </summary>
    Class cControlFullCalendar
        Inherits cControlesParaCalendarioBase
        Protected IEOld As Boolean = False
        ' The key of the events' actions, a random number drawn when the application starts.
        Public Shared ReadOnly RANDOMNUMBER As String = Guid.NewGuid.ToString("N")
        ''' <summary>
        ''' Page template. It destroys any earlier instance first so repeated loads do not stack. It
        ''' uses Monday as first day to match the mini grid and leaves the built-in header empty
        ''' because the page supplies its own header bar.
        ''' </summary>
        Public Const JQueryFullCalendar As String = "$(document).ready(function() {" & vbCrLf & _
                                                    "                                                           " & vbCrLf & _
                                                    vbTab & "var date = new Date([SUSTITUIR_YEAR],[SUSTITUIR_MONTH],[SUSTITUIR_DAY]); " & vbCrLf & _
                                                    vbTab & "var d = [SUSTITUIR_DAY];                                " & vbCrLf & _
                                                    vbTab & "var m = [SUSTITUIR_MONTH];                              " & vbCrLf & _
                                                    vbTab & "var y = [SUSTITUIR_YEAR];                               " & vbCrLf & _
                                                    "                                                           " & vbCrLf & _
                                                    vbTab & "$('#[SUSTITUIR_DIVCONTROL]').fullCalendar('destroy'); var calendar = $('#[SUSTITUIR_DIVCONTROL]').fullCalendar({ " & vbCrLf & _
                                                    vbTab & vbTab & "    defaultDate: date,                              " & vbCrLf & _
                                                    "           [SUSTITUIR_DAYSELECTED]                         " & vbCrLf & _
                                                    "           firstDay:1,                                     " & vbCrLf & _
                                                    "           weekMode:'liquid',                              " & vbCrLf & _
                                                    "           defaultView:'[SUSTITUIR_VISTAXDEFECTO]',        " & vbCrLf & _
                                                    "           monthNames:[[SUSTITUIR_MONTHNAMES]],            " & vbCrLf & _
                                                    "           monthNamesShort:[[SUSTITUIR_MONTHNAMESSHORT]],  " & vbCrLf & _
                                                    "           dayNames:[[SUSTITUIR_DAYNAMES]],                " & vbCrLf & _
                                                    "           dayNamesShort:[[SUSTITUIR_DAYNAMESSHORT]],      " & vbCrLf & _
                                                    vbTab & vbTab & "    header: {                                       " & vbCrLf & _
                                                    "                   right:'',                               " & vbCrLf & _
                                                    "                   center:'',                              " & vbCrLf & _
                                                    "                   left:''                                 " & vbCrLf & _
                                                    vbTab & vbTab & vbTab & "        },                                      " & vbCrLf & _
                                                    vbTab & vbTab & vbTab & "selectable: [SUSTITUIR_SELECTABLE],             " & vbCrLf & _
                                                    "           select: [SUSTITUIR_SELECT],                     " & vbCrLf & _
                                                    vbTab & vbTab & vbTab & "selectHelper: true,                             " & vbCrLf & _
                                                    vbTab & vbTab & vbTab & "editable: false,                                " & vbCrLf & _
                                                    "           allDayText: '[SUSTITUIR_LITERAL_ALLDAYTEXT]',   " & vbCrLf & _
                                                    "           axisFormat:'H:mm',                              " & vbCrLf & _
                                                    "           timeFormat:'H:mm', displayEventEnd:true," & vbCrLf & _
                                                    "           columnFormat:{ month :'ddd',week :'ddd M/D', day: 'dddd M/D' }, " & vbCrLf & _
                                                    "           titleFormat:'MMMM YYYY',                        " & vbCrLf & _
                                                    "           buttonText: {                                   " & vbCrLf & _
                                                    "                               prev:     '&lsaquo;',       " & vbCrLf & _
                                                    "                               next:     '&rsaquo;',       " & vbCrLf & _
                                                    "                               prevYear: '&laquo;',        " & vbCrLf & _
                                                    "                               nextYear: '&raquo;',        " & vbCrLf & _
                                                    "                               today:    '[SUSTITUIR_LITERAL_HOY]', " & vbCrLf & _
                                                    "                               month:    '[SUSTITUIR_LITERAL_MES]'," & vbCrLf & _
                                                    "                               week:     '[SUSTITUIR_LITERAL_SEMANA]'," & vbCrLf & _
                                                    "                               day:      '[SUSTITUIR_LITERAL_DIA]'" & vbCrLf & _
                                                    "                        },                                 " & vbCrLf & _
                                                    vbTab & vbTab & vbTab & "events: [ [SUSTITUIR_X_LISTA_DE_EVENTOS] ],     " & vbCrLf & _
                                                    "           dayClick: [SUSTITUIR_DAYCLICK],                 " & vbCrLf & _
                                                    "           eventClick: [SUSTITUIR_EVENTCLICK],             " & vbCrLf & _
                                                    "           eventRender: [SUSTITUIR_EVENTRENDER],           " & vbCrLf & _
                                                    "           dayRender: [SUSTITUIR_DAYRENDER]                " & vbCrLf & _
                                                    vbTab & vbTab & "});                                                 " & vbCrLf & _
                                                    vbTab & "});                                                     " & vbCrLf
        ''' <summary>
        ''' Single-point event template. The colour placeholders each add their own trailing comma
        ''' when filled, so leaving one empty still yields a valid object literal.
        ''' </summary>
        Public Const JQueryFullCalendarEvent As String = "{ title: '[SUSTITUIR_TITLE]', " & vbCrLf & _
                                                         "  start: new Date([SUSTITUIR_YEAR],[SUSTITUIR_MONTH],[SUSTITUIR_DAY],[SUSTITUIR_HOUR],[SUSTITUIR_MINUTE]), " & vbCrLf & _
                                                         "  allDay:[SUSTITUIR_ALLDAY], " & vbCrLf & _
                                                         "  [SUSTITUIR_BACKGROUNDCOLOR][SUSTITUIR_BORDERCOLOR][SUSTITUIR_TEXTCOLOR][SUSTITUIR_CLASSNAME]" & vbCrLf & _
                                                         "  action:'[SUSTITUIR_ACTION]', " & vbCrLf & _
                                                         "  tooltip:'[SUSTITUIR_TOOLTIP]', " & vbCrLf & _
                                                         "  description:'[SUSTITUIR_DESCRIPTION]' " & vbCrLf & _
                                                         "}"

        ''' <summary>
        ''' Event with an end time, used for long events or when duration must count. The end fields
        ''' use the same zero-based month as the start.
        ''' </summary>
        Public Const JQueryFullCalendarLongEvent As String = "{ title: '[SUSTITUIR_TITLE]',  " & _
                                                             " start: new Date([SUSTITUIR_YEAR],[SUSTITUIR_MONTH],[SUSTITUIR_DAY],[SUSTITUIR_HOUR],[SUSTITUIR_MINUTE]),  " & _
                                                             " end: new Date([SUSTITUIR_YEARFIN],[SUSTITUIR_MONTHFIN],[SUSTITUIR_DAYFIN],[SUSTITUIR_HOURFIN],[SUSTITUIR_MINUTEFIN]),  " & _
                                                             " allDay:[SUSTITUIR_ALLDAY], " & vbCrLf & _
                                                             "  [SUSTITUIR_BACKGROUNDCOLOR][SUSTITUIR_BORDERCOLOR][SUSTITUIR_TEXTCOLOR][SUSTITUIR_CLASSNAME]" & vbCrLf & _
                                                             "  action:'[SUSTITUIR_ACTION]', " & vbCrLf & _
                                                             "  tooltip:'[SUSTITUIR_TOOLTIP]', " & vbCrLf & _
                                                             "  description:'[SUSTITUIR_DESCRIPTION]' " & vbCrLf & _
                                                             "}"
        ''' <summary>
        ''' Event clicks do not navigate on the client. They copy the encrypted action into the
        ''' hidden field and post back through PWCalendario_ClickOnEvent.
        ''' </summary>
        Public Const jqueryFullCalendarEventclick = " function(calEvent, jsEvent, view) { " & vbCrLf & _
                                                     "   document.getElementById('HiddenFielEvento').value = calEvent.action;" & vbCrLf & _
                                                     "   document.getElementById('PWCalendario_ClickOnEvent').click();" & vbCrLf & _
                                                     "}"
        ''' <summary>
        ''' A selection ending at a date without time has an exclusive end, so one day is taken off.
        ''' Clicking one day in month view gives start and end on the same date and a 0-minute span,
        ''' which is ignored. Dragging two days gives 1440 minutes, which opens the type selector in
        ''' the modal layer.
        ''' </summary>
        Public Const jqueryFullCalendarSelect = " function(start, end, jsEvent, view) { if (!end.hasTime()) end = moment(end).subtract(1,'days'); " & vbCrLf & _
                                                "       if (moment(end).diff(start,'minutes') <=30 ) return;" & vbCrLf & _
                                                "       document.getElementById('HiddenFieSelectFini').value=moment(start).format('YYYYMMDDHHmm');" & _
                                                "        document.getElementById('HiddenFieSelectFfin').value=moment(end).format('YYYYMMDDHHmm');" & _
                                                "        document.getElementById('DivSelectorDeAltas').style.display='block'; " & _
                                                "        var CapaOpaca_ = document.getElementById('DivCapaOpaca');" & _
                                                "        var CapaModal_ = document.getElementById('DivCapaModal');" & _
                                                "        var SelectorDeAltas_ = document.getElementById('DivSelectorDeAltas');" & _
                                                "        var Aux = SelectorDeAltas_.innerHTML;" & _
                                                "        SelectorDeAltas_.innerHTML='';" & _
                                                "        CapaModal_.innerHTML=Aux;" & _
                                                "        CapaOpaca_.style.display='block'; CapaOpaca_.style.width='100%'; CapaOpaca_.style.height='100%'; " & _
                                                "        CapaModal_.style.display='block'; if (!CapaModal_.style.width) { CapaModal_.style.width=CapaModal_.offsetWidth+'px'; CapaModal_.style.height=CapaModal_.offsetHeight+'px'; }" & _
                                                "        AjustarCapas();" & _
                                                "    }"
        ''' <summary>
        ''' Same range handling, but with one addable type it skips the selector and posts back at
        ''' once. PWCalendario_Select_Click then fills in the single type.
        ''' </summary>
        Public Const jqueryFullCalendarSelectSinSeleccion = " function(start, end, jsEvent, view) { if (!end.hasTime()) end = moment(end).subtract(1,'days'); " & vbCrLf & _
                                                "       if (moment(end).diff(start,'minutes') <=30 ) return;" & vbCrLf & _
                                                "       document.getElementById('HiddenFieSelectFini').value=moment(start).format('YYYYMMDDHHmm');" & _
                                                "        document.getElementById('HiddenFieSelectFfin').value=moment(end).format('YYYYMMDDHHmm');" & _
                                                "        document.getElementById('PWCalendario_Select').click();" & _
                                                "    }"
        Public Const fSeleccionarTipoElementoAlta As String = " function SeleccionarTipoElementoAlta(item) { " & _
                                                " var Tipo = item.id.replace('AniadirTipo',''); " & _
                                                " document.getElementById('HiddenFieSelectTipo').value=Tipo; " & _
                                                " var checkFiltro = document.getElementById('WFCalendario_Filtro_Check'+Tipo);" & _
                                                " if (checkFiltro) { checkFiltro.checked=true; }" & _
                                                " document.getElementById('PWCalendario_Select').click(); " & _
                                                " } "
        Public Const fCancelarSeleccionTipoElementoAlta As String = " function CancelarSeleccionTipoElementoAlta() {" & _
                                                "        document.getElementById('HiddenFieSelectTipo').value='';" & _
                                                "        document.getElementById('HiddenFieSelectFini').value='';" & _
                                                "        document.getElementById('HiddenFieSelectFfin').value='';" & _
                                                "        var CapaOpaca_ = document.getElementById('DivCapaOpaca');" & _
                                                "        var CapaModal_ = document.getElementById('DivCapaModal');" & _
                                                "        var SelectorDeAltas_ = document.getElementById('DivSelectorDeAltas');" & _
                                                "        var Aux = CapaModal_.innerHTML;" & _
                                                "        CapaModal_.innerHTML='';" & _
                                                "        SelectorDeAltas_.style.display='none'; SelectorDeAltas_.innerHTML=Aux;" & _
                                                "        CapaOpaca_.style.display='none'; CapaOpaca_.style.width='0'; CapaOpaca_.style.height='0'; " & _
                                                "        CapaModal_.style.display='none';" & _
                                                "        AjustarCapas(); } "
        ''' <summary>
        ''' A click in month or week view switches to the configured day view. A date in the shown
        ''' month moves the full calendar there; a date in another month is reloaded through
        ''' SelectDiaCalendarioMini, and the header switch is then marked.
        ''' </summary>
        Public Const jqueryFullCalendarDayclick = " function(date, jsEvent, view) { date = new Date(date.year(), date.month(), date.date()); " & vbCrLf & _
                                                  " var newview = view.name; " & vbCrLf & _
                                                  " var newviewC = 'CalendarioCabeceraVista_Mes'; " & vbCrLf & _
                                                  " var cambiarVista = false; " & vbCrLf & _
                                                  " if (newview=='month') { newview = '[SUSTITUIR_DVISTA]'; newviewC='CalendarioCabeceraVista_Dia'; cambiarVista=true;} " & vbCrLf & _
                                                  " else if(newview=='[SUSTITUIR_SVISTA]' ){ newview = '[SUSTITUIR_DVISTA]'; newviewC='CalendarioCabeceraVista_Dia'; cambiarVista=true;} " & vbCrLf & _
                                                  " else { newviewC='CalendarioCabeceraVista_Dia';} " & vbCrLf & _
                                                  " if (date.getMonth()==fullcalendar_getMonth()) {" & vbCrLf & _
                                                  "   $('#[SUSTITUIR_DIVCONTROL]').fullCalendar('gotoDate',date); }" & vbCrLf & _
                                                  " else { SelectDiaCalendarioMini(date.getFullYear(),date.getMonth()+1,date.getDate(), newview);  }" & vbCrLf & _
                                                  " if (cambiarVista) { " & vbCrLf & _
                                                  "           $('#[SUSTITUIR_DIVCONTROL]').fullCalendar('changeView', newview); " & vbCrLf & _
                                                  "           SelectedView(document.getElementById(newviewC)); }" & vbCrLf & _
                                                  "} "
        ''' <summary>
        ''' Restores apostrophes that were turned into [COMMILLA] on the server, sets the tooltip on
        ''' the event content and appends the description HTML after the title.
        ''' </summary>
        Public Const jqueryFullCalendarEventRender = " function(event, element) { " & vbCrLf & _
                                                    "   var DesAux=(event.description||'').replace(/\[COMMILLA]/g, '\''); " & vbCrLf & _
                                                    "   var TTAux=event.tooltip; " & vbCrLf & _
                                                    "   if (TTAux !='') { element.find('.fc-content').attr('title', TTAux ); }" & vbCrLf & _
                                                    "   element.find('.fc-title').append(DesAux); " & vbCrLf & _
                                                    "}"

        ''' <summary>
        ''' The day renderer only tests whether a cell is the current day; its body has no effect.
        ''' </summary>
        Public Const jqueryFullcalendarDayRender = " function(date, element, view) { " & vbCrLf & _
                                                   " if (date.month()==fullcalendar_getMonth() && date.date()==fullcalendar_getDate()) {" & vbCrLf & _
                                                   " /*element.attr('style','background-color:red'); */" & vbCrLf & _
                                                   " }}"

        Protected Svista As String = String.Empty
        Protected Dvista As String = String.Empty

        Public Sub New(ByVal C As cCalendario)
            MyBase.New(C)
            IEOld = MiCom.EsExplorer8
            Svista = aWeek(C.MiCom)
            Dvista = aDay(C.MiCom)
        End Sub
        ''' <summary>
        ''' aFecha picks the month, Nombrecontrol the target div, vista the initial view (empty
        ''' means month) and actDate an optional day number. The result is script text; on error it
        ''' is an alert call carrying the message.
        ''' </summary>
        Public Function CreateControl(ByVal aFecha As Date, ByVal Nombrecontrol As String, ByVal vista As String, ByVal actDate As String) As String
            Dim retorno As String
            Dim F As Date
            Dim inicioMes As Date
            Dim F_Fin As Date
            Dim primerDia As Date
            Dim ultimoDia As Date
            Dim aOtroMes As Date
            Dim Nombres As String

            Try
                If IsNull(vista) Then vista = "month"
                Dim DiaSeleccionado As Integer
                ' A numeric actDate becomes a second defaultDate entry after the first. In a
                ' JavaScript object literal the later key wins, so that day is shown. The day is
                ' capped to the month length: 31 in a 30-day month becomes 30.
                If IsNull(actDate) OrElse Not Integer.TryParse(actDate.Trim, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, DiaSeleccionado) Then
                    actDate = String.Empty
                Else
                    actDate = " defaultDate: moment(date).date(" + Math.Min(DiaSeleccionado, Date.DaysInMonth(aFecha.Year, aFecha.Month)).ToString(System.Globalization.CultureInfo.InvariantCulture) + "),"
                End If
                retorno = JQueryFullCalendar.Replace("[SUSTITUIR_DIVCONTROL]", Nombrecontrol)

                retorno = retorno.Replace("[SUSTITUIR_EVENTCLICK]", jqueryFullCalendarEventclick)
                retorno = retorno.Replace("[SUSTITUIR_EVENTRENDER]", jqueryFullCalendarEventRender)
                ' The day click handler has its own div placeholder, so it is filled before being
                ' inserted into the page template.
                retorno = retorno.Replace("[SUSTITUIR_DAYCLICK]", jqueryFullCalendarDayclick.Replace("[SUSTITUIR_DIVCONTROL]", Nombrecontrol))
                retorno = retorno.Replace("[SUSTITUIR_DAYRENDER]", jqueryFullcalendarDayRender)
                ' The view name is JavaScript-encoded because it comes from the client.
                retorno = retorno.Replace("[SUSTITUIR_VISTAXDEFECTO]", HttpUtility.JavaScriptStringEncode(vista))

                retorno = retorno.Replace("[SUSTITUIR_YEAR]", aFecha.Year.ToString)
                ' JavaScript Date months count from zero, so March is written as 2.
                retorno = retorno.Replace("[SUSTITUIR_MONTH]", (aFecha.Month - 1).ToString)
                retorno = retorno.Replace("[SUSTITUIR_DAY]", aFecha.Day.ToString)
                retorno = retorno.Replace("[SUSTITUIR_DAYSELECTED]", actDate)


                ' Turns the translated list into JavaScript array items. Apostrophes are parked
                ' under a placeholder, double quotes become single quotes, and the parked
                ' apostrophes come back escaped. "Enero","Febrero" becomes 'Enero','Febrero'.
                Nombres = MiCom.GetWord("¬""Enero"",""Febrero"",""Marzo"",""Abril"",""Mayo"",""Junio"",""Julio"",""Agosto"",""Septiembre"",""Octubre"",""Noviembre"",""Diciembre""", Nothing).Replace("'", "&Apostrofe&").Replace("""", "'").Replace("&Apostrofe&", "\'")
                retorno = retorno.Replace("[SUSTITUIR_MONTHNAMES]", Nombres)
                Nombres = MiCom.GetWord("¬""Ene"",""Feb"",""Mar"",""Abr"",""May"",""Jun"",""Jul"",""Ago"",""Sep"",""Oct"",""Nov"",""Dic""", Nothing).Replace("'", "&Apostrofe&").Replace("""", "'").Replace("&Apostrofe&", "\'")
                retorno = retorno.Replace("[SUSTITUIR_MONTHNAMESSHORT]", Nombres)
                Nombres = MiCom.GetWord("¬""Domingo"",""Lunes"",""Martes"",""Miércoles"",""Jueves"",""Viernes"",""Sábado""", Nothing).Replace("'", "&Apostrofe&").Replace("""", "'").Replace("&Apostrofe&", "\'")
                retorno = retorno.Replace("[SUSTITUIR_DAYNAMES]", Nombres)
                Nombres = MiCom.GetWord("¬""Dom"",""Lun"",""Mar"",""Mié"",""Jue"",""Vie"",""Sáb""", Nothing).Replace("'", "&Apostrofe&").Replace("""", "'").Replace("&Apostrofe&", "\'")
                retorno = retorno.Replace("[SUSTITUIR_DAYNAMESSHORT]", Nombres)

                ' Button texts are JavaScript-encoded because they go inside quoted strings in the
                ' template.
                retorno = retorno.Replace("[SUSTITUIR_LITERAL_HOY]", HttpUtility.JavaScriptStringEncode(MiCom.GetWord("¬Hoy", Nothing)))
                retorno = retorno.Replace("[SUSTITUIR_LITERAL_MES]", HttpUtility.JavaScriptStringEncode(MiCom.GetWord("¬Mes", Nothing)))
                retorno = retorno.Replace("[SUSTITUIR_LITERAL_SEMANA]", HttpUtility.JavaScriptStringEncode(MiCom.GetWord("¬Semana", Nothing)))
                retorno = retorno.Replace("[SUSTITUIR_LITERAL_DIA]", HttpUtility.JavaScriptStringEncode(MiCom.GetWord("¬Día", Nothing)))
                retorno = retorno.Replace("[SUSTITUIR_LITERAL_ALLDAYTEXT]", HttpUtility.JavaScriptStringEncode(MiCom.GetWord("¬Todo el día", Nothing)))


                retorno = retorno.Replace("[SUSTITUIR_SVISTA]", Svista)
                retorno = retorno.Replace("[SUSTITUIR_DVISTA]", Dvista)


                Dim ColFiltrosquePuedenAniadirEventos As Collection = MiCalendario.Filtros_Con_Permiso_Aniadir

                ' The number of filters allowing additions chooses selection behaviour. More than
                ' one shows the type selector, exactly one posts back directly, and none leaves
                ' the calendar unselectable with an empty handler.
                If ColFiltrosquePuedenAniadirEventos.Count > 1 Then
                    retorno = retorno.Replace("[SUSTITUIR_SELECTABLE]", "true")
                    retorno = retorno.Replace("[SUSTITUIR_SELECT]", jqueryFullCalendarSelect)
                ElseIf ColFiltrosquePuedenAniadirEventos.Count = 1 Then
                    retorno = retorno.Replace("[SUSTITUIR_SELECTABLE]", "true")
                    retorno = retorno.Replace("[SUSTITUIR_SELECT]", jqueryFullCalendarSelectSinSeleccion)
                Else
                    retorno = retorno.Replace("[SUSTITUIR_SELECTABLE]", "false")
                    retorno = retorno.Replace("[SUSTITUIR_SELECT]", "function(start, end, jsEvent, view) { }")
                End If

                Dim eventos As String = String.Empty
                Dim Coma As String = String.Empty

                ' Events are collected over the same whole-week span as the mini grid, Monday
                ' before the first to Sunday after the last, so days from neighbouring months
                ' shown by fullCalendar also get their events.
                inicioMes = New Date(aFecha.Year, aFecha.Month, 1)
                aOtroMes = aFecha.AddMonths(1)
                F_Fin = New Date(aOtroMes.Year, aOtroMes.Month, 1)

                F_Fin = F_Fin.AddDays(-1)
                primerDia = inicioMes.AddDays(IIf(inicioMes.DayOfWeek = DayOfWeek.Sunday, -6, 1 - CInt(inicioMes.DayOfWeek)))
                ultimoDia = F_Fin.AddDays(IIf(F_Fin.DayOfWeek = DayOfWeek.Sunday, 0, 7 - CInt(F_Fin.DayOfWeek)))
                'Montamos los eventos para el calendario.

                F = primerDia
                Do While F <= ultimoDia
                    ' Events are keyed by their day at midnight. Each day in the span is looked up
                    ' and every event in its Collection becomes one object literal.
                    If MiCalendario.Eventos.Keys.Contains(F) Then
                        Dim Listaeventos As Collection = MiCalendario.Eventos.Item(F)
                        For Each p As _Apunte.cCalendarioEvento In Listaeventos
                            Dim laCadena As String = ""
                            Dim AllDay As String = "true"
                            ' Any time other than midnight makes the event timed. And binds
                            ' tighter than Or here, so 00:15 gives false and 00:00 keeps true.
                            If p.Fecha.Hour > 0 Or p.Fecha.Hour = 0 And p.Fecha.Minute > 0 Then AllDay = "false"
                            ' Long events, or events whose duration counts, use the template with
                            ' an end and are never all-day.
                            If p.LongEvent Or p.TenerEncuentaLaDuracion Then
                                laCadena = JQueryFullCalendarLongEvent
                                laCadena = laCadena.Replace("[SUSTITUIR_YEARFIN]", p.Fechafin.Year.ToString)
                                laCadena = laCadena.Replace("[SUSTITUIR_MONTHFIN]", (p.Fechafin.Month - 1).ToString)
                                laCadena = laCadena.Replace("[SUSTITUIR_DAYFIN]", p.Fechafin.Day.ToString)
                                laCadena = laCadena.Replace("[SUSTITUIR_HOURFIN]", p.Fechafin.Hour)
                                laCadena = laCadena.Replace("[SUSTITUIR_MINUTEFIN]", p.Fechafin.Minute)
                                AllDay = "false"
                            Else
                                laCadena = JQueryFullCalendarEvent
                            End If

                            ' Titles are translated, line breaks become spaces, and the text is
                            ' JavaScript-encoded for its quoted slot.
                            laCadena = laCadena.Replace("[SUSTITUIR_TITLE]", HttpUtility.JavaScriptStringEncode(MiCom.GetWord(p.Titulo, Nothing).Replace(vbCrLf, " ")))

                            Dim Descripcion As String = "<br/><div>"
                            ' Descriptions starting with either HTML marker are inserted as HTML
                            ' with the marker removed. All others are HTML-encoded. Either way the
                            ' result is wrapped in a line break and a div.
                            If p.Descripcion.StartsWith(_Apunte.cUtilCaracteresEspeciales.INDICADOR_CODIGOHTML_JPLAN) Then
                                Descripcion &= p.Descripcion.Replace(_Apunte.cUtilCaracteresEspeciales.INDICADOR_CODIGOHTML_JPLAN, String.Empty)
                            ElseIf p.Descripcion.StartsWith(_Apunte.cUtilCaracteresEspeciales.INDICADOR_CODIGOHTML_NET) Then
                                Descripcion &= p.Descripcion.Replace(_Apunte.cUtilCaracteresEspeciales.INDICADOR_CODIGOHTML_NET, String.Empty)
                            Else
                                Descripcion &= HttpUtility.HtmlEncode(p.Descripcion)
                            End If
                            Descripcion &= "</div>"



                            ' Apostrophes are replaced by [COMMILLA] before encoding; the
                            ' eventRender function turns them back on the client.
                            laCadena = laCadena.Replace("[SUSTITUIR_DESCRIPTION]", HttpUtility.JavaScriptStringEncode(Descripcion.Replace("'", "[COMMILLA]")))
                            laCadena = laCadena.Replace("[SUSTITUIR_TOOLTIP]", HttpUtility.JavaScriptStringEncode(p.Tooltip))
                            ' The start day comes from the loop date F and the hour and minute
                            ' from the event, so events are placed on the day they were filed
                            ' under.
                            laCadena = laCadena.Replace("[SUSTITUIR_YEAR]", F.Year.ToString)
                            laCadena = laCadena.Replace("[SUSTITUIR_MONTH]", (F.Month - 1).ToString)
                            laCadena = laCadena.Replace("[SUSTITUIR_DAY]", F.Day.ToString)
                            laCadena = laCadena.Replace("[SUSTITUIR_HOUR]", p.Fecha.Hour)
                            laCadena = laCadena.Replace("[SUSTITUIR_MINUTE]", p.Fecha.Minute)
                            laCadena = laCadena.Replace("[SUSTITUIR_ALLDAY]", AllDay)


                            ' Each colour property is written only when set, with apostrophes
                            ' removed so the quoted value stays intact.
                            If IsNull(p.Color.RGBFondo) Then
                                laCadena = laCadena.Replace("[SUSTITUIR_BACKGROUNDCOLOR]", "")
                            Else
                                laCadena = laCadena.Replace("[SUSTITUIR_BACKGROUNDCOLOR]", " backgroundColor:'" & p.Color.RGBFondo.Replace("'", "") & "',")
                            End If
                            If IsNull(p.Color.RGBBorde) Then
                                laCadena = laCadena.Replace("[SUSTITUIR_BORDERCOLOR]", "")
                            Else
                                laCadena = laCadena.Replace("[SUSTITUIR_BORDERCOLOR]", " borderColor:'" & p.Color.RGBBorde.Replace("'", "") & "',")
                            End If
                            If IsNull(p.Color.RGBTexto) Then
                                laCadena = laCadena.Replace("[SUSTITUIR_TEXTCOLOR]", "")
                            Else
                                laCadena = laCadena.Replace("[SUSTITUIR_TEXTCOLOR]", " textColor:'" & p.Color.RGBTexto.Replace("'", "") & "',")
                            End If
                            If IsNull(p.Color.CssClass) Then
                                laCadena = laCadena.Replace("[SUSTITUIR_CLASSNAME]", "")
                            Else
                                laCadena = laCadena.Replace("[SUSTITUIR_CLASSNAME]", " className:'" & p.Color.CssClass.Replace("'", "") & "',")
                            End If

                            Dim aAccion As String = p.Evento
                            If Not IsNull(aAccion) Then
                                ' The action text is encrypted with the same key pair that
                                ' PWCalendario_ClickOnEvent_Click uses to decrypt it.
                                aAccion = _Comunes.cUtilCrypto.FastEncrypt(aAccion, RANDOMNUMBER & GetType(cControlFullCalendar).Name, "")
                            End If
                            laCadena = laCadena.Replace("[SUSTITUIR_ACTION]", aAccion.Replace("'", "''"))

                            ' Events are joined with commas, starting with none, to fill the
                            ' events array.
                            eventos &= Coma & laCadena
                            Coma = ","
                        Next
                    End If
                    F = F.AddDays(1)
                Loop
                retorno = retorno.Replace("[SUSTITUIR_X_LISTA_DE_EVENTOS]", eventos)
                Return retorno
            Catch ex As Exception
                Return "alert('" & HttpUtility.JavaScriptStringEncode(ex.Message) & "');"
            End Try
        End Function
    End Class
#End Region
End Class
