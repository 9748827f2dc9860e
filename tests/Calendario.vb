Imports System.Text.RegularExpressions

''' <summary>The calendar page over HTTP, its Ajax methods as the page's script calls them, and the rules of cCalendario.</summary>
Public Class Calendario
    ''' <summary>
    ''' The first day of the current month; seeded events sit relative to it, so the checks hold on
    ''' whatever day the tests run.
    ''' </summary>
    Private Shared ReadOnly Mes As New Date(Date.Today.Year, Date.Today.Month, 1)

    ''' <summary>Opens the page and loads the calendar as its script does: {mini, header bar, fullCalendar script}.</summary>
    Private Shared Function Abrir(ByVal N As Navegador, ByVal aVista As String, ByRef aHtml As String) As Object()
        aHtml = N.GetPagina("WFCalendario.aspx?id=1")
        ' Mes goes as a yyyyMMdd integer (the first of March 2030 gives 20300301); the Ajax stub
        ' converts each JSON argument to the method's parameter type, and the value comes back as
        ' the three-part array.
        Return CType(N.Ajax("WFCalendario", "Shrd_CargarCalendario", 1, CInt(Mes.ToString("yyyyMMdd")), aVista, "", False), Object())
    End Function

    Private Shared Function CambioDeFiltro(ByVal N As Navegador, ByVal aFiltro As String, ByVal aValor As Boolean) As String
        ' Index 2 of the answer is the regenerated event script; an empty filter id is used below
        ' to switch every filter at once.
        Return CStr(CType(N.Ajax("WFCalendario", "Shrd_CambioDeFiltro", 1, aFiltro, aValor, "month", "", False), Object())(2))
    End Function

    <Fact>
    Public Sub AbreConLeyendaMiniCabeceraYEventos()
        Dim Base As cBasedatos = BaseDelSitio()
        ' Each page load is expected to write one audit row for the page, so the count is taken
        ' before the load and compared after it.
        Dim Auditorias As Long = CLng(Base.Escalar("SELECT COUNT(*) FROM AUDITORIA WHERE PAGINA='WFCalendario.aspx'"))
        Dim Html As String = Nothing
        Dim V As Object() = Abrir(New Navegador, "agendaWeek", Html)
        Assert.Equal(Auditorias + 1, CLng(Base.Escalar("SELECT COUNT(*) FROM AUDITORIA WHERE PAGINA='WFCalendario.aspx'")))
        Base.Cerrar()
        Assert.Contains("id=""WFCalendario_Filtro_Check1"" type=""checkbox"" checked=""checked""", Html)
        Assert.Contains("id=""WFCalendario_Filtro_Check5"" type=""checkbox"" onclick", Html)
        Assert.Matches("type=""checkbox"" checked=""checked"" disabled=""disabled"" style=""visibility:hidden;"" /><span[^>]*>  </span><span[^>]*>Festivos<", Html)
        Assert.Contains(">Seleccionar todos</li>", Html)
        Assert.Contains("id=""AniadirTipo2""", Html)
        Assert.DoesNotContain("id=""AniadirTipo4""", Html)
        Assert.Contains("<div id=""DivSelectorDeAltas"" style=""display:none"">", Html)
        Assert.Contains("{ background:url('./Iconos/calendario_cancelaraniadir.png')", Html)
        Assert.Contains("id=""HiddenFieldFiltros"" name=""HiddenFieldFiltros"" value=""1,2,3,4""", Html)
        ' The page's own script asks for today and falls back to agendaWeek when the browser has
        ' no current view.
        Assert.Contains("WFCalendario_call_Shrd_CargarCalendario (1," & Date.Today.ToString("yyyyMMdd") & ",(actVista?actVista:""agendaWeek"")", Html)
        Assert.Matches("id=""cMiniDAY" & Mes.AddDays(2).ToString("yyyyMMdd") & """[^>]*title=""[^""]*Reunión semanal", CStr(V(0)))
        Assert.Contains("id=""CalendarioCabeceraVista_Year""", CStr(V(1)))
        Assert.Contains(Date.Today.ToString("yyyyMMdd") & ",&quot;agendaDay&quot;,&quot;" & Date.Today.Day & "&quot; );", CStr(V(1)))
        Assert.Matches("class="" text-links PWLink active "" [^>]*&quot;agendaWeek&quot;", CStr(V(1)))
        Assert.Contains("defaultView:'agendaWeek'", CStr(V(2)))
        Assert.Contains("title: 'Reunión semanal'", CStr(V(2)))
        ' An event of filter 5, which is unchecked on load, must be left out of the script.
        Assert.DoesNotContain("Cumpleaños de Luis", CStr(V(2)))

        ' Apostrophes, line breaks and backslashes in an event's title, description and tooltip (its filter's name).
        Base = BaseDelSitio()
        ' Values go as @p0 and @p1 in order; the description mixes CRLF and a trailing backslash
        ' to test escaping in the generated JavaScript.
        Base.Ejecutar("INSERT INTO ACTIVIDADES (CONTRATO, FECHA, TITULO, DESCRIPCION, IDFILTRO) VALUES (1, @p0, 'O''Brien', @p1, 1)", Mes.AddDays(3).ToString("yyyy-MM-dd 10:00:00"), "a" & vbCrLf & "b\")
        Base.Ejecutar("UPDATE CALENDARIO_FILTROS SET NOMBRE='¬Reuniones d''equipo' WHERE ID=1")
        Try
            Dim Script As String = CStr(Abrir(New Navegador, "month", Html)(2))
            Assert.Contains("{ title: 'O\u0027Brien'", Script)
            Assert.Contains("tooltip:'Reuniones d\u0027equipo'", Script)
            Assert.Contains("a\r\nb\\\u003c/div\u003e'", Script)
        Finally
            Base.Ejecutar("DELETE FROM ACTIVIDADES WHERE TITULO='O''Brien'")
            Base.Ejecutar("UPDATE CALENDARIO_FILTROS SET NOMBRE='¬Reuniones' WHERE ID=1")
            Base.Cerrar()
        End Try
    End Sub

    ''' <summary>
    ''' No id, an id that does not exist, and repository 2, which is not a calendar, all redirect to
    ''' the first-look page with the alert, and the alert is not shown again on the next visit.
    ''' </summary>
    <Theory>
    <InlineData("")>
    <InlineData("?id=99")>
    <InlineData("?id=2")>
    Public Sub UnIdQueNoEsUnCalendarioLlevaAlInicioConElMensaje(ByVal aQuery As String)
        Dim N As New Navegador
        Dim Html As String = N.GetPagina("WFCalendario.aspx" & aQuery)
        Assert.EndsWith("/WFPrimerVistazo.aspx", N.UltimaUrl)
        Assert.Contains("alert('Error. Repositorio no válido');", Html)
        Assert.DoesNotContain("alert(", N.GetPagina("WFPrimerVistazo.aspx"))
    End Sub

    <Fact>
    Public Sub FechaVistaYCabeceraDeLaUrlYLaUltimaVistaTrasUnPostback()
        Dim N As New Navegador
        ' fecha is read as day/month/year, defview sets the first view and sc=1 hides the tabs.
        Dim Html As String = N.GetPagina("WFCalendario.aspx?id=1&fecha=15/03/2030&defview=month&sc=1")
        Assert.Contains("(1,20300315,(actVista?actVista:""month"")", Html)
        Assert.Contains("class=""PWTabs"" style=""display:none;""", Html)
        ' Without query values the page is back to today and agendaWeek, and a postback alone
        ' keeps that.
        Html = N.GetPagina("WFCalendario.aspx?id=1")
        Assert.Contains("(1," & Date.Today.ToString("yyyyMMdd") & ",(actVista?actVista:""agendaWeek"")", Html)
        Html = N.PostBack("WFCalendario.aspx?id=1", Html, New Dictionary(Of String, String) From {{"PWCalendario_ClickOnEvent", ""}})
        Assert.Contains("(1," & Date.Today.ToString("yyyyMMdd") & ",(actVista?actVista:""agendaWeek"")", Html)
        ' Shrd_Act stores a date and a view that the next postback uses in place of the defaults.
        N.Ajax("WFCalendario", "Shrd_Act", "1", "10/03/2030", "agendaDay")
        Html = N.PostBack("WFCalendario.aspx?id=1", Html, New Dictionary(Of String, String) From {{"PWCalendario_ClickOnEvent", ""}})
        Assert.Contains("(1,20300310,(actVista?actVista:""agendaDay"")", Html)
        N.Ajax("WFCalendario", "Shrd_Act", "1", "31/01/2030", "month")
        ' The stored day 31 is expected to become 28 in a month that has 28 days.
        Assert.Contains("defaultDate: moment(date).date(28),", CStr(CType(N.Ajax("WFCalendario", "Shrd_CargarCalendario", 1, 20300228, "month", "", False), Object())(2)))
    End Sub

    <Fact>
    Public Sub LosFiltrosCambianLosEventosYLosBloqueadosSeQuedan()
        Dim N As New Navegador
        Abrir(N, "month", Nothing)
        Dim Script As String = CambioDeFiltro(N, "1", False)
        Assert.DoesNotContain("Reunión semanal", Script)
        Assert.Contains("Curso de seguridad", Script)
        ' An empty filter id switches all filters: off leaves only the blocked filter's events,
        ' and on brings back every filter's events, including the one left out on load.
        Script = CambioDeFiltro(N, "", False)
        Assert.DoesNotContain("Curso de seguridad", Script)
        Assert.Contains("Fiesta local", Script)
        Script = CambioDeFiltro(N, "", True)
        Assert.Contains("Reunión semanal", Script)
        Assert.Contains("Cumpleaños de Luis", Script)
        Dim Anual As String = CStr(CType(N.Ajax("WFCalendario", "Shrd_CargaryearView", 1, Mes.AddMonths(1).Year), Object())(0))
        ' The year view has one block per month, and a day with an event next month carries that
        ' event's title.
        Assert.Equal(12, Regex.Matches(Anual, "class=""PWYearView_month""").Count)
        Assert.Matches("id=""cMiniDAY" & Mes.AddMonths(1).AddDays(11).ToString("yyyyMMdd") & """[^>]*title=""Vacaciones de Ana""", Anual)
    End Sub

    <Fact>
    Public Sub UnClicEnUnEventoEjecutaSuAccionYUnaSeleccionLoAniade()
        Dim N As New Navegador
        Dim Html As String = Nothing
        Dim Script As String = CStr(Abrir(N, "month", Html)(2))
        Dim Accion As String = Regex.Match(Script, "title: 'Reunión semanal'.*?action:'([^']*)'", RegexOptions.Singleline).Groups(1).Value
        Dim ConLaClaveDelCodigo As String = Nothing
        Try
            ' Decrypting with that bare key and an empty salt must not give back the plain action;
            ' a throw leaves Nothing, which passes too.
            ConLaClaveDelCodigo = cUtilCrypto.FastDecrypt(Accion, "RANDOMNUMBERcControlFullCalendar", "")
        Catch ex As Exception
        End Try
        Assert.NotEqual("MENSAJE|Reunión: Reunión semanal", ConLaClaveDelCodigo)
        Html = N.PostBack("WFCalendario.aspx?id=1", Html, New Dictionary(Of String, String) From {{"HiddenFielEvento", Accion}, {"PWCalendario_ClickOnEvent", ""}})
        Assert.Contains("alert('Reunión: Reunión semanal');", Html)

        CambioDeFiltro(N, "2", False)
        Dim Dia As String = Mes.AddDays(17).ToString("yyyyMMdd")
        Try
            ' A selection is sent as yyyyMMddHHmm start and end plus a filter id; 0900 to 1100 on
            ' the eighteenth adds a Vacaciones event, and the hidden filter list is expected back
            ' complete although filter 2 was switched off.
            Html = N.PostBack("WFCalendario.aspx?id=1", Html, New Dictionary(Of String, String) From {
                {"HiddenFieSelectFini", Dia & "0900"}, {"HiddenFieSelectFfin", Dia & "1100"}, {"HiddenFieSelectTipo", "2"}, {"PWCalendario_Select", ""}})
            Assert.Contains("alert('Vacaciones: Vacaciones');", Html)
            Assert.Contains("name=""HiddenFieldFiltros"" value=""1,2,3,4""", Html)
            Script = CStr(CType(N.Ajax("WFCalendario", "Shrd_CargarCalendario", 1, CInt(Dia), "month", "", False), Object())(2))
            ' JavaScript Date months count from 0, hence Mes.Month - 1.
            Assert.Contains("{ title: 'Vacaciones',   start: new Date(" & Mes.Year & "," & (Mes.Month - 1) & ",18,9,0),   end: new Date(" & Mes.Year & "," & (Mes.Month - 1) & ",18,11,0)", Script)
        Finally
            BaseDelSitio().Ejecutar("DELETE FROM ACTIVIDADES WHERE TITULO='Vacaciones'")
        End Try
    End Sub

    <Fact>
    Public Sub UnMesYUnAnioDanLosEventosDeLosFiltrosMostradosYMarcanSusDias()
        Dim Com As New cComunArea(BaseNueva(), "00000001R")
        For Each Fila As Object() In {New Object() {1, "2030-03-04 10:00:00", "2030-03-04 11:00:00", "T"}, New Object() {4, "2030-03-05 00:00:00", Nothing, "A"},
                New Object() {2, "2030-02-27 09:00:00", "2030-03-02 18:00:00", "L"}, New Object() {2, "2030-02-10 00:00:00", "2030-02-26 00:00:00", "P"},
                New Object() {5, "2030-03-06 00:00:00", Nothing, "C"}, New Object() {1, "2030-07-01 10:00:00", Nothing, "J"}}
            Com.BaseDatos.Ejecutar("INSERT INTO ACTIVIDADES (IDFILTRO, FECHA, FECHAFIN, TITULO) VALUES (@p0, @p1, @p2, @p3)", Fila)
        Next
        Com.BaseDatos.Ejecutar("INSERT INTO CALENDARIO_DIAS (IDREPOSITORIO, FECHA, TOOLTIP, RGB_FONDO) VALUES (1, '2030-03-04', '¬Cierre', '#ff0')")
        Dim Cal As cCalendario = CType(Com.RepositorioXId("1"), cCalendario)
        ' Filter 5 is not in the enabled list, so its event on the sixth is never loaded.
        Assert.Equal("1,2,3,4", Cal.strListaIdFiltrosHabilitados)
        Assert.Equal(2, Cal.Filtros_Con_Permiso_Aniadir.Count)
        Cal.CargarCalendarioXFecha(#3/15/2030#, False)
        Dim Uno = Function(aDia As Date) CType(Cal.Eventos(aDia)(1), cCalendarioEvento)
        ' An event whose end falls on the same day counts its duration without being long; one
        ' without an end is neither; one spanning days is long.
        Assert.True(Uno(#3/4/2030#).TenerEncuentaLaDuracion And Not Uno(#3/4/2030#).LongEvent)
        Assert.False(Uno(#3/5/2030#).TenerEncuentaLaDuracion Or Uno(#3/5/2030#).LongEvent)
        Assert.True(Uno(#2/27/2030#).LongEvent)
        ' The event ending on the twenty-sixth is expected under the twenty-fifth, and a multi-day
        ' event gives its title as the tooltip of a day it covers.
        Assert.Equal("P", Uno(#2/25/2030#).Titulo)
        Assert.False(Cal.Eventos.ContainsKey(#3/6/2030#))
        Assert.Equal("L", Cal.Dias(#3/2/2030#).Tooltip)
        ' A CALENDARIO_DIAS row sets the day's background and keeps its tooltip with the ¬ mark; a
        ' day with neither an event nor a row has no entry.
        Assert.Equal("#ff0", Cal.Dias(#3/4/2030#).Color.RGBFondo)
        Assert.Equal("¬Cierre", Cal.Dias(#3/4/2030#).Tooltip)
        Assert.False(Cal.Dias.ContainsKey(#3/3/2030#))

        ' Disabling filter 1 only takes effect when the second argument is True; ReiniciaFiltros
        ' undoes it before the whole year is loaded.
        CType(Cal.Filtros("1"), cCalendarioFiltro).Deshabilitado = True
        Cal.CargarCalendarioXFecha(#3/20/2030#, False)
        Assert.True(Cal.Eventos.ContainsKey(#3/4/2030#))
        Cal.CargarCalendarioXFecha(#3/20/2030#, True)
        Assert.False(Cal.Eventos.ContainsKey(#3/4/2030#))
        Cal.ReiniciaFiltros()
        Cal.CargarCalendarioXYear(2030, False)
        Assert.Equal("J", Uno(#7/1/2030#).Titulo)
    End Sub

    <Fact>
    Public Sub LaAccionCifradaVuelveYElAltaSoloConFiltroYFechasValidos()
        Const Clave As String = "RANDOMNUMBERcControlFullCalendar"
        Dim Accion As String = "MENSAJE|Reunión: O'Brien" & vbCrLf & vbCrLf & "otra|a|b"
        Dim Cifrada As String = cUtilCrypto.FastEncrypt(Accion, Clave, "")
        ' A random IV is generated on each call, so two encryptions of the same text differ while
        ' both decrypt to it.
        Assert.NotEqual(Cifrada, cUtilCrypto.FastEncrypt(Accion, Clave, ""))
        Assert.Equal(Accion, cUtilCrypto.FastDecrypt(Cifrada, Clave, ""))
        ' Functions are separated by a blank line; the text before the first bar becomes the
        ' upper-cased name, and the rest, bars included, becomes its argument.
        Dim Funciones = New cCalculoAccionResultados(Nothing, Accion).Funciones
        Assert.Equal({"MENSAJE", "Reunión: O'Brien"}, Funciones(0))
        Assert.Equal({"OTRA", "a|b"}, Funciones(1))

        Dim Com As New cComunArea(BaseNueva(), "00000001R")
        Dim Cal As cCalendario = CType(Com.RepositorioXId("1"), cCalendario)
        ' No add permission (filter 4), an end without minutes and an unknown filter all give
        ' Nothing; once filter 5 may add, a valid selection inserts one row with contract 1 and
        ' the times in FORMATO_FECHA, and returns no functions.
        Assert.Null(Cal.EjecutarAccionSelect("203003040900", "203003041100", "4"))
        Assert.Null(Cal.EjecutarAccionSelect("203003040900", "2030030411", "1"))
        Assert.Null(Cal.EjecutarAccionSelect("203003040900", "203003041100", "9"))
        CType(Cal.Filtros("5"), cCalendarioFiltro).PermiteAniadirEventos = True
        Assert.Empty(Cal.EjecutarAccionSelect("203003040900", "203003041100", "5").Funciones)
        Assert.Equal(1L, CLng(Com.BaseDatos.Escalar("SELECT COUNT(*) FROM ACTIVIDADES WHERE IDFILTRO=5 AND FECHA='2030-03-04 09:00:00' AND FECHAFIN='2030-03-04 11:00:00' AND CONTRATO=1 AND TITULO='Cumpleaños'")))
    End Sub
End Class
