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

    ''' <summary>A form on a page, with its catalog.</summary>
    Public Class cControlFormulario
        Public Catalogo As cCatalogFormularioDePalo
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
            Return New cControlFormulario With {.Catalogo = aCatalogo}
        End Function
    End Class

    Public Class cUtilModal
        ''' <summary>
        ''' The opaque and modal layers start hidden on every response: the page's script shows them
        ''' (the calendar's type selector) and hides them again. The other arguments serve real forms.
        ''' </summary>
        Public Shared Sub GestionDeCamposModales(ByVal aModal As HtmlGenericControl, ByVal aOpaca As HtmlGenericControl, ByVal aIndicativo As HtmlInputHidden,
                ByVal aPagina As Page, ByVal aControlesOcultos As Collection, ByVal aFormulario As cControlFormulario)
            aModal.Style("display") = "none"
            aOpaca.Style("display") = "none"
        End Sub
    End Class

End Namespace
