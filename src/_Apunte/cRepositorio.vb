Namespace _Apunte

    ''' <summary>A repository the user may open: a calendar, or a first-look tree.</summary>
    <Serializable()> _
    Public Class cRepositorio
        Public Enum eTipo
            tPrimerVistazo = 0
            tCalendario = 1
        End Enum

        Public Id As String
        Public Tipo As eTipo
        Public Nombre As String
        Public TituloExtendido As String
        Public MiCom As cComunArea

        ''' <summary>Builds the class that fits the row's type from a REPOSITORIOS row.</summary>
        Public Shared Function Crear(ByVal aCom As cComunArea, ByVal aFila As DataRow) As cRepositorio
            Dim Rep As cRepositorio = If(CInt(aFila("TIPO")) = eTipo.tCalendario, New cCalendario, New cRepositorio)
            Rep.MiCom = aCom
            Rep.Id = CStr(aFila("ID"))
            Rep.Tipo = CType(CInt(aFila("TIPO")), eTipo)
            Rep.Nombre = CStr(aFila("NOMBRE"))
            Rep.TituloExtendido = CStr(aFila("TITULO_EXTENDIDO"))
            Return Rep
        End Function
    End Class

End Namespace
