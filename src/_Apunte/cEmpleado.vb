Namespace _Apunte

    ''' <summary>An employee, and the employees who depend on him (EMPLEADOS.DNI_RESPONSABLE).</summary>
    <Serializable()> _
    Public Class cEmpleado
        Public DNI As String = String.Empty
        Public NombreCompleto As String = String.Empty
        Public IDContrato As Integer
        Private ReadOnly pCom As cComunArea

        Public Sub New(ByVal aCom As cComunArea)
            pCom = aCom
        End Sub

        Public Function LoadXDNI(ByVal aDNI As String) As Boolean
            Return FilaXDNI(aDNI) IsNot Nothing
        End Function

        ''' <summary>Loads the employee and gives his whole row, for what the common area takes from it besides; Nothing for an unknown DNI.</summary>
        Friend Function FilaXDNI(ByVal aDNI As String) As DataRow
            Dim Filas As DataTable = pCom.BaseDatos.Consulta("SELECT * FROM EMPLEADOS WHERE DNI=@p0", aDNI)
            If Filas.Rows.Count = 0 Then Return Nothing
            Cargar(Filas.Rows(0))
            Return Filas.Rows(0)
        End Function

        Private Sub Cargar(ByVal aFila As DataRow)
            DNI = CStr(aFila("DNI"))
            NombreCompleto = (CStr(aFila("NOMBRE")) & " " & CStr(aFila("APELLIDOS"))).Trim
            IDContrato = CInt(aFila("IDCONTRATO"))
        End Sub

        ''' <summary>
        ''' The direct dependants, or Nothing when there are none. The three flags are the
        ''' caller's options; only direct dependants are kept in this database.
        ''' </summary>
        Public Function EmpleadosDependientes(ByVal aOpcion1 As Boolean, ByVal aOpcion2 As Boolean, ByVal aOpcion3 As Boolean) As Collection
            Dim Filas As DataTable = pCom.BaseDatos.Consulta("SELECT DNI, NOMBRE, APELLIDOS, IDCONTRATO FROM EMPLEADOS WHERE DNI_RESPONSABLE=@p0", DNI)
            If Filas.Rows.Count = 0 Then Return Nothing
            Dim Lista As New Collection
            For Each Fila As DataRow In Filas.Rows
                Dim Empleado As New cEmpleado(pCom)
                Empleado.Cargar(Fila)
                Lista.Add(Empleado, Empleado.DNI)
            Next
            Return Lista
        End Function
    End Class

End Namespace
