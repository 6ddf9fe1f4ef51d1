Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.XML
Imports System.XML.XPath
Imports DT_WeldevanSucursal

Public Class Recetas

    ''' <summary>
    ''' Comments for src/Recetas.vb, which has no numbered first line and so no overview.
    ''' </summary>
    Public Function GeneraMovimientos(ByVal conRecetas As SqlClient.SqlConnection, ByVal intEmpresa As Integer, ByVal intSuc As Integer, ByVal dtFecha As Date, ByRef strRet As String) As Boolean

        Dim strFechaD, strSelect As String
        Dim tblRecetas As DataSet
        Dim transRec As Transaction
        Dim adpReceta As SqlDataAdapter
        Dim adpVentas As SqlDataAdapter
        Dim dblTransaccion, dblFolio, dblCantidadA, dblConsumo As Double
        Dim rowProductos, rowVentas As DataRow
        Dim movInventarios As Estructuras.Movimiento
        Dim strInsumo, strArchivo, strFileQuery As String
        Dim swEscribeSQL As IO.StreamWriter
        Dim ex As Exception
        Dim objUtilerias As Utilerias
        Dim objDT As DT_WeldevanSucursal.DT_WeldevanSucursal

        ' This builds the year followed by the zero-padded month and day, the same yyyymmdd text
        ' SQL Server style 112 produces, so the date comparison below matches.
        strFechaD = dtFecha.Year.ToString.Trim & dtFecha.Month.ToString.PadLeft(2, "0") & dtFecha.Day.ToString.PadLeft(2, "0")
        tblRecetas = New DataSet
        strSelect = "Select P_Clave, P_ProdKit from R_Productos where isnull(P_ProdKit,0) = 1 order by P_Clave"
        adpReceta = New SqlDataAdapter(strSelect, conRecetas)

        Try
            ' No table of this name is present, so the lookup yields Nothing and the resulting
            ' exception is swallowed.
            tblRecetas.Tables("Tables").Clear()
        Catch ex
        End Try

        Try
            adpReceta.Fill(tblRecetas, "ProductosR")
        Catch ex
            Return False
        End Try

        strInsumo = ""
        ' This builds a quoted, comma-separated list and doubles any single quote, so keys A1 and
        ' B'2 become 'A1','B''2'. With no kit products the list stays empty, the IN () below is
        ' not valid SQL, Fill fails and the method returns False.
        For Each rowProductos In tblRecetas.Tables("ProductosR").Rows
            If strInsumo.Trim.Length > 0 Then
                strInsumo = strInsumo & ",'" & rowProductos.Item("P_Clave").ToString.Trim.Replace("'", "''") & "'"
            Else
                strInsumo = strInsumo & "'" & rowProductos.Item("P_Clave").ToString.Trim.Replace("'", "''") & "'"
            End If
        Next
        ' The rows are ordered by component so that all rows for one component are adjacent, which
        ' the grouping loop below relies on.
        strSelect = "select r_claveprod,r_componente," _
                    & "isnull(r_cantidadreq,0) as R_CantidadReq,DV_Fecha, " _
                    & "DV_ClaveProd, isnull(DV_Cantidad,0) as DV_Cantidad " _
                    & "from r_recetas left join r_detventa on r_claveprod = dv_claveprod " _
                    & "where dv_claveprod in (" & strInsumo & ") and isnull(DV_Salidas,0) = 0 " _
                    & "and convert(char,DV_Fecha,112) = '" & strFechaD & "' " _
                    & "order by r_componente"

        adpVentas = New SqlDataAdapter(strSelect, conRecetas)

        Try
            tblRecetas.Tables("Ventas").Clear()
        Catch ex
        End Try

        Try
            adpVentas.Fill(tblRecetas, "Ventas")
        Catch ex
            Return False
        End Try

        'Genera Transaccion, Folio
        transRec = New Transaction

        ' GetTransaction opens and closes conRecetas itself and reports failures as negative
        ' numbers, so testing for <= 0 covers all of them.
        dblTransaccion = transRec.GetTransaction(conRecetas, intSuc)

        If dblTransaccion <= 0 Then
            Return False
        End If

        ' The condition selects the recipe movement type with sign '-'. getFolioMov leaves the
        ' connection closed again because it was closed on entry.
        dblFolio = transRec.getFolioMov(conRecetas, "isnull(T_Receta,0) = 1 and T_Tipo = '-'")
        If dblFolio <= 0 Then
            Return False
        End If

        movInventarios = New Estructuras.Movimiento
        movInventarios.Inicializa()
        movInventarios.intEmpresa = intEmpresa
        movInventarios.intSuc = intSuc
        movInventarios.dblFolio = dblFolio
        movInventarios.strClaveMov = ""
        movInventarios.strDocumento = strFechaD
        movInventarios.dtFecha = dtFecha
        movInventarios.strSigno = "-"
        movInventarios.strUsuario = "Cierre"
        movInventarios.boolTraspaso = False
        movInventarios.boolCompra = False
        movInventarios.boolVenta = False
        movInventarios.dblTransaccion = dblTransaccion

        strInsumo = ""

        ' Seeding with the first row's component keeps the first loop pass from emitting an empty
        ' movement.
        If tblRecetas.Tables("Ventas").Rows.Count > 0 Then
            strInsumo = tblRecetas.Tables("Ventas").Rows(0).Item("R_Componente").ToString
        End If

        dblConsumo = 0
        objUtilerias = New Utilerias

        strArchivo = objUtilerias.ArchivoEvneza(intEmpresa, intSuc, Date.Now, dblTransaccion)
        swEscribeSQL = New IO.StreamWriter(strArchivo)

        ' Control break: when the component changes, the total gathered for the previous one is
        ' written and the total restarts. For example, C1 2×3 and C1 1×4 followed by C2 5×1 writes
        ' C1 = 10 on reaching the C2 row, and C2 = 5 after the loop.
        For Each rowVentas In tblRecetas.Tables("Ventas").Rows

            If rowVentas.Item("R_Componente").ToString <> strInsumo Then
                dblCantidadA = dblConsumo

                strRet = strRet & "(Consumo:" & dblCantidadA.ToString & ")"
                movInventarios.strClaveProd = strInsumo
                movInventarios.dblCantidad = dblCantidadA
                swEscribeSQL.WriteLine(movInventarios.CreaInsert)


                strInsumo = rowVentas.Item("R_Componente").ToString

                dblConsumo = 0
            End If
            ' Consumption is the required quantity per unit times the quantity sold on that sale
            ' line.
            dblConsumo = dblConsumo + (Convert.ToDouble(rowVentas.Item("R_CantidadReq")) * Convert.ToDouble(rowVentas.Item("DV_Cantidad")))
        Next

        ' This flushes the last component's total. The guard keeps an empty result from writing a
        ' movement with a blank product.
        If tblRecetas.Tables("Ventas").Rows.Count > 0 Then
            dblCantidadA = dblConsumo

            strRet = strRet & "(Consumo:" & dblCantidadA.ToString & ")"
            movInventarios.strClaveProd = strInsumo
            movInventarios.dblCantidad = dblCantidadA
            swEscribeSQL.WriteLine(movInventarios.CreaInsert)
        End If

        ' The update covers every sale of that company, branch and date, not only the kit lines
        ' read above. It is written after the inserts, so it runs last when the file is executed.
        strFileQuery = "Update R_DetVenta set DV_Salidas = 1 " _
                            & "where DV_Empresa = " & intEmpresa.ToString _
                            & " and DV_Suc = " & intSuc.ToString _
                            & " and convert(char,DV_Fecha,112) = '" & strFechaD & "'"
        swEscribeSQL.WriteLine(strFileQuery)
        ' Closing flushes the writer, so the file is complete before it is executed.
        swEscribeSQL.Close()

        objDT = New DT_WeldevanSucursal.DT_WeldevanSucursal
        ' The file name is joined to the current directory, so ArchivoEvneza's result is treated
        ' as a relative path.
        objDT.MEjecutaArchivoSQL(IO.Directory.GetCurrentDirectory & "\" & strArchivo, conRecetas)
        objDT.MMoverArchivo(IO.Directory.GetCurrentDirectory & "\" & strArchivo, IO.Directory.GetCurrentDirectory & "\Pendientes")

        Return True

    End Function

End Class
