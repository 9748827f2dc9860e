Namespace _Apunte

    ''' <summary>Hangs attributes, and their groupings, in the page's node tree.</summary>
    Public Class cPrimervistazo2Tool

        ''' <summary>
        ''' At the top the caller passes the attribute's own node; inside a folder it passes the
        ''' folder's node, and the attribute gets its own under it. Either way the attribute is
        ''' registered by key, which is how the frame's list finds it.
        ''' </summary>
        Public Shared Sub CargarAtributo(ByVal aAtributo As cPrimerVistazoAtributo, ByVal aNodo As cMemoriaNodoPrimervistazo, ByVal aConAgrupaciones As Boolean,
                ByVal aMaxCaracteres As Integer, ByVal aColeccion As Collection)
            Dim Nodo As cMemoriaNodoPrimervistazo = aNodo
            If aNodo.MiPrimerVistazoItem IsNot aAtributo Then
                Nodo = New cMemoriaNodoPrimervistazo(aAtributo, False)
                Nodo.Texto = aAtributo.NombreTraducido
                If Nodo.Texto.Length > aMaxCaracteres Then Nodo.Texto = pAuxPreparaTextoArbol(Nodo.Texto, aMaxCaracteres, False)
                Nodo.Numero = aAtributo.Numero
                Nodo.Clave = aAtributo.Key
                Nodo.ParentNode = aNodo
                If Not aNodo.chilNodes.Contains(Nodo.Clave) Then aNodo.chilNodes.Add(Nodo, Nodo.Clave)
            End If
            If Not IsNull(aAtributo.IdIcono) Then Nodo.URLIcono = cAppIco.UrlIcoXId_html(aAtributo.IdIcono, aAtributo.MiCom)
            If Not aColeccion.Contains(aAtributo.Key) Then aColeccion.Add(aAtributo, aAtributo.Key)
            Nodo.PendienteAgrupaciones = Not aConAgrupaciones
            If aConAgrupaciones Then CargarAgrupacionesSegunNodo(Nodo, aMaxCaracteres, aColeccion, aAtributo.MiPrimerVistazo)
        End Sub

        ''' <summary>One child attribute per project among the node's activities, counted again.</summary>
        Public Shared Sub CargarAgrupacionesSegunNodo(ByVal aNodo As cMemoriaNodoPrimervistazo, ByVal aMaxCaracteres As Integer, ByVal aColeccion As Collection,
                ByVal aArbol As cPrimerVistazo, Optional ByVal aNoUsado As Object = Nothing)
            Dim Atributo As cPrimerVistazoAtributo = TryCast(aNodo.MiPrimerVistazoItem, cPrimerVistazoAtributo)
            If Atributo Is Nothing Then Exit Sub
            aNodo.chilNodes.Clear()
            Atributo.Inferiores.Clear()
            For Each Fila As DataRow In Atributo.MiCom.BaseDatos.Consulta("SELECT IFNULL(PROYECTO,''), COUNT(*) FROM ACTIVIDADES" & Atributo.SqlCond & " GROUP BY 1 ORDER BY 1", Atributo.Parametros.ToArray).Rows
                Dim Proyecto As String = CStr(Fila(0))
                Dim Grupo As New cPrimerVistazoAtributo(Atributo.MiCom, aArbol)
                Grupo.Id = Atributo.Id & "_" & Proyecto
                Grupo.Key = Atributo.Key & "_" & Proyecto
                Grupo.NombreTraducido = Atributo.MiCom.GetWord("¬Proyecto") & " " & Proyecto
                Grupo.SqlCond = Atributo.SqlCond & If(Proyecto = "", " AND PROYECTO IS NULL", " AND PROYECTO=@p" & Atributo.Parametros.Count)
                Grupo.Parametros.AddRange(Atributo.Parametros)
                If Proyecto <> "" Then Grupo.Parametros.Add(Fila(0))
                Grupo.SqlOrden = Atributo.SqlOrden
                Grupo.Numero = CStr(Fila(1))
                Atributo.Inferiores.Add(Grupo)
                CargarAtributo(Grupo, aNodo, False, aMaxCaracteres, aColeccion)
            Next
            Atributo.RealizadaAgrupacion = True
            aNodo.PendienteAgrupaciones = False
        End Sub
    End Class

End Namespace
