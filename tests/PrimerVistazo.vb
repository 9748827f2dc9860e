Imports System.Text.RegularExpressions

''' <summary>The first-look page over HTTP, its frame's pages, and the rules the tree rests on.</summary>
Public Class PrimerVistazo
    Implements IDisposable
    ''' <summary>
    ''' Page path relative to Navegador.Sitio; the tests append query strings such as "?id=2" or
    ''' "?traducir=1" to it.
    ''' </summary>
    Private Const PAGINA As String = "WFPrimerVistazo.aspx"
    ''' <summary>
    ''' The site's own database, opened once per test instance. Tests that change rows or settings
    ''' undo them in a Finally block, because every other test asserts the same tree and counts.
    ''' </summary>
    Private ReadOnly Base As cBasedatos = BaseDelSitio()

    ''' <summary>
    ''' xUnit builds a new instance for each test and calls Dispose after it, so each test's
    ''' cBasedatos is closed when that test ends.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Base.Cerrar()
    End Sub

    ''' <summary>The tree as keys: children in brackets, as "A1 C1( A2 …)", a closed folder marked "-".</summary>
    Private Shared Function Esquema(ByVal aHtml As String) As String
        ' Cuts the tree markup from the ul with id ArbolPrimerVistazo up to the first following
        ' </div>. Singleline lets .*? cross line breaks. If the tree is absent, the value is ""
        ' and Esquema returns "".
        Dim Arbol As String = Regex.Match(aHtml, "<ul id=""ArbolPrimerVistazo.*?</div>", RegexOptions.Singleline).Value
        ' Each match becomes one token: "<ul>" gives "(", "</ul>" gives ")", the closed-folder
        ' class gives " -", a selection call gives a space and its key, and a count span gives its
        ' "(n)". For example, PV_Seleccionar(&#39;A1&#39;) followed by a count of (6) yields "
        ' A1(6)". The final Replace joins the marker to the key that follows, so " - C2" becomes "
        ' -C2".
        Return String.Concat(Regex.Matches(Arbol, "<ul>|</ul>|PWArbolCerrado|PV_Seleccionar\(&#39;(\w*)&#39;\)|PWArbolNumero"">(\(\d+\))").Cast(Of Match).Select(
            Function(M) If(M.Value = "<ul>", "(", If(M.Value = "</ul>", ")", If(M.Value = "PWArbolCerrado", " -", If(M.Groups(1).Success, " " & M.Groups(1).Value, M.Groups(2).Value)))))).Replace("- ", "-")
    End Function

    ''' <summary>
    ''' Overrides the page's hidden fields: HiddenSelected carries the key and the button name is
    ''' sent empty, as a click on that button does. ArbolExpansion is always sent, so the default ""
    ''' replaces whatever expansion state the page carried.
    ''' </summary>
    Private Shared Function Clic(ByVal aNav As Navegador, ByVal aRuta As String, ByVal aHtml As String, ByVal aClave As String, Optional ByVal aBoton As String = "HiddenSelector", Optional ByVal aExpansion As String = "") As String
        Return aNav.PostBack(aRuta, aHtml, New Dictionary(Of String, String) From {{"HiddenSelected", aClave}, {aBoton, ""}, {"ArbolExpansion", aExpansion}})
    End Function

    ''' <summary>
    ''' Takes the src of the first iframe and HTML-decodes it, so "&amp;amp;" compares as "&amp;".
    ''' It then strips leading dots and slashes, so "./WFVacia.aspx" becomes "WFVacia.aspx". A page
    ''' without an iframe gives "".
    ''' </summary>
    Private Shared Function Marco(ByVal aHtml As String) As String
        Return Net.WebUtility.HtmlDecode(Regex.Match(aHtml, "<iframe[^>]* src=""([^""]*)""").Groups(1).Value).TrimStart("."c, "/"c)
    End Function

    ''' <summary>The last audit row: its number, repository and detail.</summary>
    Private Function Auditoria() As String
        ' Builds "ID repository detail" with "-" for a missing repository and nothing for a
        ' missing detail. For example, a row 41 with neither gives "41 - ", the form checked after
        ' a plain page load.
        Return CStr(Base.Escalar("SELECT ID || ' ' || IFNULL(IDREPOSITORIO,'-') || ' ' || IFNULL(DETALLE,'') FROM AUDITORIA ORDER BY ID DESC LIMIT 1"))
    End Function

    ''' <summary>
    ''' Loads the framed page in the same session, so its cookies carry the selection and filter.
    ''' Decoding lets accented cell text compare directly.
    ''' </summary>
    Private Shared Function Lista(ByVal aNav As Navegador, ByVal aHtml As String) As String
        Return Net.WebUtility.HtmlDecode(aNav.GetPagina(Marco(aHtml)))
    End Function

    <Fact>
    Public Sub ElPrimerVistazoMuestraElArbolConCuentasYBusquedas()
        Dim Nav As New Navegador
        ' Takes the audit number before any request, so each load is checked by offset: the plain
        ' load must add one row without a repository, and "?id=2" must add the next row with
        ' repository 2.
        Dim Antes As Long = CLng(Auditoria().Split(" "c)(0))
        Dim Html As String = Nav.GetPagina(PAGINA)
        Assert.Contains("<li class=""active""><a href=""./WFPrimerVistazo.aspx"">Primer vistazo</a>", Html)
        Assert.Contains("Primer vistazo" & vbLf & "</title>", Html.Replace(vbCrLf, vbLf))
        Assert.Equal(" A1(6) C1( A2(3) C2( A3(2) A4(2) B3)) B( B1 B2))", Esquema(Html))
        Assert.Contains(">Visitas de obra al proyecto 102 con la<br />direcci&#243;n facultativa</a>", Html)
        Assert.Contains("<img class=""PWArbolIcono"" alt="""" src=""./Iconos/ico_5.png"" /><a href=""#"" onclick=""return PV_Seleccionar(&#39;B&#39;)"">B&#250;squedas</a>", Html)
        ' With nothing selected, the frame shows the empty page.
        Assert.Equal("WFVacia.aspx", Marco(Html))
        Assert.Equal((Antes + 1) & " - ", Auditoria())
        Html = Nav.GetPagina(PAGINA & "?id=2")
        Assert.Contains("<li class=""active""><a href=""./WFPrimerVistazo.aspx?id=2"">Proyectos</a>", Html)
        ' With id=2 only that repository's folders and searches are drawn, and the group of
        ' searches is absent here.
        Assert.Equal(" C4( A5(1)))", Esquema(Html))
        Assert.Equal((Antes + 2) & " 2 ", Auditoria())
    End Sub

    <Fact>
    Public Sub UnIdDesconocidoOLaPaginaOcultaDanElMensaje()
        Const MENSAJE As String = "alert('El recurso al que intenta acceder no se encuentra o está deshabilitado');"
        Dim Nav As New Navegador
        ' Id 99 matches no repository. The response URL ends at the bare page, so the request was
        ' redirected there.
        Assert.Contains(MENSAJE, Nav.GetPagina(PAGINA & "?id=99"))
        Assert.EndsWith("/" & PAGINA, Nav.UltimaUrl)
        ' Hides the page through its setting. A new Navegador is used, so no cookie from the
        ' earlier session takes part.
        Configurar(Base, "PAGINA_PRIMER_VISTAZO", "0")
        Try
            Dim Html As String = New Navegador().GetPagina(PAGINA)
            Assert.Contains(MENSAJE, Html)
            Assert.DoesNotContain("ArbolPrimerVistazo", Html)
        Finally
            Configurar(Base, "PAGINA_PRIMER_VISTAZO", "1")
        End Try
    End Sub

    <Fact>
    Public Sub UnClicLlenaElMarcoLasMigasYLaAuditoria()
        Dim Nav As New Navegador
        Dim Html As String = Clic(Nav, PAGINA, Nav.GetPagina(PAGINA), "A2")
        ' A key from the A branch opens the activity list through the redirect page. The redirect
        ' page then forwards with rwait among the list's own parameters, as the following
        ' UltimaUrl check shows.
        Assert.Equal("WFRedirect.aspx?rwait=1&url=./WFListaActividades.aspx?Id=A2&IFRRedim=iframeListaActiv&IdRep=", Marco(Html))
        Assert.Contains("PWArbolSeleccionado""><span class=""PWArbolHoja""></span><img class=""PWArbolIcono"" alt="""" src=""./Iconos/ico_3.png"" /><a href=""#"" onclick=""return PV_Seleccionar(&#39;A2&#39;)", Html)
        Assert.Contains(">Proyectos &gt; Reuniones del proyecto 101</span>", Html)
        Assert.EndsWith(" - A2 Reuniones del proyecto 101", Auditoria())
        Dim Filas As String = Lista(Nav, Html)
        Assert.EndsWith("/WFListaActividades.aspx?Id=A2&rwait=1&IFRRedim=iframeListaActiv&IdRep=", Nav.UltimaUrl)
        ' Only rows whose next cell starts with "Proyecto" are read, in the order the list shows
        ' them.
        Assert.Equal(New String() {"Reunión de arranque", "Revisión de planos", "Reunión de seguimiento"}, Regex.Matches(Filas, "<td>([^<]*)</td><td>Proyecto").Cast(Of Match).Select(Function(M) M.Groups(1).Value))
        Html = Clic(Nav, PAGINA, Html, "B1")
        ' A key from the B branch opens the search form by its number. The audit detail is the
        ' search's text, with no key.
        Assert.Equal("WFBusquedaForm.aspx?IDB=1&IFRRedim=iframeListaActiv&IdRep=", Marco(Html))
        Assert.EndsWith(" - Próximas reuniones", Auditoria())
        Filas = Lista(Nav, Html)
        Assert.Contains("<td>Reunión de seguimiento</td>", Filas)
        Assert.Equal(1, Regex.Matches(Filas, "<td>Proyecto").Count)
        ' A folder key empties the frame and sets the breadcrumb to the folder's own path.
        Html = Clic(Nav, PAGINA, Html, "C1")
        Assert.Equal("WFVacia.aspx", Marco(Html))
        Assert.Contains(">Proyectos</span>", Html)
        Html = Nav.GetPagina(PAGINA & "?traducir=1")
        Assert.Equal("WFVacia.aspx?traducir=1", Marco(Html))
        ' The traducir parameter reaches the frame both on a GET and on a postback with an empty
        ' key.
        Assert.Equal("WFVacia.aspx?traducir=1", Marco(Clic(Nav, PAGINA & "?traducir=1", Html, "")))
    End Sub

    <Fact>
    Public Sub LosParametrosFolderYAttributeSeleccionanElNodo()
        ' Attribute=3 and folder=2 select nodes by number in fresh sessions, without any postback.
        Dim Html As String = New Navegador().GetPagina(PAGINA & "?Attribute=3")
        Assert.Contains(">Proyectos &gt; Obras &gt; Pendientes</span>", Html)
        Assert.StartsWith("WFRedirect.aspx?rwait=1&url=./WFListaActividades.aspx?Id=A3&", Marco(Html))
        Html = New Navegador().GetPagina(PAGINA & "?folder=2")
        Assert.Contains(">Proyectos &gt; Obras</span>", Html)
        Assert.Contains("PWArbolSeleccionado""><span class=""PWArbolConmutador"" onclick=""PV_Conmutar(this,&#39;C2&#39;)", Html)
    End Sub

    <Fact>
    Public Sub RefrescarReconstruyeElArbolYConservaLoAbierto()
        Dim Nav As New Navegador
        ' With this expansion state C2 renders closed, shown as "-C2", while B stays open.
        Dim Html As String = Clic(Nav, PAGINA, Nav.GetPagina(PAGINA), "A1", aExpansion:="C2:0;B:0;B:1;")
        Assert.Equal(" A1(6) C1( A2(3) -C2( A3(2) A4(2) B3)) B( B1 B2))", Esquema(Html))
        ' The inserted activity belongs to project 101, so after the refresh both A1 and A2 count
        ' one more while C2 stays closed. The Finally deletes the row by its title.
        Base.Ejecutar("INSERT INTO ACTIVIDADES (CONTRATO, PROYECTO, FECHA, TITULO) VALUES (1, 101, '2000-01-01 00:00:00', 'Prueba')")
        Try
            Html = Clic(Nav, PAGINA, Html, "", "BarraPrincipal$refrescar")
            Assert.Equal(" A1(7) C1( A2(4) -C2( A3(2) A4(2) B3)) B( B1 B2))", Esquema(Html))
            Assert.Contains(">Actividades de mis proyectos</span>", Html)
        Finally
            Base.Ejecutar("DELETE FROM ACTIVIDADES WHERE TITULO='Prueba'")
        End Try
    End Sub

    <Fact>
    Public Sub ElFiltroPorDependienteMuestraElArbolDelEmpleado()
        Dim Nav As New Navegador
        Dim Html As String = Nav.GetPagina(PAGINA)
        ' The user's own entry is selected and wrapped in "--"; the dependants follow it.
        Assert.Contains("<option selected=""selected"" value=""00000001R"">--Ana Garc&#237;a L&#243;pez--</option>" & vbLf & vbTab & "<option value=""00000005M"">Beatriz Alonso Ramos</option>" & vbLf & vbTab & "<option value=""00000004G"">Pedro", Html.Replace(vbCrLf, vbLf))
        ' __EVENTTARGET names the drop-down as the postback source. The counts then become those
        ' of the chosen employee.
        Html = Nav.PostBack(PAGINA, Html, New Dictionary(Of String, String) From {{"__EVENTTARGET", "SelectFiltroXUsuario"}, {"SelectFiltroXUsuario", "00000004G"}})
        Assert.Equal(" A1(4) C1( A2(1) C2( A3(3) A4(3) B3)) B( B1 B2))", Esquema(Html))
        ' A later plain GET in the same session keeps the chosen employee, which the list for A2
        ' then reflects.
        Html = Nav.GetPagina(PAGINA)
        Assert.Contains("<option selected=""selected"" value=""00000004G"">", Html)
        Assert.Contains("<td>Informe de avance</td>", Lista(Nav, Clic(Nav, PAGINA, Html, "A2")))
        Html = Nav.PostBack(PAGINA, Html, New Dictionary(Of String, String) From {{"__EVENTTARGET", "SelectFiltroXUsuario"}, {"SelectFiltroXUsuario", "00000001R"}})
        Assert.StartsWith(" A1(6)", Esquema(Html))
        ' With the setting at "0" the filter is still rendered but hidden.
        Configurar(Base, "PRIMERVISTAZO_FILTRO_POR_USUARIO_DEPENDIENTE", "0")
        Try
            Assert.Contains("<div id=""DivSelectFiltroXUsuario"" class=""PWFiltroUsuario"" style=""display:none;"">", New Navegador().GetPagina(PAGINA))
        Finally
            Configurar(Base, "PRIMERVISTAZO_FILTRO_POR_USUARIO_DEPENDIENTE", "1")
        End Try
    End Sub

    <Fact>
    Public Sub LasCarpetasVaciasSeOcultanSegunLaConfiguracion()
        ' Folder 9 sits under folder 1 and holds nothing. By default the tree is unchanged.
        Base.Ejecutar("INSERT INTO PRIMERVISTAZO_CARPETAS (ID, IDPADRE, NOMBRE, ORDEN) VALUES (9, 1, 'Vacía dentro', 9)")
        Try
            Assert.Equal(" A1(6) C1( A2(3) C2( A3(2) A4(2) B3)) B( B1 B2))", Esquema(New Navegador().GetPagina(PAGINA)))
            Configurar(Base, "PRIMERVISTAZO_MOSTRAR_CARPETAS_VACIAS", "1")
            ' With empty folders shown, C9 appears inside C1 and C3 also appears at the root. The
            ' Finally then removes the setting, since Nothing deletes the row.
            Assert.Equal(" A1(6) C1( A2(3) C2( A3(2) A4(2) B3) C9) C3 B( B1 B2))", Esquema(New Navegador().GetPagina(PAGINA)))
        Finally
            Configurar(Base, "PRIMERVISTAZO_MOSTRAR_CARPETAS_VACIAS", Nothing)
            Base.Ejecutar("DELETE FROM PRIMERVISTAZO_CARPETAS WHERE ID=9")
        End Try
    End Sub

    <Fact>
    Public Sub LasBusquedasVanASuCarpetaAlGrupoOALaRaiz()
        ' Search 3 points at folder 99, which is absent from this tree, so it is drawn at the root
        ' of group B. Search 9, in repository 2, is drawn at that repository's root. Search 10, on
        ' another table, is never drawn.
        Base.Ejecutar("UPDATE BUSQUEDAS SET IDCARPETA=99 WHERE ID=3")
        Base.Ejecutar("INSERT INTO BUSQUEDAS (ID, TABLA, IDREPOSITORIO, TEXTO, CONDICION) VALUES (9, 'Agenda', 2, 'Sola', '1=1'), (10, 'Otra', 2, 'Otra tabla', '1=1')")
        Try
            Assert.Equal(" A1(6) C1( A2(3) C2( A3(2) A4(2))) B( B1 B2 B3))", Esquema(New Navegador().GetPagina(PAGINA)))
            Assert.Equal(" C4( A5(1)) B9)", Esquema(New Navegador().GetPagina(PAGINA & "?id=2")))
        Finally
            Base.Ejecutar("UPDATE BUSQUEDAS SET IDCARPETA=2 WHERE ID=3")
            Base.Ejecutar("DELETE FROM BUSQUEDAS WHERE ID>=9")
        End Try
    End Sub

    <Fact>
    Public Sub LaClaveDecideQueAbreElMarcoYSiSeOcultaElArbol()
        ' Attribute 1 is linked to search 2, so clicking A1 opens that search form with Id=A1
        ' instead of the list.
        Base.Ejecutar("UPDATE PRIMERVISTAZO_ATRIBUTOS SET IDBUSQUEDA=2 WHERE ID=1")
        Configurar(Base, "CONFIG_OCULTAR_ARBOL_AL_SELECCIONAR", "1")
        Try
            Dim Nav As New Navegador
            Dim Html As String = Clic(Nav, PAGINA, Nav.GetPagina(PAGINA), "A1")
            Assert.Equal("WFBusquedaForm.aspx?IDB=2&Id=A1&IFRRedim=iframeListaActiv&IdRep=", Marco(Html))
            Assert.Contains("<body id=""MyBody"" onload=""javascript:OcultarArbolSiempre();"">", Html)
            ' Clicking group B leaves the frame as it was. A folder click empties the frame and
            ' drops the onload call.
            Html = Clic(Nav, PAGINA, Html, "B")
            Assert.Equal("WFBusquedaForm.aspx?IDB=2&Id=A1&IFRRedim=iframeListaActiv&IdRep=", Marco(Html))
            Html = Clic(Nav, PAGINA, Html, "C2")
            Assert.Equal("WFVacia.aspx", Marco(Html))
            Assert.Contains("<body id=""MyBody"">", Html)
        Finally
            Configurar(Base, "CONFIG_OCULTAR_ARBOL_AL_SELECCIONAR", Nothing)
            Base.Ejecutar("UPDATE PRIMERVISTAZO_ATRIBUTOS SET IDBUSQUEDA=NULL WHERE ID=1")
        End Try
    End Sub

    <Fact>
    Public Sub LosTextosLargosSePartenEnLineasOSeRecortan()
        ' Width 8 breaks at spaces ("uno dos" is 7 characters). A word without spaces is cut every
        ' 4 characters, and True instead cuts once and adds an ellipsis.
        Assert.Equal("uno dos" & vbLf & "tres" & vbLf & "cuatro", pAuxPreparaTextoArbol("uno dos tres cuatro", 8, False))
        Assert.Equal("abcd" & vbLf & "efgh" & vbLf & "ij", pAuxPreparaTextoArbol("abcdefghij", 4, False))
        Assert.Equal("abcd…", pAuxPreparaTextoArbol("abcdefghij", 4, True))
    End Sub
End Class
