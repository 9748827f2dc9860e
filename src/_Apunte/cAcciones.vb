Namespace _Apunte

    ''' <summary>
    ''' An action: result functions, one a line "NAME|argument", parsed once so a page can run them.
    ''' Actions are data (a calendar filter's), so the text may carry blank lines and any case.
    ''' </summary>
    Public Class cCalculoAccionResultados
        ''' <summary>Each function as {NAME, argument}, in the order written.</summary>
        Public Funciones As New List(Of String())

        ''' <summary>The database is for functions that compute their result from data; none of the shipped ones do.</summary>
        Public Sub New(ByVal aBaseDatos As cBasedatos, ByVal aAccion As String)
            For Each Linea As String In If(aAccion, String.Empty).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim Partes() As String = Linea.Split(New Char() {"|"c}, 2)
                Funciones.Add(New String() {Partes(0).Trim.ToUpperInvariant, If(Partes.Length > 1, Partes(1), String.Empty)})
            Next
        End Sub
    End Class

    ''' <summary>Runs an action's functions on a page that has only the empty, hidden form.</summary>
    Public Class cEjecutorDeFuncionesResultado_ParaUsarEnFormularios
        Private ReadOnly pFormulario As cControlFormulario
        Private ReadOnly pPagina As Page

        Public Sub New(ByVal aFormulario As cControlFormulario, ByVal aPagina As Page)
            pFormulario = aFormulario
            pPagina = aPagina
        End Sub

        ''' <summary>MENSAJE|text shows the text (a "¬" literal is translated). aDesconocidas gets the names it does not know.</summary>
        Public Sub EjecutarFuncionesResultado(ByVal aAccion As cCalculoAccionResultados, ByRef aDesconocidas As String)
            aDesconocidas = String.Empty
            For Each Funcion As String() In aAccion.Funciones
                Select Case Funcion(0)
                    Case "MENSAJE"
                        AniadirAlerta(pPagina, "MyBody", pFormulario.Catalogo.MiCom.GetWord(Funcion(1)))
                    Case Else
                        aDesconocidas &= Funcion(0) & " "
                End Select
            Next
        End Sub
    End Class

End Namespace
