Namespace _Apunte

    ''' <summary>
    ''' The first-look tree of a repository ("" is the general one) as the database keeps it:
    ''' folders nest through their parent and hold attributes, each a condition over the
    ''' activities of one employee's contract, counted. It sits in the page's state in Session.
    ''' </summary>
    <Serializable()> _
    Public Class cPrimerVistazo
        Public IdRepositorio As String = String.Empty
        ''' <summary>A dependent employee whose activities are counted instead of the user's.</summary>
        Public EmpleadoAlt As cEmpleado
        ''' <summary>Every folder and attribute, by key.</summary>
        Public AllItems As New Collection
        Private pBase As New Collection
        Private ReadOnly pCom As cComunArea

        Public Sub New(ByVal aCom As cComunArea)
            pCom = aCom
        End Sub

        ''' <summary>The top items; unless the loaded ones are asked for, they are read again with fresh counts.</summary>
        Public Function BaseItems(ByVal aSoloCargados As Boolean) As Collection
            If Not aSoloCargados Then CargarPrimervistazo(pCom)
            Return pBase
        End Function

        ''' <summary>The items without a folder (or whose folder is not there), each folder holding its own in order.</summary>
        Public Function CargarPrimervistazo(ByVal aCom As cComunArea) As Collection
            AllItems = New Collection
            pBase = New Collection
            Dim Contrato As Integer = If(EmpleadoAlt Is Nothing, aCom.MiContratoId, EmpleadoAlt.IDContrato)
            ' CAST: DataTable.Load would take ID for a key and merge a folder and an attribute of the same id.
            Dim Filas As DataTable = aCom.BaseDatos.Consulta("SELECT 'C' AS TIPO, CAST(ID AS TEXT) AS ID, IDPADRE, NOMBRE, ICONO, ORDEN, NULL AS CONDICION, NULL AS ORDENACION, NULL AS IDBUSQUEDA FROM PRIMERVISTAZO_CARPETAS WHERE IFNULL(IDREPOSITORIO,0)=@p0 " &
                "UNION ALL SELECT 'A', CAST(ID AS TEXT), IDCARPETA, NOMBRE, ICONO, ORDEN, CONDICION, ORDENACION, IDBUSQUEDA FROM PRIMERVISTAZO_ATRIBUTOS WHERE IFNULL(IDREPOSITORIO,0)=@p0 ORDER BY ORDEN, TIPO DESC, ID", CInt(Val(IdRepositorio)))
            For Each Fila As DataRow In Filas.Rows
                Dim Item As cPrimerVistazoItem
                If CStr(Fila("TIPO")) = "C" Then
                    Item = New cPrimerVistazoCarpeta
                Else
                    Dim Atributo As New cPrimerVistazoAtributo(aCom, Me)
                    Atributo.SqlCond = " WHERE CONTRATO=@p0 AND (" & CStr(Fila("CONDICION")) & ")"
                    Atributo.Parametros.Add(Contrato)
                    Atributo.SqlOrden = " " & CStr(Fila("ORDENACION")) & " "
                    Atributo.IdBusqueda = cBasedatos.Texto(Fila("IDBUSQUEDA"))
                    Atributo.Numero = CStr(aCom.BaseDatos.Escalar("SELECT COUNT(*) FROM ACTIVIDADES" & Atributo.SqlCond, Atributo.Parametros.ToArray))
                    Item = Atributo
                End If
                Item.Id = CStr(Fila("ID"))
                Item.Key = CStr(Fila("TIPO")) & Item.Id
                Item.Nombre = CStr(Fila("NOMBRE"))
                Item.NombreTraducido = aCom.GetWord(Item.Nombre)
                Item.IdIcono = cBasedatos.Texto(Fila("ICONO"))
                AllItems.Add(Item, Item.Key)
            Next
            For Each Fila As DataRow In Filas.Rows
                Dim Item As cPrimerVistazoItem = AllItems(CStr(Fila("TIPO")) & CStr(Fila("ID")))
                Dim Carpeta As String = "C" & cBasedatos.Texto(Fila("IDPADRE"))
                If AllItems.Contains(Carpeta) Then AllItems(Carpeta).Inferiores.Add(Item) Else pBase.Add(Item)
            Next
            Return pBase
        End Function

        Public Function FindCarpetaXId(ByVal aId As String) As cPrimerVistazoCarpeta
            If Not AllItems.Contains("C" & aId) Then Return Nothing
            Return AllItems("C" & aId)
        End Function

        Public Function FindAtributoXId(ByVal aId As String) As cPrimerVistazoAtributo
            If Not AllItems.Contains("A" & aId) Then Return Nothing
            Return AllItems("A" & aId)
        End Function

        ''' <summary>The projects an employee's contract has activities in, the resources of his clients.</summary>
        Public Shared Function LoadRecursosClienteXDNI(ByVal aCom As cComunArea, ByVal aDNI As String) As Collection
            Dim Lista As New Collection
            For Each Fila As DataRow In aCom.BaseDatos.Consulta("SELECT DISTINCT A.PROYECTO FROM ACTIVIDADES A JOIN EMPLEADOS E ON E.IDCONTRATO=A.CONTRATO WHERE E.DNI=@p0 AND A.PROYECTO IS NOT NULL ORDER BY 1", aDNI).Rows
                Lista.Add(New cPrimerVistazoItem With {.Id = CStr(Fila(0)), .Nombre = CStr(Fila(0)), .NombreTraducido = CStr(Fila(0))})
            Next
            Return Lista
        End Function
    End Class

    ''' <summary>A folder or an attribute of the tree; Numero is the attribute's count.</summary>
    <Serializable()> _
    Public Class cPrimerVistazoItem
        Public Id As String = String.Empty
        Public Key As String = String.Empty
        Public Nombre As String = String.Empty
        Public NombreTraducido As String = String.Empty
        Public IdIcono As String = String.Empty
        Public Numero As String = String.Empty
        ''' <summary>A saved search the item opens instead of its activities.</summary>
        Public IdBusqueda As String = String.Empty
        Public Inferiores As New Collection
    End Class

    <Serializable()> _
    Public Class cPrimerVistazoCarpeta
        Inherits cPrimerVistazoItem
    End Class

    ''' <summary>
    ''' The activities WHERE SqlCond, listed in SqlOrden (fragments after "FROM ACTIVIDADES"); the
    ''' condition's values @p0, @p1… travel in Parametros, in that order.
    ''' </summary>
    <Serializable()> _
    Public Class cPrimerVistazoAtributo
        Inherits cPrimerVistazoItem
        Public SqlCond As String = String.Empty
        Public SqlOrden As String = String.Empty
        Public Parametros As New List(Of Object)
        ''' <summary>Its activities are grouped by project under it.</summary>
        Public RealizadaAgrupacion As Boolean
        Public MiCom As cComunArea
        Public MiPrimerVistazo As cPrimerVistazo

        Public Sub New(ByVal aCom As cComunArea, ByVal aPrimerVistazo As cPrimerVistazo)
            MiCom = aCom
            MiPrimerVistazo = aPrimerVistazo
        End Sub
    End Class

End Namespace
