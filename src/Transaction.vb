Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.XML.XPath

''' <summary>
''' Comments for src/Transaction.vb, which has no numbered first line and so no overview.
''' </summary>
Public Class Transaction

    ''' <summary>
    ''' Advances MC_Folio on the unlocked rows matching strCondition, marks them as locked by this
    ''' machine, and reads back the folio and MC_Clave (into TipoMov) before releasing the lock. It
    ''' returns -1 if the open fails, 0 if no MC_Clave is found, -3 if the release fails, and
    ''' otherwise the folio, which is 0 after five failed attempts. strCondition is appended raw
    ''' after "and", so it must be a complete SQL predicate.
    ''' </summary>
    Public Function GetFolioCaja(ByVal conSQL As SqlConnection, ByVal strCondition As String)

        ' TipoMov is reset first so that a failed call does not leave the previous key behind.
        TipoMov = ""
        Dim cmdConsulta As New SqlCommand("", conSQL)
        Dim dblIdentificador As Double
        Dim intI As Integer

        'Abre conexion con SQL Server
        Try
            conSQL.Open()
        Catch ex As Exception
            Return -1
        End Try

        dblIdentificador = 0
        Dim strUpdate, strSelect, strSelect2, strUpdate2 As String
        Dim ex2 As Exception

        strUpdate = "update R_TabMovCaja set MC_Folio = MC_Folio + 1, MC_Bloqueo = 1, MC_PC = '" & Environment.MachineName.Trim & "' where isnull(MC_Bloqueo,0) = 0 and " & strCondition
        strSelect = "select MC_Folio from R_TabMovCaja where MC_Bloqueo = 1 and MC_PC = '" & Environment.MachineName.Trim & "' and " & strCondition

        ' While another machine holds the lock, the update matches no row and the select finds
        ' nothing. ExecuteScalar then returns Nothing, which becomes 0 in a Double, so the loop
        ' retries up to five times. Errors are swallowed, and the previous value stays in place.
        For intI = 1 To 5

            cmdConsulta.CommandText = strUpdate
            Try
                cmdConsulta.ExecuteScalar()
            Catch ex2
            End Try
            cmdConsulta.CommandText = strSelect
            Try
                dblIdentificador = cmdConsulta.ExecuteScalar()
            Catch ex2
            End Try

            If dblIdentificador > 0 Then
                Exit For
            End If

        Next

        strSelect2 = "select MC_Clave from R_TabMovCaja where MC_Bloqueo = 1 and MC_PC = '" & Environment.MachineName.Trim & "' and " & strCondition
        intI = 1

        ' This loop runs at most five times. A DBNull result fails the String conversion, is
        ' caught, and leaves TipoMov empty, so the loop retries.
        Do
            cmdConsulta.CommandText = strSelect2
            Try
                TipoMov = cmdConsulta.ExecuteScalar()
                ' Nothing means no row is marked for this machine, so the increment never took
                ' effect.
                If TipoMov Is Nothing Then
                    conSQL.Close()
                    Return 0
                End If
            Catch ex2
            End Try

            If TipoMov.Trim.Length > 0 Then
                Exit Do
            End If

            intI = intI + 1
        Loop While intI <= 5

        ' This releases every row locked by this machine in the table, not only the rows matching
        ' strCondition.
        strUpdate2 = "update R_TabMovCaja set MC_Bloqueo = 0, MC_PC = '' where MC_Bloqueo = 1 and MC_PC = '" & Environment.MachineName.Trim & "'"
        cmdConsulta.CommandText = strUpdate2
        Try
            cmdConsulta.ExecuteScalar()
        Catch ex2
            conSQL.Close()
            Return -3
        End Try

        conSQL.Close()
        Return dblIdentificador
    End Function

    ''' <summary>
    ''' Makes sure R_Transaccion has a row, seeding one with this branch and 0 when the table is
    ''' empty, then advances the counter with the same lock-and-read pattern. The return codes are
    ''' -1 when the open fails, -2 when the count fails, -3 when the seed insert fails and -4 when
    ''' the release fails. Otherwise it returns the new number, or 0 if all five attempts fail.
    ''' </summary>
    Public Function GetTransaction(ByVal conSQL As SqlConnection, ByVal intSucursal As Integer)
        Dim strSelect As String = "Select Count(T_Sucursal) from R_Transaccion"
        Dim cmdConsulta As New SqlCommand(strSelect, conSQL)
        Dim intCuenta As Integer = 0
        Dim strInsert As String
        Dim ex2 As Exception
        Dim dblTransaccion As Double
        Dim intI As Integer
        Dim strUpdate As String
        Dim strSelect2 As String
        Dim strUpdate2 As String

        Try
            conSQL.Open()
        Catch ex As Exception
            Return -1
        End Try

        Try
            ' The count covers the whole table regardless of branch, so the seed insert only
            ' happens when the table is empty.
            intCuenta = cmdConsulta.ExecuteScalar()
        Catch ex As Exception
            conSQL.Close()
            Return -2
        End Try

        If intCuenta = 0 Then
            strInsert = "insert into R_Transaccion (T_Sucursal,T_Transaccion) values(" & intSucursal.ToString.Trim & ", 0)"
            cmdConsulta.CommandText = strInsert
            Try
                cmdConsulta.ExecuteScalar()
            Catch ex2
                conSQL.Close()
                Return -3
            End Try
        End If

        dblTransaccion = 0

        ' The update has no branch filter, so every unlocked row in the table is incremented and
        ' marked.
        strUpdate = "update R_Transaccion set T_Transaccion = T_Transaccion + 1, T_Fecha = getdate(), T_Bloqueo = 1, T_PC = '" & Environment.MachineName.Trim & "' where isnull(t_bloqueo,0) = 0"
        strSelect2 = "select T_Transaccion from R_Transaccion where T_Bloqueo = 1 and T_PC = '" & Environment.MachineName.Trim & "'"

        For intI = 1 To 5

            cmdConsulta.CommandText = strUpdate
            Try
                cmdConsulta.ExecuteScalar()
            Catch ex2
            End Try
            cmdConsulta.CommandText = strSelect2
            Try
                dblTransaccion = cmdConsulta.ExecuteScalar
            Catch ex2
            End Try

            If dblTransaccion > 0 Then
                Exit For
            End If
        Next

        strUpdate2 = "update R_Transaccion set T_Bloqueo = 0, T_PC = '' where T_Bloqueo = 1 and T_PC = '" & Environment.MachineName.Trim & "'"
        cmdConsulta.CommandText = strUpdate2
        Try
            cmdConsulta.ExecuteScalar()
        Catch ex2
            conSQL.Close()
            Return -4
        End Try

        conSQL.Close()
        Return dblTransaccion

    End Function

    ''' <summary>
    ''' The same pattern as GetTransaction, but keyed by F_Tipo. A row for the type is created with
    ''' intSucursal and folio 0 when none exists, and the return codes are the same.
    ''' </summary>
    Public Function getFolio(ByVal conSQL As SqlConnection, ByVal intSucursal As Integer, ByVal strTipo As String)
        Dim strSelect As String = "Select Count(F_Sucursal) from R_Folios where F_Tipo = @Tipo"
        Dim cmdConsulta As New SqlCommand(strSelect, conSQL)
        ' The single @Tipo parameter stays on the command and serves every CommandText below; a
        ' Nothing type is sent as an empty string.
        cmdConsulta.Parameters.AddWithValue("@Tipo", If(strTipo, ""))
        Dim intCuenta As Integer = 0
        Dim strInsert As String
        Dim ex2 As Exception
        Dim dblFolio As Double
        Dim intI As Integer
        Dim strUpdate, strSelect2, strUpdate2 As String

        Try
            conSQL.Open()
        Catch ex As Exception
            Return -1
        End Try

        Try
            intCuenta = cmdConsulta.ExecuteScalar()
        Catch ex As Exception
            conSQL.Close()
            Return -2
        End Try

        If intCuenta = 0 Then
            strInsert = "insert into R_Folios (F_Sucursal, F_Tipo, F_Folio) values(" & intSucursal.ToString.Trim & ", @Tipo,0)"
            cmdConsulta.CommandText = strInsert
            Try
                cmdConsulta.ExecuteScalar()
            Catch ex2
                conSQL.Close()
                Return -3
            End Try
        End If

        dblFolio = 0
        strUpdate = "update R_Folios set F_Folio = F_Folio + 1, F_Bloqueo = 1, F_PC = '" & Environment.MachineName.Trim & "' where isnull(F_bloqueo,0) = 0 and F_Tipo = @Tipo"
        strSelect2 = "select F_Folio from R_Folios where F_Bloqueo = 1 and F_PC = '" & Environment.MachineName.Trim & "' and F_Tipo = @Tipo"

        For intI = 1 To 5

            cmdConsulta.CommandText = strUpdate
            Try
                cmdConsulta.ExecuteScalar()
            Catch ex2
            End Try
            cmdConsulta.CommandText = strSelect2
            Try
                dblFolio = cmdConsulta.ExecuteScalar
            Catch ex2
            End Try

            If dblFolio > 0 Then
                Exit For
            End If
        Next

        strUpdate2 = "update R_Folios set F_Bloqueo = 0, F_PC = '' where F_Bloqueo = 1 and F_PC = '" & Environment.MachineName.Trim & "' and F_Tipo = @Tipo"
        cmdConsulta.CommandText = strUpdate2
        Try
            cmdConsulta.ExecuteScalar()
        Catch ex2
            conSQL.Close()
            Return -4
        End Try

        conSQL.Close()
        Return dblFolio

    End Function

    ''' <summary>
    ''' Works like GetFolioCaja on R_TablaMovtos, but accepts a connection that is already open.
    ''' bEstado records whether this call opened it, and only then is it closed on return.
    ''' </summary>
    Public Function getFolioMov(ByVal conSQL As SqlConnection, ByVal strCondition As String)
        Dim bEstado As Boolean
        TipoMov = ""

        Dim cmdConsulta As New SqlCommand("", conSQL)

        bEstado = True
        If conSQL.State = ConnectionState.Closed Then
            bEstado = False
            Try
                conSQL.Open()
            Catch ex As Exception
                Return -1
            End Try
        End If

        Dim dblIdentificador As Double
        Dim intI As Integer

        dblIdentificador = 0
        Dim strUpdate, strSelect, strSelect2, strUpdate2 As String
        Dim ex2 As Exception

        strUpdate = "update R_TablaMovtos set T_Folio = T_Folio + 1, T_Bloqueo = 1, T_PC = '" & Environment.MachineName.Trim & "' where (isnull(T_Bloqueo,0) = 0) and " & strCondition
        strSelect = "select T_Folio from R_TablaMovtos where T_Bloqueo = 1 and T_PC = '" & Environment.MachineName.Trim & "' and " & strCondition

        For intI = 1 To 5

            cmdConsulta.CommandText = strUpdate
            Try
                cmdConsulta.ExecuteScalar()
            Catch ex2
            End Try
            cmdConsulta.CommandText = strSelect
            Try
                dblIdentificador = cmdConsulta.ExecuteScalar()
            Catch ex2
            End Try

            If dblIdentificador > 0 Then
                Exit For
            End If

        Next

        strSelect2 = "select T_ClaveMov from R_TablaMovtos where T_Bloqueo = 1 and T_PC = '" & Environment.MachineName.Trim & "' and " & strCondition
        intI = 1

        Do
            cmdConsulta.CommandText = strSelect2
            Try
                TipoMov = cmdConsulta.ExecuteScalar()
                If TipoMov Is Nothing Then
                    If bEstado = False Then
                        conSQL.Close()
                    End If
                    Return 0
                End If
            Catch ex2
            End Try

            If TipoMov.Trim.Length > 0 Then
                Exit Do
            End If

            intI = intI + 1
        Loop While intI <= 5

        ' The release ignores strCondition, so it unlocks every R_TablaMovtos row held by this
        ' machine.
        strUpdate2 = "update R_TablaMovtos set T_Bloqueo = 0, T_PC = '' where T_Bloqueo = 1 and T_PC = '" & Environment.MachineName.Trim & "'"
        cmdConsulta.CommandText = strUpdate2
        Try
            cmdConsulta.ExecuteScalar()
        Catch ex2
            If bEstado = False Then
                conSQL.Close()
            End If
            Return -3
        End Try

        If bEstado = False Then
            conSQL.Close()
        End If
        Return dblIdentificador
    End Function

    Private strTipoMov As String
    ''' <summary>
    ''' Holds the movement key read by the most recent GetFolioCaja or getFolioMov call; both clear
    ''' it on entry.
    ''' </summary>
    Public Property TipoMov() As String
        Get
            Return strTipoMov
        End Get
        Set(ByVal Value As String)
            strTipoMov = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads every r_fisicos row into dtInventarios as text in seven positional columns, so the
    ''' table needs at least seven columns that accept strings. It returns "1" on success and "0" on
    ''' any error. In both cases it closes the connection, even when the caller had it open.
    ''' </summary>
    Public Function GetInventarios(ByVal conSQL As SqlConnection, ByVal dtInventarios As DataTable)
        Dim strSelect As String
        Dim cmdConsulta As SqlCommand
        Dim sqlDr As SqlDataReader
        Dim newRow As DataRow

        Try
            If conSQL.State = ConnectionState.Closed Then
                conSQL.Open()
            End If

            ' A null F_Referencia is returned as 20 spaces.
            strSelect = "Select F_folio,F_FechaIni,F_FechaFin,F_Status,F_usuario,F_Tipo," _
                            & "isnull(F_Referencia,space(20)) as F_Referencia " _
                            & "From r_fisicos "

            cmdConsulta = New SqlCommand(strSelect, conSQL)
            sqlDr = cmdConsulta.ExecuteReader
            ' The clear comes after ExecuteReader, so a failing query leaves the table's earlier
            ' rows in place.
            dtInventarios.Clear()

            While sqlDr.Read
                newRow = dtInventarios.NewRow

                newRow.Item(0) = sqlDr.GetValue(0).ToString
                newRow.Item(1) = sqlDr.GetValue(1).ToString
                newRow.Item(2) = sqlDr.GetValue(2).ToString
                newRow.Item(3) = sqlDr.GetValue(3).ToString
                newRow.Item(4) = sqlDr.GetValue(4).ToString
                newRow.Item(5) = sqlDr.GetValue(5).ToString
                newRow.Item(6) = sqlDr.GetValue(6).ToString
                dtInventarios.Rows.Add(newRow)
            End While
            sqlDr.Close()
            conSQL.Close()
            Return "1"
        Catch
            conSQL.Close()
            Return "0"
        End Try

    End Function

End Class
