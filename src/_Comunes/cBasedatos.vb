Imports System.IO
Imports Mono.Data.Sqlite

Namespace _Comunes

    ''' <summary>
    ''' The project's data access over SQLite. The database file is created on first use from the
    ''' scripts that ship beside it (esquema.sql, then datos.sql), so a new checkout needs no setup.
    ''' Values always travel as parameters @p0, @p1… in the order given.
    ''' </summary>
    <Serializable()> _
    Public Class cBasedatos
        Public Const FORMATO_FECHA As String = "yyyy-MM-dd HH:mm:ss"
        Private Shared ReadOnly CandadoCreacion As New Object

        Private ReadOnly pCadenaConexion As String
        <NonSerialized()> Private pConexion As SqliteConnection

        Public Sub New(ByVal aCadenaConexion As String)
            pCadenaConexion = aCadenaConexion
        End Sub

        ''' <summary>The connection string named "Plan" in web.config, with |DataDirectory| resolved.</summary>
        Public Shared Function DesdeConfiguracion() As cBasedatos
            Dim Cadena As String = System.Configuration.ConfigurationManager.ConnectionStrings("Plan").ConnectionString
            Dim Datos As String = CStr(AppDomain.CurrentDomain.GetData("DataDirectory"))
            If IsNull(Datos) Then Datos = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
            Return New cBasedatos(Cadena.Replace("|DataDirectory|", Datos.TrimEnd("/"c, "\"c) & "/"))
        End Function

        Public ReadOnly Property Fichero() As String
            Get
                Return New SqliteConnectionStringBuilder(pCadenaConexion).DataSource
            End Get
        End Property

        Public Sub Abrir()
            If pConexion IsNot Nothing AndAlso pConexion.State = ConnectionState.Open Then Exit Sub
            SyncLock CandadoCreacion
                Dim Nueva As Boolean = Not File.Exists(Fichero)
                pConexion = New SqliteConnection(pCadenaConexion)
                pConexion.Open()
                If Nueva Then
                    Dim Carpeta As String = Path.GetDirectoryName(Path.GetFullPath(Fichero))
                    For Each Script As String In New String() {"esquema.sql", "datos.sql"}
                        Using Cmd As New SqliteCommand(File.ReadAllText(Path.Combine(Carpeta, Script)), pConexion)
                            Cmd.ExecuteNonQuery()
                        End Using
                    Next
                End If
            End SyncLock
        End Sub

        Public Sub Cerrar()
            If pConexion Is Nothing Then Exit Sub
            pConexion.Dispose()
            pConexion = Nothing
        End Sub

        ''' <summary>The database's clock, so that every page agrees on "today".</summary>
        Public ReadOnly Property Now() As Date
            Get
                Return Date.ParseExact(CStr(Escalar("SELECT strftime('%Y-%m-%d %H:%M:%S','now','localtime')")), FORMATO_FECHA, Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property

        Public Function Consulta(ByVal aSql As String, ByVal ParamArray aValores() As Object) As DataTable
            Dim Tabla As New DataTable
            Using Cmd As SqliteCommand = Comando(aSql, aValores), Lector As SqliteDataReader = Cmd.ExecuteReader()
                Tabla.Load(Lector)
            End Using
            Return Tabla
        End Function

        Public Function Ejecutar(ByVal aSql As String, ByVal ParamArray aValores() As Object) As Integer
            Using Cmd As SqliteCommand = Comando(aSql, aValores)
                Return Cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function Escalar(ByVal aSql As String, ByVal ParamArray aValores() As Object) As Object
            Using Cmd As SqliteCommand = Comando(aSql, aValores)
                Return Cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>A column that may be NULL, as text.</summary>
        Public Shared Function Texto(ByVal aValor As Object) As String
            Return If(IsDBNull(aValor), String.Empty, CStr(aValor))
        End Function

        ''' <summary>Dates go in as text in FORMATO_FECHA, which is how the scripts store them.</summary>
        Private Function Comando(ByVal aSql As String, ByVal aValores() As Object) As SqliteCommand
            Abrir()
            Dim Cmd As New SqliteCommand(aSql, pConexion)
            For i As Integer = 0 To aValores.Length - 1
                Dim Valor As Object = aValores(i)
                If TypeOf Valor Is Date Then Valor = CDate(Valor).ToString(FORMATO_FECHA, Globalization.CultureInfo.InvariantCulture)
                Cmd.Parameters.AddWithValue("@p" & i, If(Valor, DBNull.Value))
            Next
            Return Cmd
        End Function

    End Class

End Namespace
