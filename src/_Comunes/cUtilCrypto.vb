Imports System.Security.Cryptography
Imports System.Text

Namespace _Comunes

    ''' <summary>
    ''' Encrypts texts that travel through the browser and come back (an event's action), so the
    ''' page runs only what the server wrote. AES with a key derived from the caller's key and salt;
    ''' a random IV goes first; the result is Base64, safe inside a JS string and a hidden field.
    ''' </summary>
    Public Class cUtilCrypto
        Public Shared Function FastEncrypt(ByVal aTexto As String, ByVal aClave As String, ByVal aSal As String) As String
            Using Aes As Aes = Crear(aClave, aSal)
                Aes.GenerateIV()
                Dim Datos As Byte() = Encoding.UTF8.GetBytes(aTexto)
                Using Cifrador As ICryptoTransform = Aes.CreateEncryptor()
                    Dim Cifrado As Byte() = Cifrador.TransformFinalBlock(Datos, 0, Datos.Length)
                    Return Convert.ToBase64String(Aes.IV.Concat(Cifrado).ToArray())
                End Using
            End Using
        End Function

        Public Shared Function FastDecrypt(ByVal aTexto As String, ByVal aClave As String, ByVal aSal As String) As String
            Dim Datos As Byte() = Convert.FromBase64String(aTexto)
            Using Aes As Aes = Crear(aClave, aSal)
                Aes.IV = Datos.Take(16).ToArray()
                Using Descifrador As ICryptoTransform = Aes.CreateDecryptor()
                    Return Encoding.UTF8.GetString(Descifrador.TransformFinalBlock(Datos, 16, Datos.Length - 16))
                End Using
            End Using
        End Function

        Private Shared Function Crear(ByVal aClave As String, ByVal aSal As String) As Aes
            Dim Aes As Aes = Aes.Create()
            Using Sha As SHA256 = SHA256.Create()
                Aes.Key = Sha.ComputeHash(Encoding.UTF8.GetBytes(aClave & aSal))
            End Using
            Return Aes
        End Function
    End Class

End Namespace
