Namespace _PWResources

    ''' <summary>Notes on this version, shown to super administrators on the About page: title, text.</summary>
    Public Class cAppVersionInfo
        Public Shared ReadOnly Comentarios As String(,) = {
            {"3.2", "Calendario con vista anual y filtros por tipo de actividad."},
            {"3.1", "Primer vistazo con búsquedas guardadas y filtro por empleado dependiente."}
        }
    End Class

End Namespace
