Public Class TransactionTests
    <Fact>
    Public Sub GetTransactionCreaLaFilaYCuenta()
        Dim strCon As String = BaseNueva()
        Dim objTransaction As New Herramientas.Transaction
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
        Assert.Equal(1.0, CDbl(objTransaction.getFolio(New SqlConnection(strCon), 5, "DEV")))
    End Sub
End Class
