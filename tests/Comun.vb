Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A browser session against the running site (SITIO_URL, http://127.0.0.1:8080/ by default):
''' cookies kept, postbacks sent with the page's hidden fields, Ajax called as the page's script does.
''' </summary>
Public Class Navegador
    Public Shared ReadOnly Property Sitio() As String
        Get
            Return If(Environment.GetEnvironmentVariable("SITIO_URL"), "http://127.0.0.1:8080/")
        End Get
    End Property

    Private ReadOnly Galletas As New CookieContainer
    Public UltimaUrl As String

    Public Function GetPagina(ByVal aRuta As String) As String
        Return Enviar(aRuta, Nothing, Nothing)
    End Function

    ''' <summary>Posts the form of a page back with its hidden fields, as a click on a button does.</summary>
    Public Function PostBack(ByVal aRuta As String, ByVal aHtml As String, ByVal aCampos As IDictionary(Of String, String)) As String
        Dim Datos As New Dictionary(Of String, String)
        For Each M As Match In Regex.Matches(aHtml, "<input[^>]*type=""hidden""[^>]*>")
            Dim Nombre As Match = Regex.Match(M.Value, "name=""([^""]*)""")
            Dim Valor As Match = Regex.Match(M.Value, "value=""([^""]*)""")
            If Nombre.Success Then Datos(Nombre.Groups(1).Value) = WebUtility.HtmlDecode(If(Valor.Success, Valor.Groups(1).Value, ""))
        Next
        For Each Par In aCampos
            Datos(Par.Key) = Par.Value
        Next
        Dim Cuerpo As String = String.Join("&", Datos.Select(Function(P) Uri.EscapeDataString(P.Key) & "=" & Uri.EscapeDataString(P.Value)))
        Return Enviar(aRuta, Cuerpo, "application/x-www-form-urlencoded")
    End Function

    ''' <summary>Calls an Ajax method of a page type as the registered script does; gives "value".</summary>
    Public Function Ajax(ByVal aTipo As String, ByVal aMetodo As String, ByVal ParamArray aArgumentos() As Object) As Object
        Dim Json As New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
        Dim Respuesta = CType(Json.DeserializeObject(Enviar("ajax/" & aTipo & ",App.ashx?method=" & aMetodo, Json.Serialize(aArgumentos), "application/json; charset=utf-8")), Dictionary(Of String, Object))
        If Respuesta.ContainsKey("error") Then Throw New InvalidOperationException(CStr(Respuesta("error")))
        Return Respuesta("value")
    End Function

    Private Function Enviar(ByVal aRuta As String, ByVal aCuerpo As String, ByVal aTipo As String) As String
        Dim Peticion As HttpWebRequest = CType(WebRequest.Create(Sitio & aRuta), HttpWebRequest)
        Peticion.CookieContainer = Galletas
        Peticion.UserAgent = "Mozilla/5.0 (X11; Linux x86_64) Pruebas/1.0"
        If aCuerpo IsNot Nothing Then
            Peticion.Method = "POST"
            Peticion.ContentType = aTipo
            Dim Bytes As Byte() = Encoding.UTF8.GetBytes(aCuerpo)
            Using Flujo As Stream = Peticion.GetRequestStream()
                Flujo.Write(Bytes, 0, Bytes.Length)
            End Using
        End If
        Using Respuesta As HttpWebResponse = CType(Peticion.GetResponse(), HttpWebResponse), Lector As New StreamReader(Respuesta.GetResponseStream(), Encoding.UTF8)
            UltimaUrl = Respuesta.ResponseUri.ToString
            Return Lector.ReadToEnd()
        End Using
    End Function
End Class

''' <summary>The site's own database (src/App_Data/plan.db), for tests that change data and settings.</summary>
Public Module Datos
    Public Function BaseDelSitio() As cBasedatos
        Dim Carpeta As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data"))
        Return New cBasedatos("Data Source=" & Path.Combine(Carpeta, "plan.db") & ";Version=3")
    End Function

    ''' <summary>A fresh copy of the example database in a folder of its own, for the rule tests.</summary>
    Public Function BaseNueva() As cBasedatos
        Dim Origen As String = Path.GetDirectoryName(BaseDelSitio.Fichero)
        Dim Carpeta As String = Path.Combine(Path.GetTempPath, "plan-pruebas-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Carpeta)
        For Each Script As String In Directory.GetFiles(Origen, "*.sql")
            File.Copy(Script, Path.Combine(Carpeta, Path.GetFileName(Script)))
        Next
        Return New cBasedatos("Data Source=" & Path.Combine(Carpeta, "plan.db") & ";Version=3")
    End Function

    ''' <summary>Sets a setting (Nothing removes it).</summary>
    Public Sub Configurar(ByVal aBase As cBasedatos, ByVal aClave As String, ByVal aValor As String)
        aBase.Ejecutar("DELETE FROM CONFIGURACION WHERE CLAVE=@p0", aClave)
        If aValor IsNot Nothing Then aBase.Ejecutar("INSERT INTO CONFIGURACION (CLAVE, VALOR) VALUES (@p0, @p1)", aClave, aValor)
    End Sub
End Module
