Partial Public Class WFPrimerVistazoForm

    ''' <summary>
    ''' What the page keeps in Session("PrimerVistazoForm2" &amp; id) between requests: the tree
    ''' model, its nodes, the items the frame's pages look up, the employee filter and the frame.
    ''' The root exists from the start, because a first GET reads it before loading anything.
    ''' </summary>
    <Serializable()> _
    Protected Class cWFPrimerVistazoFormAux_
        Inherits cAuxPage_
        Public IdDNIPrimerVistazo As String = String.Empty
        Public pArbolPrimerVistazo As cPrimerVistazo
        ''' <summary>The attributes by node key; WFListaActividades reads it from Session.</summary>
        Public ArbolCollection As Collection
        Public FalsoArbol As New cMemoriaNodoPrimervistazo(Nothing, True)
        Public UrlIframe As String = String.Empty
        Public Aux_SelectedValueOld As String = String.Empty
        Public pHidden_IndicativoModal As String = String.Empty
    End Class

End Class
