Namespace _Apunte

    ''' <summary>Writes a row in AUDITORIA for each page a user opens and each node he clicks.</summary>
    Public Class cAuditoria
        Public Enum eAuditoriaAccion
            Consulta = 0
        End Enum

        Public Shared Sub LogAudit_Calendario_(ByVal aCom As cComunArea, ByVal aRepositorio As cRepositorio, ByVal aAccion As eAuditoriaAccion)
            Registrar(aCom, "WFCalendario.aspx", aRepositorio, aAccion, Nothing)
        End Sub

        ''' <summary>The repository is Nothing for the general first look.</summary>
        Public Shared Sub LogAudit_PrimerVistazo_(ByVal aCom As cComunArea, ByVal aRepositorio As cRepositorio, ByVal aAccion As eAuditoriaAccion)
            Registrar(aCom, "WFPrimerVistazo.aspx", aRepositorio, aAccion, Nothing)
        End Sub

        ''' <summary>The item is Nothing for a saved search; the detail is the item's key and the node's text.</summary>
        Public Shared Sub LogAudit_PrimerVistazoArbolNodeClick_(ByVal aCom As cComunArea, ByVal aRepositorio As cRepositorio, ByVal aAccion As eAuditoriaAccion, ByVal aItem As cPrimerVistazoItem, ByVal aTexto As String)
            Registrar(aCom, "WFPrimerVistazo.aspx", aRepositorio, aAccion, If(aItem Is Nothing, String.Empty, aItem.Key & " ") & aTexto)
        End Sub

        Private Shared Sub Registrar(ByVal aCom As cComunArea, ByVal aPagina As String, ByVal aRepositorio As cRepositorio, ByVal aAccion As eAuditoriaAccion, ByVal aDetalle As String)
            aCom.BaseDatos.Ejecutar("INSERT INTO AUDITORIA (FECHA, DNI, ACCION, PAGINA, IDREPOSITORIO, DETALLE) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                aCom.BaseDatos.Now, aCom.MiDNI, CInt(aAccion), aPagina, If(aRepositorio Is Nothing, Nothing, aRepositorio.Id), aDetalle)
        End Sub
    End Class

End Namespace
