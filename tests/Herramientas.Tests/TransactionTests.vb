''' <summary>
''' Tests for the counters and lookups of Herramientas.Transaction, each on a database from
''' BaseNueva. Transaction folios and per-type folios count up from 1 on repeated calls, with one
''' counter per type. Movement and cash folios return the stored folio plus one and put the row's
''' key in TipoMov, or return 0 when the caller's condition matches nothing. GetInventarios is
''' checked both filling a caller's table and returning "0" when the server can't be reached.
''' </summary>
Public Class TransactionTests
    <Fact>
    Public Sub GetTransactionCreaLaFilaYCuenta()
        Dim strCon As String = BaseNueva()
        Dim objTransaction As New Herramientas.Transaction
        ' The first call creates the row for branch 5 and returns 1; the next counts on to 2.
        Assert.Equal(1.0, CDbl(objTransaction.GetTransaction(New SqlConnection(strCon), 5)))
        Assert.Equal(2.0, CDbl(objTransaction.GetTransaction(New SqlConnection(strCon), 5)))
        Assert.Equal(5, CInt(Ejecuta(strCon, "select T_Sucursal from R_Transaccion")))
    End Sub

    <Fact>
    Public Sub GetFolioCuentaCadaTipoAparte()
        Dim strCon As String = BaseNueva()
        Dim objTransaction As New Herramientas.Transaction
        Assert.Equal(1.0, CDbl(objTransaction.getFolio(New SqlConnection(strCon), 5, "VTA")))
        Assert.Equal(2.0, CDbl(objTransaction.getFolio(New SqlConnection(strCon), 5, "VTA")))
        ' 'DEV' starts at 1 although 'VTA' is already at 2.
        Assert.Equal(1.0, CDbl(objTransaction.getFolio(New SqlConnection(strCon), 5, "DEV")))
    End Sub
End Class

Public Class FoliosDeMovimientoTests
    <Fact>
    Public Sub GetFolioMovDaElFolioYLaClave()
        Dim strCon As String = BaseNueva()
        Ejecuta(strCon, "insert into R_TablaMovtos (T_ClaveMov, T_Folio, T_Bloqueo, T_PC, T_Receta, T_Tipo) values (@p0, @p1, 0, '', 1, '-')", "SR", 10)
        Dim objTransaction As New Herramientas.Transaction
        ' The second argument is a SQL condition written by the caller; the 'SR' row at 10 matches
        ' it and gives 11.
        Assert.Equal(11.0, CDbl(objTransaction.getFolioMov(New SqlConnection(strCon), "isnull(T_Receta,0) = 1 and T_Tipo = '-'")))
        Assert.Equal("SR", objTransaction.TipoMov)
        Assert.Equal(0.0, CDbl(objTransaction.getFolioMov(New SqlConnection(strCon), "T_Tipo = '+'")))
        ' No row stays locked after either call, whether or not it found a row.
        Assert.Equal(0, CInt(Ejecuta(strCon, "select count(*) from R_TablaMovtos where T_Bloqueo = 1")))
    End Sub

    <Fact>
    Public Sub GetFolioCajaDaElFolioYLaClave()
        Dim strCon As String = BaseNueva()
        Ejecuta(strCon, "insert into R_TabMovCaja (MC_Clave, MC_Folio, MC_Bloqueo, MC_PC) values (@p0, @p1, 0, '')", "RET", 4)
        Dim objTransaction As New Herramientas.Transaction
        ' The 'RET' folio 4 plus one gives 5.
        Assert.Equal(5.0, CDbl(objTransaction.GetFolioCaja(New SqlConnection(strCon), "MC_Clave = 'RET'")))
        Assert.Equal("RET", objTransaction.TipoMov)
        Assert.Equal(0.0, CDbl(objTransaction.GetFolioCaja(New SqlConnection(strCon), "MC_Clave = 'ENT'")))
    End Sub

    <Fact>
    Public Sub GetInventariosLlenaLaTabla()
        Dim strCon As String = BaseNueva()
        Ejecuta(strCon, "insert into r_fisicos (F_Folio, F_FechaIni, F_Status, F_Usuario, F_Tipo) values (@p0, @p1, 'A', 'ana', 'T')", 3, New Date(2024, 3, 5))
        Dim tabla As New DataTable
        ' Columns.Add with only a name makes String columns, so the folio reads back as "3" and
        ' the date needs CDate.
        For i As Integer = 0 To 6
            tabla.Columns.Add("c" & i)
        Next
        Dim objTransaction As New Herramientas.Transaction
        Assert.Equal("1", objTransaction.GetInventarios(New SqlConnection(strCon), tabla))
        Assert.Equal(1, tabla.Rows.Count)
        Assert.Equal("3", tabla.Rows(0)(0))
        Assert.Equal(New Date(2024, 3, 5), CDate(tabla.Rows(0)(1)))
        Assert.Equal(New String(" "c, 20), tabla.Rows(0)(6))
        ' Port 0 lets the OS pick a free port. Stopping the listener leaves nothing there, so the
        ' connection fails within the 3-second timeout and GetInventarios reports "0".
        Dim escucha As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        escucha.Start()
        Dim intPuerto As Integer = CType(escucha.LocalEndpoint, Net.IPEndPoint).Port
        escucha.Stop()
        Assert.Equal("0", objTransaction.GetInventarios(New SqlConnection("Data Source=127.0.0.1," & intPuerto & ";User ID=sa;Password=sa;Connect Timeout=3"), tabla))
    End Sub
End Class
