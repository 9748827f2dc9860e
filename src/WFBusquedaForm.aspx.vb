''' <summary>The activities of the user's contract that the saved search IDB finds.</summary>
Public Class WFBusquedaForm
    Inherits WFListaActividades

    Protected Overrides Function Filas() As DataTable
        Dim Condicion As Object = pCom.BaseDatos.Escalar("SELECT CONDICION FROM BUSQUEDAS WHERE ID=@p0", Request.QueryString("IDB"))
        If Condicion Is Nothing Then Return Nothing
        Return pCom.BaseDatos.Consulta(SELECT_ACTIVIDADES & " WHERE CONTRATO=@p0 AND (" & CStr(Condicion) & ") ORDER BY FECHA DESC", pCom.MiContratoId)
    End Function
End Class
