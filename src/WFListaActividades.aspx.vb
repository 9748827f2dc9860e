''' <summary>
''' The activities of a first-look node (Id): the attribute that the first-look page keeps under
''' the node's key in Session("paux.ArbolCollection" &amp; IdRep), its condition run over them.
''' </summary>
Public Class WFListaActividades
    Inherits System.Web.UI.Page
    Protected Const SELECT_ACTIVIDADES As String = "SELECT FECHA AS Fecha, TITULO AS Actividad, DESCRIPCION AS Descripción FROM ACTIVIDADES"
    Protected WithEvents Lista As GridView
    Protected pCom As cComunArea

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim Preferencias As cPreferenciasDeUsuario = Nothing
        pCom = PrepararPagina_(Me, Preferencias, False, Nothing, False)
        Lista.DataSource = Filas()
        Lista.DataBind()
    End Sub

    Protected Overridable Function Filas() As DataTable
        Dim Atributos As Collection = Session("paux.ArbolCollection" & Request.QueryString("IdRep"))
        Dim Id As String = Request.QueryString("Id")
        If Atributos Is Nothing OrElse Not Atributos.Contains(Id) Then Return Nothing
        Dim Atributo As cPrimerVistazoAtributo = Atributos(Id)
        Return pCom.BaseDatos.Consulta(SELECT_ACTIVIDADES & Atributo.SqlCond & Atributo.SqlOrden, Atributo.Parametros.ToArray)
    End Function

    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        SalirDeLaPagina(pCom, Session)
    End Sub
End Class
