' Stand-in for the outside Cipher library: not its cipher. It keeps only the member that
' Herramientas calls, and decodes its own simple reversible encoding, Base64 of UTF-8 text.
Public Class Cifrado
    Public Function DeCodifica(ByVal strTexto As String) As String
        Return System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(strTexto))
    End Function
End Class
