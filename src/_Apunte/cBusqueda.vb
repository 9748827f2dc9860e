Namespace _Apunte

    ''' <summary>A saved search over a table: a condition over the activities, shown in the first-look tree.</summary>
    <Serializable()> _
    Public Class cBusqueda
        Public Id As String = String.Empty
        Public Texto As String = String.Empty
        ''' <summary>The folder it is shown under, if any.</summary>
        Public IdPrimerVistazoCarpeta As String = String.Empty

        ''' <summary>The searches of a repository ("": the general first look), in order.</summary>
        Public Shared Function BusquedasXTabla(ByVal aCom As cComunArea, ByVal aTabla As String, ByVal aIdRep As String) As Collection
            Dim Lista As New Collection
            For Each Fila As DataRow In aCom.BaseDatos.Consulta("SELECT ID, TEXTO, IFNULL(IDCARPETA,'') FROM BUSQUEDAS WHERE TABLA=@p0 AND IFNULL(IDREPOSITORIO,0)=@p1 ORDER BY ORDEN, ID", aTabla, CInt(Val(aIdRep))).Rows
                Lista.Add(New cBusqueda With {.Id = CStr(Fila(0)), .Texto = CStr(Fila(1)), .IdPrimerVistazoCarpeta = CStr(Fila(2))})
            Next
            Return Lista
        End Function
    End Class

    ''' <summary>Kinds of tree node drawn with a fixed icon; each value is the icon's id.</summary>
    Public Enum EnumTipoIcono
        RecursoDeCliente = 20
    End Enum

    Public Class cIconosArbol
        Public Shared Function Url(ByVal aTipo As EnumTipoIcono, ByVal aCom As cComunArea) As String
            Return cAppIco.UrlIcoXId(CInt(aTipo).ToString, aCom)
        End Function
    End Class

    ''' <summary>Closing an agenda form goes back to the page that opened it, which records itself here.</summary>
    Public Class cUtilcomportamientoAlCerrarAgenda
        Public Const SESION_ANTERIOR As String = "cUtilcomportamientoAlCerrarAgenda.Anterior"

        Public Shared Sub COMPORTAMIENTO_ALCERRAR_ANTERIOR_RegistrarPaginaenHistorico(ByVal aCom As cComunArea, ByVal aPagina As Page)
            aPagina.Session(SESION_ANTERIOR) = aPagina.Request.RawUrl
        End Sub
    End Class

End Namespace
