Imports System.Text.RegularExpressions

Namespace _Apunte

    ''' <summary>
    ''' Names in the data may carry markup: "{ico:ID}" gives the icon and "{grupo:NAME}" the group
    ''' they are shown under; the rest is the text, a "¬" literal to translate or plain data.
    ''' </summary>
    Public Class cUtilCaracteresEspeciales
        Public Const INDICADOR_CODIGOHTML_JPLAN As String = "<!--JPLAN-->"
        Public Const INDICADOR_CODIGOHTML_NET As String = "<!--NET-->"
        Private Shared ReadOnly Marca As New Regex("\{(ico|grupo):([^}]*)\}")

        ''' <summary>The icon id and the translated text of a name; the group is not shown.</summary>
        Public Shared Sub Grupo_Icono_Idioma(ByVal aCom As cComunArea, ByVal aTexto As String, ByRef aIcono As String, ByRef aTextoPlano As String)
            Dim Texto As String = If(aTexto, String.Empty)
            aIcono = String.Empty
            For Each M As Match In Marca.Matches(Texto)
                If M.Groups(1).Value = "ico" Then aIcono = M.Groups(2).Value
            Next
            aTextoPlano = aCom.GetWord(Marca.Replace(Texto, String.Empty).Trim)
        End Sub

        Public Shared Function QuitarCaracteresEspeciales(ByVal aTexto As String) As String
            Return Marca.Replace(If(aTexto, String.Empty), String.Empty).TrimStart("¬"c).Trim
        End Function
    End Class

End Namespace
