Imports System.Globalization

Namespace _Apunte

    ''' <summary>
    ''' A calendar repository: its filters (the kinds of event, which the user shows or hides) and
    ''' the events and marked days of the span loaded last. The instance lives in the session's
    ''' cComunArea, so the filter choice lasts across requests and Ajax calls until a fresh visit.
    ''' </summary>
    <Serializable()> _
    Public Class cCalendario
        Inherits cRepositorio

        ''' <summary>The colours (CSS values) or CSS class of a filter, its events and marked days.</summary>
        <Serializable()> _
        Public Class cColor
            Public RGBFondo As String = String.Empty
            Public RGBTexto As String = String.Empty
            Public RGBBorde As String = String.Empty
            Public CssClass As String = String.Empty

            Public ReadOnly Property isNull() As Boolean
                Get
                    Return String.IsNullOrEmpty(RGBFondo & RGBTexto & RGBBorde & CssClass)
                End Get
            End Property

            Friend Shared Function DesdeFila(ByVal aFila As DataRow) As cColor
                Return New cColor With {.RGBFondo = cBasedatos.Texto(aFila("RGB_FONDO")), .RGBTexto = cBasedatos.Texto(aFila("RGB_TEXTO")), .RGBBorde = cBasedatos.Texto(aFila("RGB_BORDE"))}
            End Function
        End Class

        ''' <summary>A day the mini calendar marks: the colour it is drawn with and what its tooltip says.</summary>
        <Serializable()> _
        Public Class cCalendarioDia
            Public Color As cColor
            Public Tooltip As String
        End Class

        Public FechaInicio As Date
        ''' <summary>Days with events of the shown filters, and the days the calendar marks itself (CALENDARIO_DIAS).</summary>
        Public Dias As New Dictionary(Of Date, cCalendarioDia)
        ''' <summary>The events by the day they start (or the first loaded day, for those that began before).</summary>
        Public Eventos As New Dictionary(Of Date, Collection)
        Private pFiltros As Collection
        ''' <summary>The span loaded last ("M" and the month, or "Y" and the year), so a reload of it costs nothing.</summary>
        Private pCargado As String = String.Empty

        ''' <summary>Keyed by filter id; loaded on first use.</summary>
        Public ReadOnly Property Filtros() As Collection
            Get
                If pFiltros Is Nothing Then ReiniciaFiltros()
                Return pFiltros
            End Get
        End Property

        Public ReadOnly Property Filtros_Con_Permiso_Aniadir() As Collection
            Get
                Dim Lista As New Collection
                For Each Filtro As cCalendarioFiltro In Filtros
                    If Filtro.PermiteAniadirEventos Then Lista.Add(Filtro, Filtro.Id)
                Next
                Return Lista
            End Get
        End Property

        Public ReadOnly Property strListaIdFiltrosHabilitados() As String
            Get
                Dim Ids As New List(Of String)
                For Each Filtro As cCalendarioFiltro In Filtros
                    If Not Filtro.Deshabilitado Then Ids.Add(Filtro.Id)
                Next
                Return String.Join(",", Ids)
            End Get
        End Property

        ''' <summary>Back to the filters as the data defines them, each shown or not by default.</summary>
        Public Sub ReiniciaFiltros()
            pFiltros = New Collection
            For Each Fila As DataRow In MiCom.BaseDatos.Consulta("SELECT * FROM CALENDARIO_FILTROS WHERE IDREPOSITORIO=@p0 ORDER BY ORDEN, ID", Id).Rows
                Dim Filtro As New cCalendarioFiltro With {.Id = CStr(Fila("ID")), .Nombre = CStr(Fila("NOMBRE")), .Descripcion = cBasedatos.Texto(Fila("DESCRIPCION")),
                    .Bloqueado = CInt(Fila("BLOQUEADO")) <> 0, .Deshabilitado = CInt(Fila("DESHABILITADO")) <> 0,
                    .PermiteAniadirEventos = CInt(Fila("PERMITE_ANIADIR")) <> 0, .Accion = cBasedatos.Texto(Fila("ACCION")), .Color = cColor.DesdeFila(Fila)}
                Filtro.Color.CssClass = cBasedatos.Texto(Fila("CSS_CLASS"))
                pFiltros.Add(Filtro, Filtro.Id)
            Next
        End Sub

        Public Sub ReiniciaEventos()
            pCargado = String.Empty
            Dias.Clear()
            Eventos.Clear()
        End Sub

        ''' <summary>
        ''' The month of the date, with the days of its first and last weeks shown beside it: from the
        ''' Monday of its first week, the first day the calendars draw, which earlier events are filed under.
        ''' </summary>
        Public Sub CargarCalendarioXFecha(ByVal aFecha As Date, ByVal aForzar As Boolean)
            FechaInicio = aFecha
            Dim Primero As New Date(aFecha.Year, aFecha.Month, 1)
            Cargar("M" & Primero.ToString("yyyyMM"), Primero.AddDays(-((Primero.DayOfWeek + 6) Mod 7)), Primero.AddMonths(1).AddDays(7), aForzar)
        End Sub

        Public Sub CargarCalendarioXYear(ByVal aAnio As Integer, ByVal aForzar As Boolean)
            Dim Primero As New Date(aAnio, 1, 1)
            Cargar("Y" & aAnio, Primero.AddDays(-7), Primero.AddYears(1).AddDays(7), aForzar)
        End Sub

        ''' <summary>Loads the events of the shown filters that touch [aDesde, aHasta) and marks their days.</summary>
        Private Sub Cargar(ByVal aClave As String, ByVal aDesde As Date, ByVal aHasta As Date, ByVal aForzar As Boolean)
            If Not aForzar AndAlso aClave = pCargado Then Exit Sub
            ReiniciaEventos()
            pCargado = aClave
            For Each Fila As DataRow In MiCom.BaseDatos.Consulta("SELECT A.* FROM ACTIVIDADES A JOIN CALENDARIO_FILTROS F ON F.ID=A.IDFILTRO WHERE F.IDREPOSITORIO=@p0 AND datetime(A.FECHA)<@p1 AND datetime(COALESCE(A.FECHAFIN, A.FECHA))>=@p2 ORDER BY datetime(A.FECHA), A.ID", Id, aHasta, aDesde).Rows
                Dim Filtro As cCalendarioFiltro = CType(Filtros(CStr(Fila("IDFILTRO"))), cCalendarioFiltro)
                If Filtro.Deshabilitado Then Continue For
                Dim Titulo As String = CStr(Fila("TITULO"))
                Dim Evento As New cCalendarioEvento With {.Fecha = Fecha(Fila, "FECHA"), .Titulo = Titulo, .Descripcion = cBasedatos.Texto(Fila("DESCRIPCION")),
                    .Tooltip = MiCom.GetWord(Filtro.Nombre), .Evento = Filtro.Accion.Replace("[TITULO]", MiCom.GetWord(Titulo)), .Color = Filtro.Color}
                Evento.Fechafin = If(Fila("FECHAFIN") Is DBNull.Value, Evento.Fecha, Fecha(Fila, "FECHAFIN"))
                Evento.TenerEncuentaLaDuracion = Evento.Fechafin > Evento.Fecha
                Evento.LongEvent = Evento.Fechafin.Date > Evento.Fecha.Date
                Dim Dia As Date = If(Evento.Fecha < aDesde, aDesde, Evento.Fecha.Date)
                If Not Eventos.ContainsKey(Dia) Then Eventos.Add(Dia, New Collection)
                Eventos(Dia).Add(Evento)
                Do While Dia <= Evento.Fechafin AndAlso Dia < aHasta
                    Marcar(Dia, Filtro.Color, MiCom.GetWord(Titulo))
                    Dia = Dia.AddDays(1)
                Loop
            Next
            For Each Fila As DataRow In MiCom.BaseDatos.Consulta("SELECT * FROM CALENDARIO_DIAS WHERE IDREPOSITORIO=@p0 AND FECHA>=@p1 AND FECHA<@p2", Id, aDesde.ToString("yyyy-MM-dd"), aHasta.ToString("yyyy-MM-dd")).Rows
                Dias.Remove(Fecha(Fila, "FECHA"))
                Marcar(Fecha(Fila, "FECHA"), cColor.DesdeFila(Fila), CStr(Fila("TOOLTIP")))
            Next
        End Sub

        ''' <summary>A day with several events keeps the first colour and lists every title.</summary>
        Private Sub Marcar(ByVal aDia As Date, ByVal aColor As cColor, ByVal aTooltip As String)
            If Dias.ContainsKey(aDia) Then
                Dias(aDia).Tooltip &= " / " & aTooltip
            Else
                Dias.Add(aDia, New cCalendarioDia With {.Color = aColor, .Tooltip = aTooltip})
            End If
        End Sub

        ''' <summary>
        ''' A span selected in the week or day view ('YYYYMMDDHHmm' each) becomes an event of the filter,
        ''' stored under the name the user reads; the action to run is the new event's. Nothing when nothing was added.
        ''' </summary>
        Public Function EjecutarAccionSelect(ByVal aFini As String, ByVal aFfin As String, ByVal aIdFiltro As String) As cCalculoAccionResultados
            Dim Desde, Hasta As Date
            If IsNull(aIdFiltro) OrElse Not Filtros.Contains(aIdFiltro) Then Return Nothing
            Dim Filtro As cCalendarioFiltro = CType(Filtros(aIdFiltro), cCalendarioFiltro)
            If Not Filtro.PermiteAniadirEventos _
                OrElse Not Date.TryParseExact(aFini, "yyyyMMddHHmm", CultureInfo.InvariantCulture, DateTimeStyles.None, Desde) _
                OrElse Not Date.TryParseExact(aFfin, "yyyyMMddHHmm", CultureInfo.InvariantCulture, DateTimeStyles.None, Hasta) Then Return Nothing
            Dim Titulo As String = MiCom.GetWord(Filtro.Nombre)
            MiCom.BaseDatos.Ejecutar("INSERT INTO ACTIVIDADES (CONTRATO, FECHA, FECHAFIN, TITULO, IDFILTRO) VALUES (@p0, @p1, @p2, @p3, @p4)",
                MiCom.MiContratoId, Desde, Hasta, Titulo, Filtro.Id)
            Return New cCalculoAccionResultados(MiCom.BaseDatos, Filtro.Accion.Replace("[TITULO]", Titulo))
        End Function

        ''' <summary>Dates are stored as text, with or without the time.</summary>
        Private Shared Function Fecha(ByVal aFila As DataRow, ByVal aColumna As String) As Date
            Return Date.Parse(CStr(aFila(aColumna)), CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>A kind of event of a calendar: how it is drawn, and whether the user may hide it or add to it.</summary>
    <Serializable()> _
    Public Class cCalendarioFiltro
        Public Id As String
        Public Nombre As String
        Public Descripcion As String
        Public PermiteAniadirEventos As Boolean
        ''' <summary>Hidden by the user (or by default); a locked filter keeps what the data says.</summary>
        Public Deshabilitado As Boolean
        Public Bloqueado As Boolean
        Public Color As cCalendario.cColor
        ''' <summary>The action its events run when clicked; "[TITULO]" stands for the event's title.</summary>
        Public Accion As String
    End Class

    ''' <summary>An event as the calendar draws it; Fecha at 00:00 is an all-day event.</summary>
    <Serializable()> _
    Public Class cCalendarioEvento
        Public Fecha As Date
        Public Fechafin As Date
        ''' <summary>It ends on a later day.</summary>
        Public LongEvent As Boolean
        ''' <summary>It has an end, so it is drawn from start to end.</summary>
        Public TenerEncuentaLaDuracion As Boolean
        Public Titulo As String
        Public Descripcion As String
        Public Tooltip As String
        Public Evento As String
        Public Color As cCalendario.cColor
    End Class

End Namespace
