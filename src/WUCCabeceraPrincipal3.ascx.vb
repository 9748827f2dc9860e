''' <summary>
''' The header of every page: a tab for the first look and one for each repository the user may
''' open, the title with its breadcrumbs, room for the page's extra buttons and the second bar that
''' the calendar fills from the browser.
''' </summary>
Public Class WUCCabeceraPrincipal3
    Inherits System.Web.UI.UserControl

    Public WithEvents ContenedorBarraCero As HtmlGenericControl
    Public WithEvents ContenedorPrimeraBarra As HtmlGenericControl
    Public WithEvents ContenedorParaBotonesAdicionales As HtmlGenericControl
    Public WithEvents segundaBarra As HtmlGenericControl
    Protected WithEvents SpanTitulo As HtmlGenericControl
    Protected WithEvents SpanMigas As HtmlGenericControl

    Public TabSeleccionado As String = String.Empty
    Public MostrarAvisos As Boolean = True
    Public CFParaElmentosModales As cControlFormulario
    ''' <summary>The texts of the path from the root to the selected node.</summary>
    Public MigasDePan As Collection
    Public TituloContenido As String = String.Empty
    ''' <summary>True when the page's tree hangs from the header ("cabecera" layout).</summary>
    Public ConArbol As Boolean

    Private pCom As cComunArea
    ''' <summary>Key, text and address of each tab, in the order added.</summary>
    Private ReadOnly pTabs As New List(Of String())

    ''' <summary>Only pages that fill the second bar ask for it.</summary>
    Public Sub InicializarCabecera(ByVal aCom As cComunArea, Optional ByVal aConSegundaBarra As Boolean = False)
        pCom = aCom
        pTabs.Clear()
        segundaBarra.Visible = aConSegundaBarra
    End Sub

    ''' <summary>The first look is the one process these pages offer, when it is visible.</summary>
    Public Sub Aniadir_procesos_desde_Variables_De_Sesion_(ByVal aSesion As HttpSessionState)
        If pCom.EsVisible("PAGINA_PRIMER_VISTAZO") Then
            pTabs.Add(New String() {"PrimerVistazo", pCom.GetWord("¬Primer vistazo"), "./WFPrimerVistazo.aspx"})
        End If
    End Sub

    ''' <summary>The repositories of the session's common area: calendars open the calendar page.</summary>
    Public Sub Aniadir_repositorios_desde_Variables_De_Sesion_(ByVal aSesion As HttpSessionState)
        If pCom.RepositoriosTodos Is Nothing Then Exit Sub
        For Each Rep As cRepositorio In pCom.RepositoriosTodos
            Dim Icono As String = String.Empty
            Dim Texto As String = String.Empty
            cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCom, Rep.Nombre, Icono, Texto)
            Dim Pagina As String = If(Rep.Tipo = cRepositorio.eTipo.tCalendario, "./WFCalendario.aspx?id=", "./WFPrimerVistazo.aspx?id=")
            pTabs.Add(New String() {"Repositorio" & Rep.Id, Texto, Pagina & Rep.Id})
        Next
    End Sub

    Public Sub PintarTabs_(ByVal aSinCabecera As Boolean, ByVal aNoUsado As String)
        ContenedorPrimeraBarra.Controls.Clear()
        If aSinCabecera Then Exit Sub
        For Each Tab As String() In pTabs
            Dim Li As New HtmlGenericControl("li")
            If Tab(0) = TabSeleccionado Then Li.Attributes("class") = "active"
            Dim Enlace As New HtmlAnchor With {.HRef = Tab(2), .InnerText = Tab(1)}
            Li.Controls.Add(Enlace)
            ContenedorPrimeraBarra.Controls.Add(Li)
        Next
    End Sub

    Public Sub AniadirTitulo()
        SpanTitulo.InnerText = TituloContenido
        If MigasDePan Is Nothing Then Exit Sub
        Dim Textos As New List(Of String)
        For Each Texto As String In MigasDePan
            Textos.Add(Texto)
        Next
        SpanMigas.InnerText = String.Join(" > ", Textos)
    End Sub
End Class
