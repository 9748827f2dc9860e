Namespace _Apunte

    ''' <summary>
    ''' The session's common area: who the user is, the database, the settings, the translations
    ''' and the repositories the user may open. PrepararPagina_ keeps one per session, so state that
    ''' hangs from it (a calendar's filters, for instance) lasts across requests.
    ''' </summary>
    <Serializable()> _
    Public Class cComunArea
        Public Const SESION As String = "cComunArea"

        Public MiDNI As String = String.Empty
        Public MiNombre As String = String.Empty
        Public MiContratoId As Integer
        Public MiPersonalId As Integer
        Public MiIdioma As String = "es"
        Public SUPERADMINISTRADOR As Boolean = False
        Public Traducir As String = String.Empty

        Private ReadOnly pBaseDatos As cBasedatos
        Private pRepositorios As Collection
        Private pEmpleado As cEmpleado
        Private pTraducciones As Dictionary(Of String, String)

        ''' <summary>An unknown DNI leaves the area anonymous: no repositories, no employee.</summary>
        Public Sub New(ByVal aBaseDatos As cBasedatos, ByVal aDNI As String)
            pBaseDatos = aBaseDatos
            pEmpleado = New cEmpleado(Me)
            Dim Fila As DataRow = pEmpleado.FilaXDNI(aDNI)
            If Fila Is Nothing Then Exit Sub
            MiDNI = pEmpleado.DNI
            MiNombre = pEmpleado.NombreCompleto
            MiContratoId = pEmpleado.IDContrato
            With Fila
                MiPersonalId = CInt(.Item("IDPERSONAL"))
                MiIdioma = CStr(.Item("IDIOMA"))
                SUPERADMINISTRADOR = CInt(.Item("SUPERADMINISTRADOR")) <> 0
            End With
        End Sub

        Public ReadOnly Property BaseDatos() As cBasedatos
            Get
                Return pBaseDatos
            End Get
        End Property

        Public Sub Reabrir()
            pBaseDatos.Abrir()
        End Sub

#Region "Traducciones"
        ''' <summary>
        ''' "¬text" is a literal to translate into the user's language; other text is data and
        ''' comes back as it is. A quoted, comma-separated list is translated item by item when the
        ''' whole list has no translation, and keeps its shape, because callers Split it.
        ''' </summary>
        Public Function GetWord(ByVal aTexto As String, Optional ByVal aNoUsado As Object = Nothing) As String
            If aTexto Is Nothing OrElse Not aTexto.StartsWith("¬") Then Return aTexto
            Dim Texto As String = aTexto.Substring(1)
            If Traducciones.ContainsKey(Texto) Then Return Traducciones(Texto)
            If Not Texto.StartsWith("""") Then Return Texto
            Dim Partes() As String = Texto.Split(","c)
            For i As Integer = 0 To Partes.Length - 1
                Dim Parte As String = Partes(i).Trim.Trim(""""c)
                If Traducciones.ContainsKey(Parte) Then Parte = Traducciones(Parte)
                Partes(i) = """" & Parte & """"
            Next
            Return String.Join(",", Partes)
        End Function

        Private ReadOnly Property Traducciones() As Dictionary(Of String, String)
            Get
                If pTraducciones Is Nothing Then
                    pTraducciones = New Dictionary(Of String, String)
                    For Each Fila As DataRow In pBaseDatos.Consulta("SELECT TEXTO, TRADUCCION FROM TRADUCCIONES WHERE IDIOMA=@p0", MiIdioma).Rows
                        pTraducciones(CStr(Fila("TEXTO"))) = CStr(Fila("TRADUCCION"))
                    Next
                End If
                Return pTraducciones
            End Get
        End Property
#End Region

#Region "Configuración"
        ''' <summary>Nothing when the key is not set, so each accessor can apply its own default.</summary>
        Private Function ValorConfig(ByVal aClave As String) As String
            Dim Valor As Object = pBaseDatos.Escalar("SELECT VALOR FROM CONFIGURACION WHERE CLAVE=@p0", aClave)
            If Valor Is Nothing OrElse Valor Is DBNull.Value Then Return Nothing
            Return CStr(Valor)
        End Function

        Public Function Habilitado(ByVal aClave As String) As Boolean
            Return Str2Bool(ValorConfig(aClave), False)
        End Function

        Public Function EsVisible(ByVal aClave As String) As Boolean
            Return Str2Bool(ValorConfig(aClave), True)
        End Function

        Public Function Get_ConfigValue1(ByVal aClave As String) As Boolean
            Return Habilitado(aClave)
        End Function

        Public Function Get_ConfigValue2(ByVal aClave As String) As String
            Return Get_ConfigValue2String(aClave, String.Empty)
        End Function

        Public Function Get_ConfigValue2String(ByVal aClave As String, ByVal aDefecto As String) As String
            Return If(ValorConfig(aClave), aDefecto)
        End Function

        Public Function Get_ConfigValue2DoubleValue(ByVal aClave As String, ByVal aDefecto As Double) As Double
            Dim Valor As Double
            If Double.TryParse(ValorConfig(aClave), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Valor) Then Return Valor
            Return aDefecto
        End Function
#End Region

#Region "Repositorios"
        ''' <summary>The enabled repositories the user may open, keyed by id; Nothing for an anonymous user.</summary>
        Public ReadOnly Property RepositoriosTodos() As Collection
            Get
                If pRepositorios Is Nothing AndAlso Not IsNull(MiDNI) Then
                    pRepositorios = New Collection
                    For Each Fila As DataRow In pBaseDatos.Consulta("SELECT R.ID, R.NOMBRE, R.TITULO_EXTENDIDO, R.TIPO FROM REPOSITORIOS R JOIN REPOSITORIOS_EMPLEADOS P ON P.IDREPOSITORIO=R.ID WHERE P.DNI=@p0 AND R.HABILITADO<>0 ORDER BY R.ORDEN, R.ID", MiDNI).Rows
                        Dim Rep As cRepositorio = cRepositorio.Crear(Me, Fila)
                        pRepositorios.Add(Rep, Rep.Id)
                    Next
                End If
                Return pRepositorios
            End Get
        End Property

        Public Function RepositorioXId(ByVal aId As String, Optional ByVal aNoUsado As Object = Nothing) As cRepositorio
            If IsNull(aId) OrElse RepositoriosTodos Is Nothing OrElse Not RepositoriosTodos.Contains(aId) Then Return Nothing
            Return CType(RepositoriosTodos(aId), cRepositorio)
        End Function
#End Region

        Public ReadOnly Property MiEmpleadoObject() As cEmpleado
            Get
                Return pEmpleado
            End Get
        End Property

        ''' <summary>Internet Explorer 8 or older, which only handles fullCalendar's basic views.</summary>
        Public ReadOnly Property EsExplorer8() As Boolean
            Get
                Dim Version As Integer = cUtilMisc.VersionExplorer(HttpContext.Current.Request.UserAgent)
                Return Version > 0 AndAlso Version <= 8
            End Get
        End Property

    End Class

End Namespace
