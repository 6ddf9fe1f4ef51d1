''' <summary>
''' Runs DistribuyeMovimiento on a movement file in a new Sucursal folder. It expects each traspaso
''' header and detail line alone in its own file under the sibling BandejaDeSalida\025, and the
''' R_TarjetasPropias line alone at the top of BandejaDeSalida. The CarpetaActual collection makes
''' xUnit run this class's tests one at a time with the rest of that collection, because they change
''' the process-wide current directory.
''' </summary>
<Collection("CarpetaActual")>
Public Class DistribuyeTests
    <Fact>
    Public Sub CadaLineaVaSolaASuArchivo()
        Dim strRaiz As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(strRaiz, "BandejaDeSalida", "025"))
        IO.Directory.CreateDirectory(IO.Path.Combine(strRaiz, "Sucursal"))
        Environment.CurrentDirectory = IO.Path.Combine(strRaiz, "Sucursal")
        Dim strArchivo As String = "TRAS0070000000025.txt"
        IO.File.WriteAllLines(strArchivo, {"insert into R_CabTraspasos values (1)", "insert into R_Otra values (2)", "",
                                           "insert into R_DetTraspasos values (3)", "update R_TarjetasPropias set x = 4"})
        Assert.Equal(1, CInt(New Herramientas.Distribuye().DistribuyeMovimiento(strArchivo)))
        Dim strBandeja As String = IO.Path.Combine(strRaiz, "BandejaDeSalida")
        Assert.Equal({"insert into R_CabTraspasos values (1)"}, IO.File.ReadAllLines(IO.Path.Combine(strBandeja, "025", "CT007" & strArchivo)))
        Assert.Equal({"insert into R_DetTraspasos values (3)"}, IO.File.ReadAllLines(IO.Path.Combine(strBandeja, "025", "DT007" & strArchivo)))
        Assert.Equal({"update R_TarjetasPropias set x = 4"}, IO.File.ReadAllLines(IO.Path.Combine(strBandeja, "GS007" & strArchivo)))
    End Sub
End Class
