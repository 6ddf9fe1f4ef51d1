
''' <summary>
''' Tests for small helpers: the time-based password, the pending file name, the check digit and
''' reading a base64 connection string from a file.
''' </summary>
Public Class UtileriasTests
    <Fact>
    Public Sub CreaPassEsLaHoraPorDosMasLaSucursal()
        Dim ahora As Date = Now
        Dim pass As String = New Herramientas.Biometrico().CreaPass(7)
        ' MM is the month, not minutes. At 14h on 5 March 2024 the text is 24140305, and 24140305
        ' × 2 + 7 = 48280617.
        Dim esperado As Integer = CInt(ahora.ToString("yyHHMMdd")) * 2 + 7
        Assert.Equal(esperado.ToString, pass)
    End Sub

    <Fact>
    Public Sub ArchivoEvnezaArmaElNombrePendiente()
        Dim nombre As String = New Herramientas.Utilerias().ArchivoEvneza(1, 25, New Date(2024, 3, 5), 123)
        ' 1, 25 and 123 are padded to 2, 4 and 8 digits around 202403, and the day is left out.
        Assert.Equal("Temp\T01002520240300000123.Evneza", nombre)
    End Sub

    <Fact>
    Public Sub CalculaDigitoVCompletaLaDecena()
        Dim objUtilerias As New Herramientas.Utilerias
        ' The expected digits fit doubling every other digit from the right and adding up the
        ' digits. For 4567, 7 becomes 14, then 5; with 6, 5 becomes 10, then 1; and 4, the sum is
        ' 16, and 10 − 6 = 4.
        Assert.Equal(4, objUtilerias.CalculaDigitoV("4567"))
        Assert.Equal(0, objUtilerias.CalculaDigitoV("4569"))
        Assert.Equal(8, objUtilerias.CalculaDigitoV("1"))
        Assert.Equal(2, objUtilerias.CalculaDigitoV("999999999999"))
        Assert.Throws(Of FormatException)(Function() objUtilerias.CalculaDigitoV("45A7"))
    End Sub

    <Fact>
    Public Sub GetStringConnectionDecodificaLaPrimeraLinea()
        Dim archivo As String = IO.Path.GetTempFileName()
        ' Only the first line is base64 and holds the connection string; the second line must be
        ' ignored.
        IO.File.WriteAllText(archivo, Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Data Source=127.0.0.1,1433")) & vbLf & "otra")
        Dim objConexiones As New Herramientas.Conexiones
        Assert.Equal("Data Source=127.0.0.1,1433", objConexiones.GetStringConnection(archivo))
        ' A blank path and a missing file both yield an empty string rather than an exception.
        Assert.Equal("", objConexiones.GetStringConnection("  "))
        Assert.Equal("", objConexiones.GetStringConnection(archivo & ".no"))
    End Sub
End Class
