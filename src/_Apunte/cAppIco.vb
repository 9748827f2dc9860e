Namespace _Apunte

    ''' <summary>Icon URLs: by file name, or by the icon id that data carries (Iconos/ico_ID.png).</summary>
    Public Class cAppIco
        Public Const CARPETA As String = "./Iconos/"

        Public Shared Function UrlIcoXNombre(ByVal aNombre As String, ByVal aCom As cComunArea) As String
            Return CARPETA & aNombre
        End Function

        Public Shared Function UrlIcoXId(ByVal aIdIcono As String, ByVal aCom As cComunArea) As String
            Return CARPETA & "ico_" & aIdIcono & ".png"
        End Function

        ''' <summary>For URLs written straight into HTML attributes.</summary>
        Public Shared Function UrlIcoXId_html(ByVal aIdIcono As String, ByVal aCom As cComunArea) As String
            Return HttpUtility.HtmlAttributeEncode(UrlIcoXId(aIdIcono, aCom))
        End Function
    End Class

End Namespace
