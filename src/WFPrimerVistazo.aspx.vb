' Shows a user's first-look tree of folders, attributes and saved searches, either general or for
' one repository chosen by the "id" query value, with the selected node's list loaded in an
' iframe. Page_Load checks access, restores the helper object saved in Session by the previous
' request, builds the tree on the first request and sets up the header. Clicks on tree nodes, the
' refresh button and the employee filter change the shared in-memory tree in pAux.
' Page_SaveStateComplete renders that tree to HTML, and Page_Unload stores pAux back in Session
' under a key that includes the repository id.
Option Explicit On
Imports System
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Reflection

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Web.UI.HtmlControls

Imports _Comunes.Simbolos
Imports _Comunes.cComunes
Imports _Comunes.cLang
Imports _Comunes.cUtilFechas
Imports _Comunes.CadenaEsquemaDeBase
Imports _Comunes.cWeb

Imports _Apunte.cAuxPaginaEstatica
Imports _Apunte.cAuxPagina_
Imports _Apunte.cAuxPaginaMAU
Imports _Apunte.cAuxPagina
Imports _Comunes.cFileTools

''' <summary>
''' Session is required because all tree and selection state lives in Session between requests, not
''' in view state.
''' </summary>
Public Class WFPrimerVistazoForm
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Per-request holder of the common area, the tree and the selection;
    ''' RecuperarDatosTrasPostback copies the previous request's values into it, and Page_Unload
    ''' saves it back.
    ''' </summary>
    Private pAux As New cWFPrimerVistazoFormAux_
    Dim ParamFolder As String = ""
    Dim ParamAttribute As String = ""
    Dim ParamSearch As String = ""
    Dim ParamIdRep As String = ""
    ''' <summary>
    ''' Defaults to 100 but is overwritten from configuration in Page_Load; node texts longer than
    ''' this are reshaped by cUtilMisc.pAuxPreparaTextoArbol.
    ''' </summary>
    Dim pAux_CONFIG_ARBOL_MAXCHAR_LINEA As Integer = 100
    Protected BotonRefrescar As New System.Web.UI.WebControls.Button
    Protected PreferenciasDeUsuario As _Apunte.cPreferenciasDeUsuario = Nothing
    Protected CFAuxiliarVacio As cControlFormulario = Nothing

#Region "Eventos de página"
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.MyBody.Attributes.Remove("onload")
            ' This must run first, because every later call reaches configuration, translations
            ' and the database through pAux.pb_Com.
            pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/Paginas/JSPrimerVistazo.js", True, False, False, 0, True)
            '
            pAux.IdDNIPrimerVistazo = cCom.MiDNI.ToString
            '
            ParamIdRep = IIf(Request.QueryString.Item("id") Is Nothing, "", Request.QueryString.Item("id")).ToString.Trim
            ' An empty result here means no repository, and the page then shows the general
            ' first-look view.
            ParamIdRep = cUtilCadena.Str2StrNum(ParamIdRep, "")
            '
            If pAux.pb_Com.RepositoriosTodos IsNot Nothing Then
                ' An id that names no available repository clears the form and sends the user back
                ' to the home page with a message.
                If ParamIdRep <> String.Empty AndAlso pAux.pb_Com.RepositorioXId(ParamIdRep, Nothing) Is Nothing Then
                    Me.form1.Controls.Clear()

                    Dim mensaje As String = pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing)
                    ' Mensaje a usuario y redirecicon a la home
                    cUtilMisc.MensajeRedirect(mensaje, Me.Response, Me.Session, "", True, 0, False)
                End If
            Else ' Caso anonymous
                ' Without any repository list the id is dropped, so the page can only show the
                ' general view, which the next check guards.
                ParamIdRep = ""
            End If
            '
            If cUtilCadena.IsNull(ParamIdRep) And Not pAux.pb_Com.EsVisible("PAGINA_PRIMER_VISTAZO") Then
                Me.form1.Controls.Clear()

                Dim mensaje As String = pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing)
                ' Mensaje a usuario y redirecicon a la home
                cUtilMisc.MensajeRedirect(mensaje, Me.Response, Me.Session, "", True, 0, False)
            End If
            '
            pAux_CONFIG_ARBOL_MAXCHAR_LINEA = CInt(cCom.Get_ConfigValue2DoubleValue("CONFIG_REPOSITORIO_ARBOL_MAXCHAR_LINEA", 100))
            '
            pAux.vSesionName = "PrimerVistazoForm2" & ParamIdRep
            '
            ParamFolder = IIf(Request.QueryString.Item("folder") Is Nothing, "", Request.QueryString.Item("folder"))
            ' These parameters choose the node selected on entry through SeleccionarNodosXParam.
            ParamAttribute = IIf(Request.QueryString.Item("Attribute") Is Nothing, "", Request.QueryString.Item("Attribute"))
            ParamSearch = IIf(Request.QueryString.Item("search") Is Nothing, "", Request.QueryString.Item("search"))
            ParamFolder = cUtilCadena.Str2StrNum(ParamFolder, "")
            ParamAttribute = cUtilCadena.Str2StrNum(ParamAttribute, "")
            ParamSearch = cUtilCadena.Str2StrNum(ParamSearch, "")
            '
            If Not cUtilCadena.IsNull(ParamFolder) OrElse Not cUtilCadena.IsNull(ParamAttribute) _
            OrElse Not cUtilCadena.IsNull(ParamSearch) Then
                ' The query collection is read-only, so its non-public IsReadOnly flag is switched
                ' off by reflection to remove the three selection keys and switched back on
                ' afterwards. Later reads of Request.QueryString in this request no longer see
                ' them.
                Dim miCollectionType = GetType(NameValueCollection)
                Dim myPropertyInfo = miCollectionType.GetProperty("IsReadOnly", BindingFlags.Instance Or BindingFlags.NonPublic) ' Cambiamos el readonly
                myPropertyInfo.SetValue(Request.QueryString, False, Nothing)
                Request.QueryString.Remove("folder")
                Request.QueryString.Remove("Attribute")
                Request.QueryString.Remove("search")
                myPropertyInfo.SetValue(Request.QueryString, True, Nothing)
            End If
            '
            RecuperarDatosTrasPostback()
            '
            Call cUtilMisc.EjecutarMensajeDeAnteriorPagina(Session, MyBody)
            '
            If pAux.pArbolPrimerVistazo Is Nothing Then
                ' Only reached when the session held no tree for this repository key, such as on a
                ' first visit.
                pAux.pArbolPrimerVistazo = New cPrimerVistazo(cCom)
                pAux.pArbolPrimerVistazo.IdRepositorio = ParamIdRep
            End If
            '
            If Not IsPostBack Then
                ' The list iframe starts on an empty page unless a URL was restored from the
                ' session.
                If iframeListaActiv.Attributes("src") Is Nothing Or (iframeListaActiv.Attributes("src") = "") Then
                    iframeListaActiv.Attributes("src") = "./WFVacia.aspx"
                End If
                '
                If pAux.ArbolCollection Is Nothing Then pAux.ArbolCollection = New Collection
                ' A full load that reads through CargarPrimervistazo; CargarArbol skips the
                ' rebuild if the restored tree already has nodes.
                CargaInicial(False)
                '
                cAuditoria.LogAudit_PrimerVistazo_(cCom, cCom.RepositorioXId(ParamIdRep, Nothing), cAuditoria.eAuditoriaAccion.consulta)
            End If
            '
            VisibilidadElementosPagina()
            '
            Call CargarCabeceraInfo()
            '
            INFO_TREEVIEW_SCROLL_MODE.Value = IIf(cCom.Get_ConfigValue1("CONFIG_TREEVIEW_SCROLL"), "1", "0")
            '
            cUtilcomportamientoAlCerrarAgenda.COMPORTAMIENTO_ALCERRAR_ANTERIOR_RegistrarPaginaenHistorico(cCom, Me)
            '
        Catch ex As Exception
            ' Any failure in the load is logged and shown as an alert instead of ending the
            ' request.
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after view state is saved, so the HTML reflects the tree as left by this request's
    ''' event handlers (selection, refresh, filter). CFAuxiliarVacio must already be set by
    ''' CargarCabeceraInfo through FormularioParaLanzadores.
    ''' </summary>
    Protected Sub Page_SaveStateComplete(sender As Object, e As System.EventArgs) Handles MyBase.SaveStateComplete
        '
        ' SOPORTE PARA VISPNP004
        Dim tempCTree As New cContructorDeArbolParaPrimerVistazo(ParamIdRep)
        tempCTree.ContruirArbol_(pAux.pArbolPrimerVistazo, pAux.FalsoArbol)
        DivArbol.InnerHtml = tempCTree.ToString

        '
        '
        ' Gestionar el DIV que cubre toda la pantalla en el tratamiento de controles modales
        cUtilModal.GestionDeCamposModales(DivCapaModal, DivCapaOpaca, Me.Hidden_IndicativoModal, Me, pAux.pControlesOcultosParaVisualizarCapaModal, Me.CFAuxiliarVacio)
        '
    End Sub

#End Region

#Region "Código base. Usar con mucho cuidado"

    Protected ReadOnly Property UsarPopulateOnDemand() As Boolean
        Get
            Return cCom.Habilitado("PRIMERVISTAZO_POPULATEONDEMAND_TREEVIEW")
        End Get
    End Property
    ''' <summary>
    ''' pb_Com is replaced by the session copy in RecuperarDatosTrasPostback, so calls made before
    ''' that point use the object created by PrepararPagina_.
    ''' </summary>
    Protected ReadOnly Property cCom() As cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property
    Protected ReadOnly Property cBD() As _Comunes.cbasedatos
        Get
            Return cCom.BaseDatos
        End Get
    End Property


    ''' <summary>
    ''' Called on every request from Page_Load, and again after a node click so the breadcrumbs
    ''' follow the new selection.
    ''' </summary>
    Protected Sub CargarCabeceraInfo()

        Me.BarraPrincipal.InicializarCabecera(cCom, True)
        Me.BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Me.Session)
        Me.BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Me.Session)

        ' For example, no repository id gives the tab "PrimerVistazo", and id "7" gives
        ' "Repositorio7".
        BarraPrincipal.TabSeleccionado = IIf(cUtilCadena.IsNull(ParamIdRep), "PrimerVistazo", "Repositorio" & ParamIdRep)
        '
        ' Cargar titulo de la página
        CargarTituloDeLaPagina()
        '
        Me.BarraPrincipal.PintarTabs_(False, String.Empty)
        ' The container is emptied first so repeated calls don't add the refresh button twice.
        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Clear()

        If cCom.EsVisible("BOTON_REFRESCAR_REPOSITORIO") Then
            ' The button is rebuilt and its Click handler attached during Load on every request,
            ' which lets ASP.NET raise its click event on the postback that follows.
            ContruirBotonRefrescar()
            Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(Me.BotonRefrescar)
        End If

        ' Cada página deberá tener un área común para todos los botones "lanzadores"
        BarraPrincipal.CFParaElmentosModales = Me.FormularioParaLanzadores
    End Sub
    ''' <summary>
    ''' The form catalog is created on the first request or when none was restored. The control form
    ''' built on it is rebuilt on every access and kept in CFAuxiliarVacio for the modal handling in
    ''' Page_SaveStateComplete.
    ''' </summary>
    Public ReadOnly Property FormularioParaLanzadores() As cControlFormulario
        Get
            '
            If Not (IsPostBack) Or pAux.Formulario Is Nothing Then
                ' Crear UNA SOLA VEZ el catálogo de formularios
                pAux.Formulario = New cCatalogFormularioDePalo(cCom)
            End If
            Me.CFAuxiliarVacio = cUtilForm.CrearControlFormulario_(pAux.Formulario, HiddenDIV_FormularioOculto, Me, False, "DIVControlFormulario", INFO_Tocado, False, False, False, False, Nothing, Nothing)
            '
            Return Me.CFAuxiliarVacio
            '
        End Get
    End Property

    Public Sub CargarTituloDeLaPagina()
        Dim TextoMenu As String = String.Empty
        ' The default title applies when no repository matches ParamIdRep; a repository supplies
        ' both the menu title and the page name.
        Dim TextoPagina As String = "¬Primer vistazo"
        Dim pRepositorio As cRepositorio
        '
        pRepositorio = pAux.pb_Com.RepositorioXId(ParamIdRep, Nothing)
        If pRepositorio IsNot Nothing Then
            TextoMenu = pRepositorio.TituloExtendido
            TextoPagina = pRepositorio.Nombre
        End If

        Dim _Icono As String = String.Empty
        Dim TituloMenu As String = String.Empty
        Dim TituloPagina As String = String.Empty
        '
        cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, TextoMenu, _Icono, TituloMenu)
        ' Grupo_Icono_Idioma splits a text into an icon id and the translated title; only the
        ' titles are used here, so _Icono is simply overwritten.
        cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, TextoPagina, _Icono, TituloPagina)
        '
        Me.Header.Title = cUtilMisc.CalcularTituloDePagina(cCom, TituloPagina)
        '
        Dim MiMemoryNode As cMemoriaNodoPrimervistazo = Me.pAux.FalsoArbol.SelectedtedNode
        ' Breadcrumbs come from the selected node of the in-memory tree, so nothing is shown until
        ' a node is selected.
        If MiMemoryNode IsNot Nothing Then Me.BarraPrincipal.MigasDePan = MiMemoryNode.NodosParaMigasDePan
        '
        Me.BarraPrincipal.TituloContenido = TituloMenu
        ' The tree sits in the header only when CONFIG_VISTA_ARBOLES is "cabecera", its default.
        Me.BarraPrincipal.ConArbol = (cCom.Get_ConfigValue2String("CONFIG_VISTA_ARBOLES", "cabecera") = "cabecera")
        Me.BarraPrincipal.AniadirTitulo()
        '
    End Sub

    Public Sub ContruirBotonRefrescar()
        Me.BotonRefrescar = New Button
        Me.BotonRefrescar.ID = "refrescar"
        cUtilMisc.faux_set_tooltip(Me, Me.BotonRefrescar, cCom.GetWord("¬Refrescar", Nothing), cUtilMisc.TooltipPosition.bottom, Me.BarraPrincipal.ID)

        AddHandler Me.BotonRefrescar.Click, AddressOf RefrescarArbol_Click
        Me.BotonRefrescar.CssClass = " btn btn-plan navbar-btn "

        ' The selectors target "#BarraPrincipal_refrescar", which must match the button's rendered
        ' client id, so changing the button ID or where it is added breaks these styles.
        Me.DynamicStyles.InnerHtml &= "#BarraPrincipal_" & Me.BotonRefrescar.ID & " { background:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_refrescar.gif", cCom) & "') no-repeat scroll center center; } "
        Me.DynamicStyles.InnerHtml &= "#BarraPrincipal_" & Me.BotonRefrescar.ID & ":hover { background:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_refrescar_hover.gif", cCom) & "') no-repeat scroll center center; } "
    End Sub

    Protected Sub RecuperarDatosTrasPostback()
        ' The key includes the repository id, so each repository and the general view keep
        ' separate state; with id "12" it is "PrimerVistazoForm212".
        Dim fAux As cWFPrimerVistazoFormAux_ = Session("PrimerVistazoForm2" & ParamIdRep)
        '
        If fAux Is Nothing Then Exit Sub
        '
        pAux.pb_Com = fAux.pb_Com
        ' The restored common area is reopened against the database before any further use.
        pAux.ReabrirBD_()
        pAux.vSesionName = "PrimerVistazoForm2" & ParamIdRep
        '
        pAux.pb_Com.Traducir = Request.QueryString("traducir")
        '
        pAux.ArbolCollection = fAux.ArbolCollection
        pAux.pArbolPrimerVistazo = fAux.pArbolPrimerVistazo
        pAux.IdDNIPrimerVistazo = fAux.IdDNIPrimerVistazo
        pAux.FalsoArbol = fAux.FalsoArbol
        '
        pAux.Formulario = fAux.Formulario
        '
        iframeListaActiv.Attributes("src") = fAux.UrlIframe
        '
        If Not IsPostBack Then
            ' The previous selection is carried over only on a first GET; SeleccionarNodosXParam
            ' uses it to reselect a node when the page is opened again.
            pAux.Aux_SelectedValueOld = fAux.Aux_SelectedValueOld
        End If
        '
        Hidden_IndicativoModal.Value = fAux.pHidden_IndicativoModal
        '
    End Sub
    ''' <summary>
    ''' Copies the two control values that don't live in pAux into it before Page_Unload stores it.
    ''' </summary>
    Protected Function GuardarDatosParaPostback() As cWFPrimerVistazoFormAux_
        '
        pAux.pHidden_IndicativoModal = Hidden_IndicativoModal.Value
        pAux.UrlIframe = iframeListaActiv.Attributes("src")
        '
        Return pAux
        '
    End Function

    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        ' A missing src counts as empty, so the check below works on first load.
        Dim Src As String = If(iframeListaActiv.Attributes("src"), String.Empty)
        If Not String.IsNullOrEmpty(pAux.pb_Com.Traducir) AndAlso Not Src.Contains("traducir=") Then
            ' For example "./WFVacia.aspx" becomes "./WFVacia.aspx?traducir=1", while a URL that
            ' already has "?" gets "&traducir=1"; a URL already holding the parameter is left
            ' alone.
            iframeListaActiv.Attributes("src") = Src & If(Src.Contains("?"), "&", "?") & "traducir=" & pAux.pb_Com.Traducir
        End If
    End Sub

    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        ' Unload runs after rendering, so whatever this request left in pAux is exactly what the
        ' next request restores.
        Session("PrimerVistazoForm2" & ParamIdRep) = GuardarDatosParaPostback()
        Session("paux.ArbolCollection" & ParamIdRep) = pAux.ArbolCollection
        '
        Call cUtilMisc.SalirDeLaPagina(pAux.pb_Com, Me.Session)
    End Sub


#End Region

#Region "Requerimientos Colaterales"
#End Region

#Region "Métodos privados para gestión de funcionamiento normal de la página"

#Region "Recarga"

    ''' <summary>Primera carga inicial del control</summary>
    Private Sub CargaInicial(recarga As Boolean)
        '
        CargarArbol(recarga)
        ' Run after the tree load so the filter list is built with the tree already in place.
        CargaUsuariosDependientesParaFiltro()
        '
    End Sub

#End Region

#Region "Arbol y lista"

    Private Sub CargarArbol(Recarga As Boolean)
        Dim MemTreeview As cMemoriaNodoPrimervistazo = Nothing
        Dim MemPadre As cMemoriaNodoPrimervistazo = pAux.FalsoArbol
        Dim Colect As Collection
        ' A tree restored from the session is not rebuilt; only the URL selection parameters are
        ' applied. pRefrescarArbol clears the root's children first to force a rebuild.
        If pAux.FalsoArbol.chilNodes.Count > 0 Then
            Call SeleccionarNodosXParam()
            Exit Sub
        End If
        If pAux.ArbolCollection Is Nothing Then pAux.ArbolCollection = New Collection
        ' Crear el arbol una sola vez
        If pAux.pArbolPrimerVistazo Is Nothing Then
            pAux.pArbolPrimerVistazo = New cPrimerVistazo(cCom)
        End If
        '
        If pAux.IdDNIPrimerVistazo <> cCom.MiDNI.ToString Then
            Dim _Empleado As New cEmpleado(cCom)
            If _Empleado.LoadXDNI(pAux.IdDNIPrimerVistazo) Then
                pAux.pArbolPrimerVistazo.EmpleadoAlt = _Empleado
            End If
        End If
        '
        If Recarga Then
            ' A refresh reads through BaseItems(False), and a first load through
            ' CargarPrimervistazo.
            Colect = pAux.pArbolPrimerVistazo.BaseItems(False)
        Else
            Colect = pAux.pArbolPrimerVistazo.CargarPrimervistazo(cCom)
        End If
        '
        If Colect IsNot Nothing Then
            For Each A As _Apunte.cPrimerVistazoItem In Colect
                Dim vIdIcono As String = A.IdIcono
                MemTreeview = New cMemoriaNodoPrimervistazo(A, False)
                MemTreeview.Texto = A.NombreTraducido
                MemTreeview.Numero = A.Numero
                MemTreeview.Clave = A.Key
                MemTreeview.ParentNode = MemPadre
                If MemPadre IsNot Nothing Then
                    ' A key already under the parent is not added again, so the first item with a
                    ' key wins.
                    If Not MemPadre.chilNodes.Contains(MemTreeview.Clave) Then
                        MemPadre.chilNodes.Add(MemTreeview, MemTreeview.Clave)
                    End If
                End If
                '
                If MemTreeview.Texto.Length > pAux_CONFIG_ARBOL_MAXCHAR_LINEA Then
                    MemTreeview.Texto = cUtilMisc.pAuxPreparaTextoArbol(MemTreeview.Texto, pAux_CONFIG_ARBOL_MAXCHAR_LINEA, False)
                End If
                '
                If TypeOf (A) Is cPrimerVistazoCarpeta Then
                    If cUtilCadena.IsNull(vIdIcono) Then
                    Else
                        MemTreeview.URLIcono = cAppIco.UrlIcoXId_html(vIdIcono, cCom)
                    End If


                    MemTreeview.Expandido = True
                    Call CargarRamasHijas(A, MemTreeview)
                    If TypeOf (A) Is cPrimerVistazoCarpeta Then
                        If Not cCom.Habilitado("PRIMERVISTAZO_MOSTRAR_CARPETAS_VACIAS") Then ' Solo en el caso de Carpeta Configurable
                            ' After the branches load, a folder whose node got no children is
                            ' hidden unless PRIMERVISTAZO_MOSTRAR_CARPETAS_VACIAS is enabled.
                            MemTreeview.Ocultar = (MemTreeview.chilNodes.Count <= 0) ' Ocultarlo recostivamente 
                        End If
                    End If
                ElseIf TypeOf (A) Is cPrimerVistazoAtributo Then
                    ' Attribute nodes and their entries in ArbolCollection are created by
                    ' cPrimervistazo2Tool; that collection is what pAuxSeleccionarNodo looks up to
                    ' open a list.
                    cPrimervistazo2Tool.CargarAtributo(A, MemTreeview, False, pAux_CONFIG_ARBOL_MAXCHAR_LINEA, pAux.ArbolCollection)
                End If
            Next
        End If
        '
        Call CargarBusquedas()
        '
        Call SeleccionarNodosXParam()
    End Sub


    Private Sub SeleccionarNodosXParam()
        If ParamFolder <> "" Then
            ' The attribute check below runs afterwards, so when both folder and Attribute are
            ' given, the attribute's key becomes the selection.
            Dim P As _Apunte.cPrimerVistazoCarpeta = pAux.pArbolPrimerVistazo.FindCarpetaXId(ParamFolder)
            If P IsNot Nothing Then
                pAux.Aux_SelectedValueOld = P.Key
            End If
        End If
        '
        If ParamAttribute <> "" Then
            Dim P As _Apunte.cPrimerVistazoAtributo = pAux.pArbolPrimerVistazo.FindAtributoXId(ParamAttribute)
            If P IsNot Nothing Then
                pAux.Aux_SelectedValueOld = P.Key
            End If
        End If
        '
        If pAux.Aux_SelectedValueOld <> "" And Not IsPostBack Then
            Dim pT As cMemoriaNodoPrimervistazo
            pT = pAux.FalsoArbol.BuscarNodo(pAux.Aux_SelectedValueOld)
            If pT IsNot Nothing Then Call pAuxSeleccionarNodo(pT)
        End If
        '
    End Sub

    ''' <summary>
    ''' Adds an attribute item keyed by the node value to ArbolCollection, which pAuxSeleccionarNodo
    ''' looks up by key. The project number is the node value without its first letter, so "R15"
    ''' gives PROYECTO=15.
    ''' </summary>
    Private Sub AddNodoEspecial(ByRef aNode As TreeNode)
        Dim P As New _Apunte.cPrimerVistazoAtributo(cCom, pAux.pArbolPrimerVistazo)
        P.Key = aNode.Value
        P.SqlCond = " WHERE CONTRATO=" & cCom.MiContratoId & " AND PROYECTO=" & Mid(aNode.Value, 2)
        P.SqlOrden = " ORDER BY FECHA DESC "
        '
        P.Nombre = aNode.Text
        '
        If Not pAux.ArbolCollection.Contains(P.Key) Then pAux.ArbolCollection.Add(P, P.Key)
    End Sub

    ''' <summary>
    ''' Recursive walk of a folder's sub-items that builds nodes only for sub-folders. Attributes
    ''' are passed to CargarAtributo with the parent's node PNode instead of a node of their own.
    ''' </summary>
    Private Sub CargarRamasHijas(ByRef CarpetaPadre As cPrimerVistazoCarpeta, ByRef PNode As cMemoriaNodoPrimervistazo)
        ' Any exception ends the walk of this folder and is logged and alerted. Siblings already
        ' added stay, and the rest of the tree still loads.
        Try
            If CarpetaPadre Is Nothing Then Exit Sub
            '
            If CarpetaPadre.Inferiores IsNot Nothing Then
                For Each I As _Apunte.cPrimerVistazoItem In CarpetaPadre.Inferiores
                    If TypeOf (I) Is cPrimerVistazoCarpeta Then
                        Dim vIdIcono As String = I.IdIcono
                        Dim MemTreeview As New cMemoriaNodoPrimervistazo(I, False)
                        MemTreeview.Texto = I.NombreTraducido
                        MemTreeview.Numero = I.Numero
                        MemTreeview.Clave = I.Key
                        MemTreeview.ParentNode = PNode
                        If PNode IsNot Nothing Then
                            If Not PNode.chilNodes.Contains(MemTreeview.Clave) Then
                                PNode.chilNodes.Add(MemTreeview, MemTreeview.Clave)
                            End If
                        End If

                        '
                        If MemTreeview.Texto.Length > pAux_CONFIG_ARBOL_MAXCHAR_LINEA Then
                            MemTreeview.Texto = cUtilMisc.pAuxPreparaTextoArbol(MemTreeview.Texto, pAux_CONFIG_ARBOL_MAXCHAR_LINEA, False)
                        End If
                        '
                        If cUtilCadena.IsNull(vIdIcono) Then
                        Else
                            MemTreeview.URLIcono = cAppIco.UrlIcoXId_html(vIdIcono, cCom)
                        End If
                        MemTreeview.Expandido = True
                        Call CargarRamasHijas(I, MemTreeview)
                        If TypeOf (I) Is cPrimerVistazoCarpeta Then
                            If Not cCom.Habilitado("PRIMERVISTAZO_MOSTRAR_CARPETAS_VACIAS") Then ' Solo en el caso de Carpeta Configurable
                                ' Here the hiding test counts the folder's sub-items, not the node
                                ' children built from them.
                                MemTreeview.Ocultar = (I.Inferiores.Count <= 0) ' Ocultarlo recostivamente 
                            End If
                        End If
                    ElseIf TypeOf (I) Is cPrimerVistazoAtributo Then
                        cPrimervistazo2Tool.CargarAtributo(I, PNode, False, pAux_CONFIG_ARBOL_MAXCHAR_LINEA, pAux.ArbolCollection)
                    End If
                Next
            End If
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarRamasHijas", Me, MyBody.ID)
        End Try

    End Sub

    ''' <summary>
    ''' Saved searches for the "Agenda" table of this repository become tree nodes keyed "B" plus
    ''' the search id. A search tied to a first-look folder goes under that folder's node "C" plus
    ''' its id when that node exists.
    ''' </summary>
    Private Sub CargarBusquedas()
        Try
            Dim Busquedas As Collection = _Apunte.cBusqueda.BusquedasXTabla(cCom, "Agenda", ParamIdRep)
            '
            If Busquedas Is Nothing Then Exit Sub
            If Busquedas.Count = 0 Then Exit Sub
            '
            Dim MemPrimerVistazoCarpeta As cMemoriaNodoPrimervistazo = Nothing
            '
            If Busquedas.Count > 1 Then
                MemPrimerVistazoCarpeta = New cMemoriaNodoPrimervistazo(Nothing, False)
                Dim vIdIcono As String = String.Empty
                MemPrimerVistazoCarpeta.Clave = "B"
                MemPrimerVistazoCarpeta.Texto = cCom.GetWord("¬Búsquedas", Nothing)
                cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, MemPrimerVistazoCarpeta.Texto, vIdIcono, MemPrimerVistazoCarpeta.Texto)
                If cUtilCadena.IsNull(vIdIcono) Then
                Else
                    MemPrimerVistazoCarpeta.URLIcono = cAppIco.UrlIcoXId(vIdIcono, cCom)
                End If
                '
                MemPrimerVistazoCarpeta.Expandido = True
                Me.pAux.FalsoArbol.chilNodes.Add(MemPrimerVistazoCarpeta, MemPrimerVistazoCarpeta.Clave)
                MemPrimerVistazoCarpeta.ParentNode = Me.pAux.FalsoArbol
                '
            End If
            '
            For Each aBusqueda As _Apunte.cBusqueda In Busquedas
                Dim vIdIcono As String = String.Empty
                Dim vTexto As String = aBusqueda.Texto
                Dim vURLIcono As String = ""
                cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, aBusqueda.Texto, vIdIcono, vTexto)
                If cUtilCadena.IsNull(vIdIcono) Then
                Else
                    vURLIcono = cAppIco.UrlIcoXId_html(vIdIcono, cCom)
                End If
                '
                Dim newSubNode As New cMemoriaNodoPrimervistazo(Nothing, False)
                newSubNode.Texto = _Apunte.cUtilCaracteresEspeciales.QuitarCaracteresEspeciales(vTexto)
                newSubNode.Clave = "B" & aBusqueda.Id
                newSubNode.URLIcono = vURLIcono

                If Not cUtilCadena.IsNull(aBusqueda.IdPrimerVistazoCarpeta) Then
                    Dim subNode As cMemoriaNodoRepositorio = Me.pAux.FalsoArbol.BuscarNodo("C" & aBusqueda.IdPrimerVistazoCarpeta)
                    If subNode IsNot Nothing Then
                        ' Added without a key, unlike the root and group additions below.
                        subNode.chilNodes.Add(newSubNode)
                        newSubNode.ParentNode = subNode
                        Continue For
                    End If
                End If
                '
                If MemPrimerVistazoCarpeta Is Nothing Then
                    Me.pAux.FalsoArbol.chilNodes.Add(newSubNode, newSubNode.Clave)
                    newSubNode.ParentNode = Me.pAux.FalsoArbol
                Else
                    MemPrimerVistazoCarpeta.chilNodes.Add(newSubNode, newSubNode.Clave)
                    newSubNode.ParentNode = MemPrimerVistazoCarpeta
                End If
            Next

        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarBusquedas", Me, "MyBody")
        End Try
    End Sub


    Private Sub CargarOportunidades(ByRef aNodePadre As System.Web.UI.WebControls.TreeNode)

    End Sub

    ''' <summary>
    ''' Replaces the node's children with one "R"-prefixed child per resource loaded for the user's
    ''' personal id, and registers each one through AddNodoEspecial.
    ''' </summary>
    Private Sub CargarRecursoCliente(ByRef aNodePadre As System.Web.UI.WebControls.TreeNode)
        If aNodePadre Is Nothing Then Exit Sub
        aNodePadre.ChildNodes.Clear()
        '
        Dim DataRecursoCliente As Collection = cPrimerVistazo.LoadRecursosClienteXDNI(cCom, cCom.MiPersonalId.ToString)
        If DataRecursoCliente Is Nothing Then Exit Sub
        '
        Dim newSubNode As System.Web.UI.WebControls.TreeNode
        For Each aRecursoCliente As _Apunte.cPrimerVistazoItem In DataRecursoCliente
            newSubNode = New System.Web.UI.WebControls.TreeNode(aRecursoCliente.NombreTraducido, "R" & aRecursoCliente.Id)
            newSubNode.ImageUrl = cIconosArbol.Url(_Apunte.EnumTipoIcono.RecursoDeCliente, cCom)
            aNodePadre.ChildNodes.Add(newSubNode)
            AddNodoEspecial(newSubNode)
        Next
    End Sub

    Private Sub CargarRecursoProyecto(ByRef aParentNode As System.Web.UI.WebControls.TreeNode)

    End Sub

    Private Sub CargaUsuariosDependientesParaFiltro()
        Try
            ' The filter is built only when the feature is enabled and the user has dependent
            ' employees.
            If Not cCom.Habilitado("PRIMERVISTAZO_FILTRO_POR_USUARIO_DEPENDIENTE") Then Exit Sub
            If cCom.MiEmpleadoObject.EmpleadosDependientes(False, False, True) Is Nothing Then Exit Sub
            '
            SelectFiltroXUsuario.Items.Clear()
            '
            Dim ListItem As System.Web.UI.WebControls.ListItem
            ListItem = New System.Web.UI.WebControls.ListItem("--" & cCom.MiNombre & "--", cCom.MiDNI.ToString)
            ' The user's own entry is selected when no employee is chosen or the chosen one is the
            ' user.
            ListItem.Selected = IIf(cUtilCadena.IsNull(pAux.IdDNIPrimerVistazo) Or pAux.IdDNIPrimerVistazo = cCom.MiDNI.ToString, True, False)
            SelectFiltroXUsuario.Items.Add(ListItem)
            '
            Dim SortedListEmpleados As New SortedList
            '
            For Each aEmpleado As _Apunte.cEmpleado In cCom.MiEmpleadoObject.EmpleadosDependientes(False, False, True)
                ' The SortedList orders employees by full name; the contract id in the key keeps
                ' same-named employees apart. A repeated key makes Add throw, which the Catch
                ' below logs, leaving the list partly filled.
                SortedListEmpleados.Add(aEmpleado.NombreCompleto & "_" & aEmpleado.IDContrato, aEmpleado)
            Next
            '
            Dim aDictionaryEntry As System.Collections.DictionaryEntry
            Dim aEmpleadoTemp As _Apunte.cEmpleado
            '
            For Each aDictionaryEntry In SortedListEmpleados
                aEmpleadoTemp = aDictionaryEntry.Value
                ListItem = New System.Web.UI.WebControls.ListItem(aEmpleadoTemp.NombreCompleto, aEmpleadoTemp.DNI)
                ListItem.Selected = IIf(pAux.IdDNIPrimerVistazo = aEmpleadoTemp.DNI, True, False)
                ' DNIs already in the list, such as the user's own entry, are not added twice.
                If SelectFiltroXUsuario.Items.FindByValue(aEmpleadoTemp.DNI) Is Nothing Then
                    SelectFiltroXUsuario.Items.Add(ListItem)
                End If
            Next
            '
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargaUsuariosDependientesParaFiltro", Me, MyBody.ID)
        End Try
    End Sub
    ''' <summary>The chosen employee's tree and counts replace the shown ones, as a refresh does.</summary>
    Protected Sub SelectFiltroXUsuario_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectFiltroXUsuario.SelectedIndexChanged
        pAux.IdDNIPrimerVistazo = SelectFiltroXUsuario.SelectedValue
        ' EmpleadoAlt is cleared first, so if the chosen employee fails to load, the tree falls
        ' back to the user instead of keeping the previous employee.
        pAux.pArbolPrimerVistazo.EmpleadoAlt = Nothing
        Call pRefrescarArbol()
    End Sub

#End Region

#Region "Funciones necesarias para soportar daos en el arbol"

    ''' <summary>
    ''' Raised by a hidden button that client script presses after writing the clicked node's key
    ''' into HiddenSelected.
    ''' </summary>
    Protected Sub Button_Seleccionar_Click(sender As Object, e As EventArgs) Handles HiddenSelector.Click
        Try
            Dim Valor As String = HiddenSelected.Value
            '
            Dim pT As cMemoriaNodoPrimervistazo
            '
            pT = Me.pAux.FalsoArbol.BuscarNodo(Valor)
            Call pAuxSeleccionarNodo(pT)
            '
            Call CargarTituloDeLaPagina()
            ' Keys that don't start with "C" are not folders; for those the tree can be hidden by
            ' script when CONFIG_OCULTAR_ARBOL_AL_SELECCIONAR is enabled.
            If (Not (Valor.StartsWith("C"))) And cCom.Habilitado("CONFIG_OCULTAR_ARBOL_AL_SELECCIONAR") Then
                ' Presionar al usuario (a los demás no)
                ' que estoy en una hoja y que mire el grafico
                cUtilMisc.AniadirScriptEnOnload(Me, "javascript:OcultarArbolSiempre();")
            End If
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Arbol_SelectedNodeChanged", Me, MyBody.ID)
        End Try
    End Sub
    ''' <summary>
    ''' Marks the node selected and expands its ancestors, then points the list iframe at the page
    ''' for that key. A key of "0" or "" stops after the selection is recorded, without audit or
    ''' iframe change.
    ''' </summary>
    Protected Sub pAuxSeleccionarNodo(ByVal T As cMemoriaNodoPrimervistazo)
        If T Is Nothing Then Exit Sub
        T.Selectedted_ = True
        T.ExpandirTodosLosPadres(Nothing)
        '
        ' Tengo que seleccionar el padre de la tabla o todos los padres...
        Dim vcT As String = T.Clave
        pAux.Aux_SelectedValueOld = vcT
        If (vcT = "0") Or (vcT = "") Then Exit Sub
        Call cAuditoria.LogAudit_PrimerVistazoArbolNodeClick_(cCom, cCom.RepositorioXId(ParamIdRep, Nothing), cAuditoria.eAuditoriaAccion.consulta, T.MiPrimerVistazoItem, T.Texto)
        ' Es una hoja
        Dim Tabla As String
        Dim Id As String
        ' Items registered in ArbolCollection open the activity list, or the search form when they
        ' carry a search id.
        If pAux.ArbolCollection.Contains(vcT) Then
            Dim SelectedPrimerVistazoItem As _Apunte.cPrimerVistazoItem = pAux.ArbolCollection(vcT)
            If cUtilCadena.IsNull(SelectedPrimerVistazoItem.IdBusqueda) Then
                Me.iframeListaActiv.Attributes.Add("src", "./WFRedirect.aspx?rwait=1&url=./WFListaActividades.aspx?Id=" & cUtilCadena.Str2URLParam(vcT) & "&IFRRedim=" & Me.iframeListaActiv.ID & "&IdRep=" & ParamIdRep)
            Else
                Me.iframeListaActiv.Attributes.Add("src", "./WFBusquedaForm.aspx?IDB=" & SelectedPrimerVistazoItem.IdBusqueda & "&Id=" & cUtilCadena.Str2URLParam(vcT) & "&IFRRedim=" & Me.iframeListaActiv.ID & "&IdRep=" & ParamIdRep)
            End If
        Else
            ' Otherwise the first letter picks the case: "B34" opens search 34 and "C…" shows the
            ' empty page. The plain "B" search group has an empty id and leaves the iframe
            ' unchanged.
            Tabla = vcT.Substring(0, 1)
            Id = vcT.Substring(1, vcT.Length - 1)
            If (Tabla = "B") And Not (Id = "") Then
                Me.iframeListaActiv.Attributes.Add("src", "./WFBusquedaForm.aspx?IDB=" & Id & "&IFRRedim=" & Me.iframeListaActiv.ID & "&IdRep=" & ParamIdRep)
            ElseIf Tabla = "C" Then
                Me.iframeListaActiv.Attributes.Add("src", "./WFVacia.aspx")
            End If
        End If
    End Sub

    Protected Sub RefrescarArbol_Click(sender As Object, e As EventArgs)
        Try
            Call pRefrescarArbol()
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ImageButtonRefrescarArbol_Click", Me, MyBody.ID)
        End Try
    End Sub
    ''' <summary>
    ''' Snapshots the current top-level nodes with their state, clears the tree and ArbolCollection,
    ''' and rebuilds with Recarga True. It then reloads groupings for attribute nodes that had them
    ''' and restores each node's expansion from the snapshot by key.
    ''' </summary>
    Protected Sub pRefrescarArbol()
        Dim OldSelectedValue As String = ""
        '
        If Me.pAux.FalsoArbol.SelectedtedNode IsNot Nothing Then OldSelectedValue = Me.pAux.FalsoArbol.SelectedtedNode.Clave
        '
        Dim MemArbolOLD As New cMemoriaNodoPrimervistazo(pAux.FalsoArbol.MiPrimerVistazoItem, True)
        Dim NODENEW As cMemoriaNodoPrimervistazo
        Dim NODEOLD As cMemoriaNodoPrimervistazo
        '
        For Each NODEOLD In Me.pAux.FalsoArbol.chilNodes
            NODENEW = New cMemoriaNodoPrimervistazo(NODEOLD.MiPrimerVistazoItem, False)
            Call ClonarEstadoDeNodos(NODENEW, NODEOLD)
            NODENEW.pParentNode = MemArbolOLD
            MemArbolOLD.chilNodes.Add(NODENEW, NODENEW.Clave)
        Next
        '
        Me.pAux.FalsoArbol.chilNodes.Clear()
        ' A new collection is needed because CargarAtributo fills it again during the rebuild.
        pAux.ArbolCollection = New Collection
        '
        Call CargaInicial(True)
        '
        '
        For Each NODENEW In Me.pAux.FalsoArbol.chilNodes
            Call ActualizarAgrupaciones(NODENEW, pAux.ArbolCollection)
        Next
        '
        For Each NODENEW In Me.pAux.FalsoArbol.chilNodes
            Call ActualizExpansionArbol(NODENEW, MemArbolOLD)
        Next
        '
    End Sub

    ''' <summary>
    ''' Deep recursive copy, so the snapshot keeps text, icon, expansion, pending groupings, hidden
    ''' flag and key of every descendant after the live tree is cleared.
    ''' </summary>
    Private Sub ClonarEstadoDeNodos(ByRef aNNew As cMemoriaNodoPrimervistazo, ByRef aNOld As cMemoriaNodoPrimervistazo)
        aNNew.Texto = aNOld.Texto
        aNNew.URLIcono = aNOld.URLIcono
        aNNew.Expandido = aNOld.Expandido
        aNNew.PendienteAgrupaciones = aNOld.PendienteAgrupaciones
        aNNew.Ocultar = aNOld.Ocultar
        aNNew.Clave = aNOld.Clave
        Dim NODEN As cMemoriaNodoPrimervistazo
        Dim NODEOLD As cMemoriaNodoPrimervistazo
        '
        For Each NODEOLD In aNOld.chilNodes
            NODEN = New cMemoriaNodoPrimervistazo(NODEOLD.MiPrimerVistazoItem, False)
            Call ClonarEstadoDeNodos(NODEN, NODEOLD)
            '
            NODEN.ParentNode = aNNew
            aNNew.chilNodes.Add(NODEN)
            '
        Next
    End Sub

    Private Sub ActualizarAgrupaciones(ByRef aNNew As cMemoriaNodoPrimervistazo, ByRef MemArbolCollection As Collection)
        Dim ItemDelNodo As _Apunte.cPrimerVistazoItem
        ' Grouping is reloaded only for nodes whose key is registered and whose item is an
        ' attribute with RealizadaAgrupacion set; the recursion then visits all children.
        If pAux.ArbolCollection.Contains(aNNew.Clave) And ((MemArbolCollection.Contains(aNNew.Clave))) Then
            ItemDelNodo = MemArbolCollection(aNNew.Clave)
            If TypeOf (ItemDelNodo) Is cPrimerVistazoAtributo Then
                Dim f As cPrimerVistazoAtributo = ItemDelNodo
                If f.RealizadaAgrupacion Then Call cPrimervistazo2Tool.CargarAgrupacionesSegunNodo(aNNew, pAux_CONFIG_ARBOL_MAXCHAR_LINEA, pAux.ArbolCollection, pAux.pArbolPrimerVistazo, Nothing)
            End If
        End If
        '
        Dim NODEN As cMemoriaNodoPrimervistazo
        For Each NODEN In aNNew.chilNodes
            ActualizarAgrupaciones(NODEN, MemArbolCollection)
        Next
    End Sub

    Private Sub ActualizExpansionArbol(ByRef aNNew As cMemoriaNodoPrimervistazo, ByVal Memtreeview As cMemoriaNodoPrimervistazo)
        ' A node whose key wasn't in the snapshot keeps its new default expansion, and its
        ' children are not visited.
        Dim MemT As cMemoriaNodoPrimervistazo = Memtreeview.BuscarNodo(aNNew.Clave)
        If MemT Is Nothing Then Exit Sub
        '
        aNNew.Expandido = MemT.Expandido
        '
        Dim NODEN As cMemoriaNodoPrimervistazo
        For Each NODEN In aNNew.chilNodes
            ActualizExpansionArbol(NODEN, Memtreeview)
        Next
    End Sub

#End Region

#Region "Comportamiento Agregación y/o desagregación"

    Protected Sub VisibilidadElementosPagina()

        ' Control de visibilidad del elemento que gestiona el filtro por usuario dependiente

        If cCom.Habilitado("PRIMERVISTAZO_FILTRO_POR_USUARIO_DEPENDIENTE") And SelectFiltroXUsuario.Items.Count > 1 Then
            Dim AlMenosUno As Boolean = False
            For Each P As _Apunte.cPrimerVistazoItem In pAux.pArbolPrimerVistazo.AllItems
                ' Empty folders are skipped; the first attribute or non-empty folder found is
                ' enough to show the filter.
                If TypeOf (P) Is cPrimerVistazoCarpeta And P.Inferiores.Count = 0 Then Continue For
                AlMenosUno = True
                Exit For
            Next
            '
            If AlMenosUno Then
                Me.DivSelectFiltroXUsuario.Style("display") = "inline"
            Else
                Me.DivSelectFiltroXUsuario.Style("display") = "none"
            End If

        Else
            Me.DivSelectFiltroXUsuario.Style("display") = "none"
        End If

        ' The expand bar is only offered for the "lateral" tree layout; otherwise it is hidden and
        ' its client click removed.
        If cCom.Get_ConfigValue2String("CONFIG_VISTA_ARBOLES", "cabecera") = "lateral" Then
            cUtilMisc.faux_set_tooltip(Me, Me.TDBarraExpandir, cCom.GetWord("¬Mostrar/Ocultar Arbol", Nothing), cUtilMisc.TooltipPosition.bottom, "")
        Else
            Me.TDBarraExpandir.Style("display") = "none"
            Me.TDBarraExpandir.Attributes.Remove("onclick")
        End If
        '
        Me.SpanSimboloExpand.Attributes("class") = " PWArbolVisible "
        Me.SpanSimboloExpand.Style("background-image") = "url('" & cAppIco.UrlIcoXNombre("arbol_solapa_visible.gif", cCom) & "')"

        ' These functions give client script the icon URLs for the shown and hidden tree states.
        Dim ScriptProcArbolBack As String = "function f_primervistazo_get_icono_back() { return '" & cAppIco.UrlIcoXNombre("arbol_solapa_visible.gif", cCom) & "';} "
        Dim ScriptProcArbolGo As String = "function f_primervistazo_get_icono_go() { return '" & cAppIco.UrlIcoXNombre("arbol_solapa_oculto.gif", cCom) & "';} "
        '
        Me.MyBody.Controls.Add(cUtilMisc.fAux_Script(ScriptProcArbolBack))
        Me.MyBody.Controls.Add(cUtilMisc.fAux_Script(ScriptProcArbolGo))
        '
    End Sub

#End Region

#End Region

End Class
