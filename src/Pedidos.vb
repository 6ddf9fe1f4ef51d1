Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.XML
Imports System.XML.XPath
Imports System.Math

''' <summary>
''' Comments for src/Pedidos.vb, which has no numbered first line and so no overview.
''' </summary>
Public Class Pedidos

    ''' <summary>
    ''' Sums the quantities sold per product for the given sale folios, counting only products with
    ''' p_clavetipo 'N'. It then advances the 'COM' order counter inside a transaction. It returns 0
    ''' if the query, the open or the counter step fails, and 1 otherwise. strFolios is placed
    ''' verbatim inside IN (...), so it must already be a comma-separated list of valid SQL values.
    ''' </summary>
    Public Function CreaPedido(ByVal intCon As SqlClient.SqlConnection, ByVal intSuc As Integer, ByVal strFolios As String)

        Dim strConsulta, strUpdate, strFolio As String
        Dim dblFolio As Double
        Dim tblPedido As New DataSet
        Dim adpPedido As SqlDataAdapter
        Dim cmdPedido As SqlCommand
        Dim sqlTran As SqlTransaction
        Dim exc As Exception

        strConsulta = "select dv_claveprod Clave,sum(dv_cantidad) Cantidad from r_detventa a, r_productos b where dv_claveprod = p_clave and p_clavetipo = 'N' and DV_Folio in(" & strFolios & ") group by dv_claveprod order by dv_claveprod"

        adpPedido = New SqlDataAdapter(strConsulta, intCon)
        Try
            ' On a new DataSet the "Pedido" table does not exist yet, so this throws and the empty
            ' Catch ignores it.
            tblPedido.Tables("Pedido").Clear()
        Catch exc
        End Try
        Try
            ' Fill opens a closed connection itself and closes it again afterwards. The Open below
            ' only succeeds if intCon was closed when this method was called.
            adpPedido.Fill(tblPedido, "Pedido")
        Catch exc
            Return 0
        End Try

        strUpdate = "Update R_TiposPedido set T_Folio = T_Folio + 1 where T_Clave = 'COM'"

        Try
            intCon.Open()
        Catch exc
            Return 0
        End Try

        ' The increment and the read-back run in one transaction, so the select sees the value
        ' this call's update wrote.
        sqlTran = intCon.BeginTransaction

        cmdPedido = New SqlCommand
        cmdPedido.Connection = intCon
        cmdPedido.Transaction = sqlTran
        cmdPedido.CommandText = strUpdate
        dblFolio = 0

        Try
            cmdPedido.ExecuteNonQuery()
            cmdPedido.CommandText = "Select isnull(T_Folio,0) Folio from R_TiposPedido where T_Clave = 'COM'"
            dblFolio = Convert.ToDouble(cmdPedido.ExecuteScalar())
        Catch exc
            sqlTran.Rollback()
            intCon.Close()
            Return 0
        End Try

        ' For example, branch 7 and counter 42 give "N" & "007" & "00042" = "N00700042".
        strFolio = "N" & intSuc.ToString.Trim.PadLeft(3, "0") & dblFolio.ToString.Trim.PadLeft(5, "0")
        sqlTran.Commit()
        intCon.Close()

        Return 1

    End Function

End Class
