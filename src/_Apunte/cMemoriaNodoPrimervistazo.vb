Namespace _Apunte

    ''' <summary>A node of a repository's tree kept in Session: its children, by key where one was given.</summary>
    <Serializable()> _
    Public Class cMemoriaNodoRepositorio
        Public chilNodes As New Collection
    End Class

    ''' <summary>
    ''' A node of the first-look tree as the page draws it. The root (not drawn) remembers which
    ''' node is selected, so selecting one is all it takes to move the selection.
    ''' </summary>
    <Serializable()> _
    Public Class cMemoriaNodoPrimervistazo
        Inherits cMemoriaNodoRepositorio
        Public Texto As String = String.Empty
        Public Numero As String = String.Empty
        Public Clave As String = String.Empty
        Public URLIcono As String = String.Empty
        Public Expandido As Boolean
        Public Ocultar As Boolean
        ''' <summary>The attribute's groupings are still to be loaded.</summary>
        Public PendienteAgrupaciones As Boolean
        Public ParentNode As cMemoriaNodoPrimervistazo
        ''' <summary>The parent in the snapshot a refresh takes, which no selection walks.</summary>
        Public pParentNode As cMemoriaNodoPrimervistazo
        Public ReadOnly MiPrimerVistazoItem As cPrimerVistazoItem
        Public ReadOnly EsRaiz As Boolean
        Private pSeleccionado As cMemoriaNodoPrimervistazo

        Public Sub New(ByVal aItem As cPrimerVistazoItem, ByVal aEsRaiz As Boolean)
            MiPrimerVistazoItem = aItem
            EsRaiz = aEsRaiz
        End Sub

        Private ReadOnly Property Raiz() As cMemoriaNodoPrimervistazo
            Get
                Dim Nodo As cMemoriaNodoPrimervistazo = Me
                While Nodo.ParentNode IsNot Nothing
                    Nodo = Nodo.ParentNode
                End While
                Return Nodo
            End Get
        End Property

        Public Property Selectedted_() As Boolean
            Get
                Return Raiz.pSeleccionado Is Me
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    Raiz.pSeleccionado = Me
                ElseIf Selectedted_ Then
                    Raiz.pSeleccionado = Nothing
                End If
            End Set
        End Property

        Public ReadOnly Property SelectedtedNode() As cMemoriaNodoPrimervistazo
            Get
                Return Raiz.pSeleccionado
            End Get
        End Property

        ''' <summary>The texts from the top of the tree down to this node.</summary>
        Public ReadOnly Property NodosParaMigasDePan() As Collection
            Get
                Dim Migas As New Collection
                Dim Nodo As cMemoriaNodoPrimervistazo = Me
                While Nodo IsNot Nothing AndAlso Not Nodo.EsRaiz
                    If Migas.Count = 0 Then Migas.Add(Nodo.Texto) Else Migas.Add(Nodo.Texto, , 1)
                    Nodo = Nodo.ParentNode
                End While
                Return Migas
            End Get
        End Property

        ''' <summary>Every ancestor up to the one given (Nothing: all of them) is opened.</summary>
        Public Sub ExpandirTodosLosPadres(ByVal aHasta As cMemoriaNodoPrimervistazo)
            Dim Nodo As cMemoriaNodoPrimervistazo = ParentNode
            While Nodo IsNot Nothing AndAlso Nodo IsNot aHasta
                Nodo.Expandido = True
                Nodo = Nodo.ParentNode
            End While
        End Sub

        ''' <summary>The first node below this one with the key, depth first; Nothing if none.</summary>
        Public Function BuscarNodo(ByVal aClave As String) As cMemoriaNodoPrimervistazo
            For Each Hijo As cMemoriaNodoPrimervistazo In chilNodes
                If Hijo.Clave = aClave Then Return Hijo
                Dim Nodo As cMemoriaNodoPrimervistazo = Hijo.BuscarNodo(aClave)
                If Nodo IsNot Nothing Then Return Nodo
            Next
            Return Nothing
        End Function
    End Class

End Namespace
