' Small stand-in for the outside Ajax.NET library, written for this project's calls only
' (RegisterTypeForAjax, <AjaxMethod> on Public Shared methods, synchronous calls from the browser).
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Text
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Web.SessionState

Namespace Ajax

    ''' <summary>Kept so the callers' attributes compile unchanged; the handler always has read/write session.</summary>
    Public Enum HttpSessionStateRequirement
        None
        Read
        ReadWrite
    End Enum

    ''' <summary>Marks the only methods the browser may call, so the handler never runs anything else.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class AjaxMethodAttribute
        Inherits Attribute

        Public Sub New(requirement As HttpSessionStateRequirement)
            Me.Requirement = requirement
        End Sub

        Public ReadOnly Property Requirement As HttpSessionStateRequirement
    End Class

    Public Class Utility
        ''' <summary>
        ''' Gives the page a JavaScript object named like the type, whose functions post to the handler
        ''' and return {value: ...} or {error: ...} synchronously, as the page's scripts expect.
        ''' </summary>
        Public Shared Sub RegisterTypeForAjax(t As Type, page As System.Web.UI.Page)
            Dim url As String = "ajax/" & t.FullName & "," & t.Assembly.GetName().Name & ".ashx"
            Dim js As New StringBuilder()
            js.Append("var " & t.Name & " = (function (u) {" & vbLf)
            js.Append(" function c(m, a) { var x = new XMLHttpRequest(); x.open('POST', u + '?method=' + m, false);" & vbLf)
            js.Append("  x.setRequestHeader('Content-Type', 'application/json; charset=utf-8');" & vbLf)
            js.Append("  x.send(JSON.stringify(Array.prototype.slice.call(a)));" & vbLf)
            js.Append("  try { return JSON.parse(x.responseText); } catch (e) { return { error: 'HTTP ' + x.status }; } }" & vbLf)
            js.Append(" return {")
            Dim sep As String = ""
            For Each m As MethodInfo In AjaxMethods(t)
                js.Append(sep & vbLf & "  " & m.Name & ": function () { return c('" & m.Name & "', arguments); }")
                sep = ","
            Next
            js.Append(vbLf & " };" & vbLf & "})('" & url & "');" & vbLf)
            page.ClientScript.RegisterClientScriptBlock(GetType(Utility), "Ajax." & t.FullName, js.ToString(), True)
        End Sub

        Friend Shared Function AjaxMethods(t As Type) As IEnumerable(Of MethodInfo)
            Return t.GetMethods(BindingFlags.Public Or BindingFlags.Static).
                Where(Function(m) m.IsDefined(GetType(AjaxMethodAttribute), False))
        End Function
    End Class

    ''' <summary>
    ''' Answers ajax/&lt;Type,Assembly&gt;.ashx?method=Name. It is the handler itself (the name is the one
    ''' web.config uses); IRequiresSessionState is here because the called methods read HttpContext.Current.Session.
    ''' </summary>
    Public Class PageHandlerFactory
        Implements IHttpHandler, IRequiresSessionState

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim json As New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}
            Dim answer As New Dictionary(Of String, Object)
            Try
                Dim typeName As String = Path.GetFileNameWithoutExtension(context.Request.FilePath)
                Dim t As Type = Type.GetType(typeName, False)
                If t Is Nothing Then Throw New ArgumentException("Unknown type " & typeName)
                Dim name As String = context.Request.QueryString("method")
                Dim m As MethodInfo = Utility.AjaxMethods(t).FirstOrDefault(Function(x) x.Name = name)
                If m Is Nothing Then Throw New ArgumentException("Unknown Ajax method " & name)

                Dim body As String
                Using r As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                    body = r.ReadToEnd()
                End Using
                Dim given As Object() = If(String.IsNullOrWhiteSpace(body), New Object() {}, DirectCast(json.DeserializeObject(body), Object()))
                Dim params As ParameterInfo() = m.GetParameters()
                Dim args(params.Length - 1) As Object
                For i As Integer = 0 To params.Length - 1
                    args(i) = ToParameter(If(i < given.Length, given(i), Nothing), params(i).ParameterType)
                Next
                answer("value") = m.Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                answer("error") = ex.InnerException.Message
            Catch ex As Exception
                answer("error") = ex.Message
            End Try
            context.Response.ContentType = "application/json; charset=utf-8"
            context.Response.ContentEncoding = Encoding.UTF8
            context.Response.Write(json.Serialize(answer))
        End Sub

        ''' <summary>JS sends null for unset values: Nothing for a String, the type's default for Integer/Boolean.</summary>
        Private Shared Function ToParameter(v As Object, target As Type) As Object
            If v Is Nothing OrElse (target.IsValueType AndAlso TypeOf v Is String AndAlso CStr(v) = "") Then
                Return If(target.IsValueType, Activator.CreateInstance(target), Nothing)
            End If
            Return Convert.ChangeType(v, target, CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
