Namespace _Apunte

    ''' <summary>
    ''' Base of the per-page state that pages keep in Session between requests, so it and all it
    ''' holds are Serializable.
    ''' </summary>
    <Serializable()> _
    Public Class cAuxPage_
        Public pb_Com As cComunArea
        Public vSesionName As String = String.Empty
        Public Formulario As cCatalogFormularioDePalo
        ''' <summary>Ids of the controls hidden while the modal layer shows (cUtilModal).</summary>
        Public pControlesOcultosParaVisualizarCapaModal As New Collection

        ''' <summary>The state comes back from Session with its connection closed by SalirDeLaPagina.</summary>
        Public Sub ReabrirBD_()
            If pb_Com IsNot Nothing Then pb_Com.Reabrir()
        End Sub
    End Class

    ''' <summary>The user's page preferences; PrepararPagina_ hands one to each page.</summary>
    <Serializable()> _
    Public Class cPreferenciasDeUsuario
    End Class

    ''' <summary>How PrepararPagina_ is told to show the page's messages.</summary>
    Public Enum eTipoLiteral
        Normal = 0
        AlertaInconfundible = 1
    End Enum

End Namespace
