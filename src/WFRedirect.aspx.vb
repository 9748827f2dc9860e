''' <summary>
''' Sends the frame on to its "url" with the other parameters it received: callers do not encode
''' the inner url, so the parameters that follow it arrive here as this page's own.
''' </summary>
Public Class WFRedirect
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim Destino As String = Request.QueryString("url")
        For Each Clave As String In Request.QueryString.AllKeys
            If Clave = "url" Then Continue For
            Destino &= If(Destino.Contains("?"), "&", "?") & Clave & "=" & HttpUtility.UrlEncode(Request.QueryString(Clave))
        Next
        Response.Redirect(Destino)
    End Sub
End Class
