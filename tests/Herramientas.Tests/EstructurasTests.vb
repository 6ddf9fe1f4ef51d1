''' <summary>
''' Fills each Estructuras record through Inicializa and a few fields, then runs its generated
''' insert on a fresh database from BaseNueva. It reads one column back with a parameterized select,
''' proving that the value reached the right table and column. Text with apostrophes and dates with
''' a time of day check that the generated SQL quotes text and writes dates so that they come back
''' unchanged.
''' </summary>
Public Class EstructurasTests
    <Fact>
    Public Sub CadaInsertEntraEnSuTabla()
        Dim strCon As String = BaseNueva()
        Dim fecha As New Date(2024, 3, 5, 9, 7, 3)

        Dim inventario As New Herramientas.Estructuras.Inventario
        inventario.Inicializa()
        ' If CreaInsert did not escape quotes in text, the apostrophe would break the insert or
        ' make the lookup by "A'1" miss. O'Brien below checks the same for VentasCab.
        inventario.strClaveProd = "A'1"
        inventario.dblExistencia = 12.5
        Ejecuta(strCon, inventario.CreaInsert())
        Assert.Equal(12.5, Ejecuta(strCon, "select I_Existencia from R_Inventario where I_ClaveProd = @p0", "A'1"))

        Dim cabVenta As New Herramientas.Estructuras.VentasCab
        cabVenta.Inicializa()
        cabVenta.dtFecha = fecha
        cabVenta.strHora = "09:07:03"
        cabVenta.strCliente = "O'Brien"
        Ejecuta(strCon, cabVenta.creaInsert())
        ' The value comes back with its 09:07:03 time, so creaInsert must write the time into
        ' CV_Fecha itself and not only into strHora. The row must also carry CV_Estatus 'A', which
        ' the test never sets.
        Assert.Equal(fecha, Ejecuta(strCon, "select CV_Fecha from R_CabVenta where CV_Cliente = @p0 and CV_Estatus = 'A'", "O'Brien"))

        Dim detVenta As New Herramientas.Estructuras.VentasDet
        detVenta.Inicializa()
        detVenta.dblCantidad = 3
        Ejecuta(strCon, detVenta.CreaInsert())
        Assert.Equal(3.0, Ejecuta(strCon, "select DV_Cantidad from R_DetVenta"))

        Dim movimiento As New Herramientas.Estructuras.Movimiento
        movimiento.Inicializa()
        movimiento.dblCantidad = 2
        Ejecuta(strCon, movimiento.CreaInsert())
        ' Like CV_Estatus, M_Signo here and DD_Cargo and C_Signo below are never set by the test,
        ' so their values '-', 1 and '+' come from Inicializa or CreaInsert.
        Assert.Equal(2.0, Ejecuta(strCon, "select M_Cantidad from R_Movimientos where M_Signo = '-'"))

        Dim cabDevolucion As New Herramientas.Estructuras.DevolucionCab
        cabDevolucion.Inicializa()
        cabDevolucion.dblTicket = 77
        Ejecuta(strCon, cabDevolucion.CreaInsert())
        Assert.Equal(77.0, Ejecuta(strCon, "select CD_FolioTicket from R_CabDevoluciones"))

        Dim detDevolucion As New Herramientas.Estructuras.DevolucionDet
        detDevolucion.Inicializa()
        detDevolucion.strClaveProd = "X"
        Ejecuta(strCon, detDevolucion.CreaInsert())
        Assert.Equal("X", Ejecuta(strCon, "select DD_ClaveProd from R_DetDevoluciones where DD_Cargo = 1"))

        Dim caja As New Herramientas.Estructuras.MovimientoCaja
        caja.Inicializa()
        caja.dblTotal = 50
        Ejecuta(strCon, caja.CreaInsert())
        Assert.Equal(50.0, Ejecuta(strCon, "select C_Total from R_Caja where C_Signo = '+'"))

        Dim cierre As New Herramientas.Estructuras.CtrlCierre
        cierre.Inicializa()
        cierre.dblImporte = 123.5
        cierre.dblTarjetasC = 9
        Ejecuta(strCon, cierre.CreaInsert())
        Assert.Equal(123.5, Ejecuta(strCon, "select CC_Importe from R_ControlCierre"))
        ' Inicializa runs again on the same object. The second row can only match CC_Importe = 0
        ' and give CC_TarjetaC 0 if it resets the 123.5 and 9 set above.
        cierre.Inicializa()
        Ejecuta(strCon, cierre.CreaInsert())
        Assert.Equal(0.0, CDbl(Ejecuta(strCon, "select CC_TarjetaC from R_ControlCierre where CC_Importe = 0")))

        Dim cotizacion As New Herramientas.Estructuras.Cotizacón
        cotizacion.Inicializa()
        cotizacion.dtFecha = fecha
        cotizacion.strHora = "09:07:03"
        cotizacion.dblCantidad = 4
        Ejecuta(strCon, cotizacion.GetInsert(Nothing))
        Assert.Equal(fecha, Ejecuta(strCon, "select C_Fecha from R_Cotizaciones where C_Cantidad = 4"))
    End Sub
End Class
