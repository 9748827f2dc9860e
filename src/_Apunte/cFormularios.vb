Namespace _Apunte

    ''' <summary>
    ''' The form catalog of a page that has no form of its own: it only carries the common area, so
    ''' the header's launcher buttons and the actions of results have a form to run in.
    ''' </summary>
    <Serializable()> _
    Public Class cCatalogFormularioDePalo
        Public MiCom As cComunArea

        Public Sub New(ByVal aCom As cComunArea)
            MiCom = aCom
        End Sub
    End Class

    ''' <summary>A form on a page: its catalog, the element that holds it and its "touched" field.</summary>
    Public Class cControlFormulario
        Public Catalogo As cCatalogFormularioDePalo
        Public Contenedor As HtmlGenericControl
        Public Pagina As Page
        Public Tocado As HiddenField
    End Class

    Public Class cUtilForm
        ''' <summary>
        ''' Builds the hidden, empty form (a div with the given id inside the container). The other
        ''' flags and the last two arguments are options of real forms, which these pages don't use.
        ''' </summary>
        Public Shared Function CrearControlFormulario_(ByVal aCatalogo As cCatalogFormularioDePalo, ByVal aContenedor As HtmlGenericControl, ByVal aPagina As Page,
                ByVal aOpcion1 As Boolean, ByVal aId As String, ByVal aTocado As HiddenField,
                ByVal aOpcion2 As Boolean, ByVal aOpcion3 As Boolean, ByVal aOpcion4 As Boolean, ByVal aOpcion5 As Boolean,
                ByVal aOpcion6 As Object, ByVal aOpcion7 As Object) As cControlFormulario
            Dim Div As New HtmlGenericControl("div")
            Div.ID = aId
            aContenedor.Controls.Add(Div)
            Return New cControlFormulario With {.Catalogo = aCatalogo, .Contenedor = Div, .Pagina = aPagina, .Tocado = aTocado}
        End Function
    End Class

    Public Class cUtilModal
        ''' <summary>
        ''' Shows the opaque and modal layers while the page says a modal is open ("1" in the
        ''' indicator), hiding the controls listed meanwhile; otherwise both layers stay hidden.
        ''' </summary>
        Public Shared Sub GestionDeCamposModales(ByVal aModal As HtmlGenericControl, ByVal aOpaca As HtmlGenericControl, ByVal aIndicativo As HtmlInputHidden,
                ByVal aPagina As Page, ByVal aControlesOcultos As Collection, ByVal aFormulario As cControlFormulario)
            Dim Abierto As Boolean = (aIndicativo.Value = "1")
            For Each Capa As HtmlGenericControl In New HtmlGenericControl() {aModal, aOpaca}
                Capa.Style("display") = If(Abierto, "block", "none")
            Next
            If aControlesOcultos Is Nothing Then Exit Sub
            For Each IdControl As String In aControlesOcultos
                Dim Control As HtmlControl = TryCast(aPagina.FindControl(IdControl), HtmlControl)
                If Control IsNot Nothing Then Control.Style("visibility") = If(Abierto, "hidden", "visible")
            Next
        End Sub
    End Class

End Namespace
