''' <summary>
''' Tests for order creation and recipe-based stock output, each run against the connection string
''' that BaseNueva returns. PedidosTests seeds products, sale lines and a 'COM' folio counter. It
''' then checks that CreaPedido uses exactly one folio for a list of sale folios and none for an
''' empty list. RecetasTests first moves into a scratch branch folder. It checks that
''' GeneraMovimientos turns kit sales into component outputs under the next 'SR' folio, marks the
''' sales and leaves one pending .Evneza file, and that with no kit products it writes nothing at
''' all.
''' </summary>
Public Class PedidosTests
    <Fact>
    Public Sub CreaPedidoReservaElFolioCom()
        Dim strCon As String = BaseNueva()
        ' Ejecuta's trailing values fill @p0, @p1 in order; sale folio 1 sells two of P1 and folio
        ' 2 sells one of P2.
        Ejecuta(strCon, "insert into R_Productos (P_Clave, P_ClaveTipo) values (@p0, 'N'), (@p1, 'K')", "P1", "P2")
        Ejecuta(strCon, "insert into R_DetVenta (DV_Folio, DV_ClaveProd, DV_Cantidad) values (1, @p0, 2), (2, @p1, 1)", "P1", "P2")
        Ejecuta(strCon, "insert into R_TiposPedido (T_Clave, T_Folio) values ('COM', @p0)", 7)
        Dim objPedidos As New Herramientas.Pedidos
        ' "1,2" names the two sale folios seeded above.
        Assert.Equal(1, CInt(objPedidos.CreaPedido(New SqlConnection(strCon), 5, "1,2")))
        ' One order for both folios moves the counter from 7 to 8, so one folio was taken.
        Assert.Equal(8, CInt(Ejecuta(strCon, "select T_Folio from R_TiposPedido where T_Clave = 'COM'")))
        ' An empty folio list yields 0, and the counter stays at 8.
        Assert.Equal(0, CInt(objPedidos.CreaPedido(New SqlConnection(strCon), 5, "")))
        Assert.Equal(8, CInt(Ejecuta(strCon, "select T_Folio from R_TiposPedido where T_Clave = 'COM'")))
    End Sub
End Class

' Runs from a folder of its own as the branch program does; it changes the current directory.
<Collection("CarpetaActual")>
Public Class RecetasTests
    ''' <summary>
    ''' The GUID name keeps each run's files apart, and Temp and Pendientes exist up front because
    ''' the test later lists them with GetFiles, which throws on a missing folder.
    ''' </summary>
    Private Shared Function CarpetaSucursal() As String
        Dim strCarpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(strCarpeta, "Temp"))
        IO.Directory.CreateDirectory(IO.Path.Combine(strCarpeta, "Pendientes"))
        Environment.CurrentDirectory = strCarpeta
        Return strCarpeta
    End Function

    <Fact>
    Public Sub GeneraMovimientosDelConsumoDelDia()
        Dim strCon As String = BaseNueva()
        Dim strCarpeta As String = CarpetaSucursal()
        Dim dia As New Date(2024, 3, 5)
        Ejecuta(strCon, "insert into R_Productos (P_Clave, P_ClaveTipo, P_ProdKit) values ('KIT', 'N', 1), ('C1', 'N', 0)")
        ' KIT needs 2 of C1 and 0.5 of C2 per unit; C2 has no product row of its own.
        Ejecuta(strCon, "insert into R_Recetas (R_ClaveProd, R_Componente, R_CantidadReq) values ('KIT', 'C1', @p0), ('KIT', 'C2', @p1)", 2, 0.5)
        ' Both sales fall at 10:00 on the tested day, for enterprise 1 and branch 5, matching the
        ' arguments below: 3 + 1 = 4 kits sold.
        Ejecuta(strCon, "insert into R_DetVenta (DV_Empresa, DV_Suc, DV_Folio, DV_Fecha, DV_ClaveProd, DV_Cantidad) values (1, 5, 1, @p0, 'KIT', 3), (1, 5, 2, @p0, 'KIT', 1)", dia.AddHours(10))
        Ejecuta(strCon, "insert into R_TablaMovtos (T_ClaveMov, T_Folio, T_Receta, T_Tipo) values ('SR', @p0, 1, '-')", 40)
        Dim strRet As String = ""
        Assert.True(New Herramientas.Recetas().GeneraMovimientos(New SqlConnection(strCon), 1, 5, dia, strRet))
        ' 4 kits × 2 gives 8 of C1, and 4 × 0.5 gives 2 of C2.
        Assert.Equal("(Consumo:8)(Consumo:2)", strRet)
        ' Folio 41 is the 'SR' counter of 40 plus one.
        Assert.Equal(8.0, Ejecuta(strCon, "select M_Cantidad from R_Movimientos where M_ClaveProd = 'C1' and M_Signo = '-' and M_Folio = 41 and M_Transaccion = 1"))
        Assert.Equal(2.0, Ejecuta(strCon, "select M_Cantidad from R_Movimientos where M_ClaveProd = 'C2' and M_Signo = '-' and M_Folio = 41 and M_Transaccion = 1"))
        Assert.Equal(2, CInt(Ejecuta(strCon, "select count(*) from R_DetVenta where DV_Salidas = 1")))
        ' Exactly one file ends in Pendientes, and nothing is left in Temp.
        Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(strCarpeta, "Pendientes"), "*.Evneza"))
        Assert.Empty(IO.Directory.GetFiles(IO.Path.Combine(strCarpeta, "Temp")))
    End Sub

    <Fact>
    Public Sub GeneraMovimientosSinProductosKit()
        Dim strCon As String = BaseNueva()
        Dim strCarpeta As String = CarpetaSucursal()
        Dim strRet As String = ""
        Assert.False(New Herramientas.Recetas().GeneraMovimientos(New SqlConnection(strCon), 1, 5, Today, strRet))
        Assert.Equal(0, CInt(Ejecuta(strCon, "select count(*) from R_Movimientos")))
        ' The folder is fresh, so any file under it, in any subfolder, would have come from the
        ' call.
        Assert.Empty(IO.Directory.GetFiles(strCarpeta, "*", IO.SearchOption.AllDirectories))
    End Sub
End Class
