Namespace _Comunes

    ''' <summary>
    ''' Text helpers the pages call unqualified, which is why this is a Module and not a class.
    ''' </summary>
    Public Module cUtilCadena

        Public Function IsNull(ByVal aTexto As String) As Boolean
            Return String.IsNullOrEmpty(aTexto)
        End Function

        Public Function IsNotNull(ByVal aTexto As String) As Boolean
            Return Not IsNull(aTexto)
        End Function

        ''' <summary>"1" or "0", as the settings and the query keep them; anything else gives the default.</summary>
        Public Function Str2Bool(ByVal aTexto As String, ByVal aDefecto As Boolean) As Boolean
            If IsNull(aTexto) Then Return aDefecto
            Select Case aTexto.Trim
                Case "1"
                    Return True
                Case "0"
                    Return False
            End Select
            Return aDefecto
        End Function

        ''' <summary>
        ''' A whole JavaScript literal, quotes included, so callers can append it after "location.href=".
        ''' </summary>
        Public Function Str2JavascriptParametro(ByVal aTexto As String, ByVal aComilla As String) As String
            Dim Texto As String = If(aTexto, String.Empty).Replace("\", "\\").Replace(aComilla, "\" & aComilla)
            Return aComilla & Texto.Replace(vbCr, "\r").Replace(vbLf, "\n") & aComilla
        End Function

        ''' <summary>Query ids must be plain integers; anything else falls back to the default.</summary>
        Public Function Str2StrNum(ByVal aTexto As String, ByVal aDefecto As String) As String
            Dim Numero As Long
            If IsNull(aTexto) Then Return aDefecto
            If Long.TryParse(aTexto.Trim, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, Numero) Then
                Return Numero.ToString(Globalization.CultureInfo.InvariantCulture)
            End If
            Return aDefecto
        End Function

        Public Function Str2URLParam(ByVal aTexto As String) As String
            Return HttpUtility.UrlEncode(If(aTexto, String.Empty))
        End Function

    End Module

End Namespace
