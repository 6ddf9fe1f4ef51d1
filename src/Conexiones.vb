''' <summary>
''' Reads the first line of a file and returns it decoded by Cipher.Cifrado, or an empty string when
''' the path is blank or missing.
''' </summary>
Public Class Conexiones
    Public Function GetStringConnection(ByVal strFileCon As String)
        If strFileCon.Trim.Length <= 0 Then Return ""
        If System.IO.File.Exists(strFileCon) = False Then Return ""

        Dim srConecta As System.IO.StreamReader
        srConecta = New System.IO.StreamReader(strFileCon)
        Dim mCipher As New Cipher.Cifrado
        Dim strCnBD As String = ""

        strCnBD = mCipher.DeCodifica(srConecta.ReadLine)
        srConecta.Close()
        Return strCnBD
    End Function
End Class
