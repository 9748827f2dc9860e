Imports System.Text

Namespace _Apunte

    ''' <summary>
    ''' Draws the first-look tree as nested lists for JSPrimerVistazo.js: a click on a name selects
    ''' the node through the page's postback; the toggle opens or closes a folder in the browser.
    ''' </summary>
    Public Class cContructorDeArbolParaPrimerVistazo
        ''' <summary>The hidden field in which the browser lists the folders opened or closed, "key:1;key:0;".</summary>
        Public Const CAMPO_EXPANSION As String = "ArbolExpansion"
        Private ReadOnly pIdRep As String
        Private ReadOnly pHtml As New StringBuilder

        Public Sub New(ByVal aIdRep As String)
            pIdRep = aIdRep
        End Sub

        ''' <summary>
        ''' What the user opened or closed since the last request is written into the nodes first,
        ''' so the state kept in Session, which a refresh copies, is what the user saw.
        ''' </summary>
        Public Sub ContruirArbol_(ByVal aArbol As cPrimerVistazo, ByVal aRaiz As cMemoriaNodoPrimervistazo)
            For Each Cambio As String In If(HttpContext.Current.Request.Form(CAMPO_EXPANSION), String.Empty).Split(";"c)
                Dim Partes() As String = Cambio.Split(":"c)
                If Partes.Length <> 2 Then Continue For
                Dim Nodo As cMemoriaNodoPrimervistazo = aRaiz.BuscarNodo(Partes(0))
                If Nodo IsNot Nothing Then Nodo.Expandido = (Partes(1) = "1")
            Next
            pHtml.Length = 0
            pHtml.Append("<input type=""hidden"" id=""" & CAMPO_EXPANSION & """ name=""" & CAMPO_EXPANSION & """ value="""" />")
            pHtml.Append("<ul id=""ArbolPrimerVistazo" & pIdRep & """ class=""PWArbol"">")
            AniadirHijos(aRaiz)
            pHtml.Append("</ul>")
        End Sub

        Private Sub AniadirHijos(ByVal aPadre As cMemoriaNodoPrimervistazo)
            For Each Nodo As cMemoriaNodoPrimervistazo In aPadre.chilNodes
                If Nodo.Ocultar Then Continue For
                Dim ConHijos As Boolean = Nodo.chilNodes.Count > 0
                Dim Clave As String = HttpUtility.HtmlAttributeEncode(Str2JavascriptParametro(Nodo.Clave, "'"))
                pHtml.Append("<li class=""PWArbolNodo" & If(ConHijos AndAlso Not Nodo.Expandido, " PWArbolCerrado", "") & If(Nodo.Selectedted_, " PWArbolSeleccionado", "") & """>")
                pHtml.Append(If(ConHijos, "<span class=""PWArbolConmutador"" onclick=""PV_Conmutar(this," & Clave & ")""></span>", "<span class=""PWArbolHoja""></span>"))
                If Not IsNull(Nodo.URLIcono) Then pHtml.Append("<img class=""PWArbolIcono"" alt="""" src=""" & Nodo.URLIcono & """ />")
                pHtml.Append("<a href=""#"" onclick=""return PV_Seleccionar(" & Clave & ")"">" & HttpUtility.HtmlEncode(Nodo.Texto).Replace(vbLf, "<br />") & "</a>")
                If Not IsNull(Nodo.Numero) Then pHtml.Append(" <span class=""PWArbolNumero"">(" & HttpUtility.HtmlEncode(Nodo.Numero) & ")</span>")
                If ConHijos Then
                    pHtml.Append("<ul>")
                    AniadirHijos(Nodo)
                    pHtml.Append("</ul>")
                End If
                pHtml.Append("</li>")
            Next
        End Sub

        Public Overrides Function ToString() As String
            Return pHtml.ToString
        End Function
    End Class

End Namespace
