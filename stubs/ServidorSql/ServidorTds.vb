' Stand-in for SQL Server: not SQL Server. A small TDS server on 127.0.0.1 that speaks what the
' library's SqlClient sends (PRELOGIN answered "encryption not supported", LOGIN7, SQL batches,
' sp_executesql RPCs, transaction-manager requests) and hands the SQL on to SQLite
' (Mono.Data.Sqlite), after turning the T-SQL that the library writes into SQLite's.
' Start: mono ServidorSql.exe PORT DATABASE-FILE [SCRIPT...] (port 0 takes a free one); each
' T-SQL script named after the database file is run on it first.
Public Module Programa
    Public Sub Main(ByVal args As String())
        For i As Integer = 2 To args.Length - 1
            ServidorTds.Carga(args(1), File.ReadAllText(args(i)))
        Next
        Console.WriteLine("ServidorSql en 127.0.0.1," & ServidorTds.Inicia(CInt(args(0)), args(1)))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Public Class ServidorTds
    ' Latin1_General_CI_AS, sent at login and with every nvarchar column.
    Private Shared ReadOnly Colacion As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared lngUltimaTransaccion As Long
    Private ReadOnly red As NetworkStream
    Private ReadOnly conSqlite As SqliteConnection
    Private trnSqlite As SqliteTransaction
    Private lngTransaccion As Long

    Private Sub New(ByVal strBase As String, ByVal cliente As TcpClient)
        red = cliente.GetStream()
        conSqlite = New SqliteConnection("Data Source=" & strBase & ";Version=3;Default Timeout=10")
    End Sub

    ' Runs a T-SQL script on the database file, in SQLite's words.
    Public Shared Sub Carga(ByVal strBase As String, ByVal strScript As String)
        Using con As New SqliteConnection("Data Source=" & strBase & ";Version=3"), cmd As New SqliteCommand(Traduce(strScript), con)
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' Listens on 127.0.0.1 and serves each client on a thread of its own; gives the port.
    Public Shared Function Inicia(ByVal intPuerto As Integer, ByVal strBase As String) As Integer
        Dim escucha As New TcpListener(IPAddress.Loopback, intPuerto)
        escucha.Start()
        Dim hilo As New Threading.Thread(
            Sub()
                Do
                    Dim sesion As New ServidorTds(strBase, escucha.AcceptTcpClient())
                    Dim hiloSesion As New Threading.Thread(AddressOf sesion.Atiende)
                    hiloSesion.IsBackground = True
                    hiloSesion.Start()
                Loop
            End Sub)
        hilo.IsBackground = True
        hilo.Start()
        Return CType(escucha.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Sub Atiende()
        Try
            conSqlite.Open()
            Do
                Dim tipo As Byte
                Dim datos As Byte() = LeeMensaje(tipo)
                If datos Is Nothing Then Exit Do
                Dim salida As New MemoryStream
                Dim w As New BinaryWriter(salida, Encoding.Unicode)
                Select Case tipo
                    Case &H12 ' PRELOGIN: VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
                        w.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2, 0, 0})
                    Case &H10 ' LOGIN7: user and password taken as given
                        ' The database named in the login is ignored. This ENVCHANGE always names
                        ' master, and every statement runs on the one SQLite file, where SQL
                        ' Server would switch to the login's database.
                        CambiaEntorno(w, 1, Encoding.Unicode.GetBytes("master"), 6, New Byte() {}, 0)
                        CambiaEntorno(w, 7, Colacion, 5, New Byte() {}, 0)
                        Dim strNombre As String = "ServidorSql"
                        w.Write(CByte(&HAD))
                        w.Write(CShort(10 + strNombre.Length * 2))
                        w.Write(New Byte() {1, &H74, 0, 0, 4, CByte(strNombre.Length)})
                        w.Write(strNombre.ToCharArray())
                        w.Write(New Byte() {11, 0, 0, 0})
                        Hecho(w, &HFD, 0, 0, 0)
                    Case &H1 ' SQL batch behind ALL_HEADERS
                        Dim intInicio As Integer = BitConverter.ToInt32(datos, 0)
                        Ejecuta(w, Encoding.Unicode.GetString(datos, intInicio, datos.Length - intInicio), Nothing, False)
                    Case &H3
                        Rpc(w, datos)
                    Case &HE
                        Transaccion(w, BitConverter.ToUInt16(datos, BitConverter.ToInt32(datos, 0)))
                    Case &H6 ' attention
                        ' Each message is run to its end before the next is read, so an attention
                        ' finds nothing running and is answered with DONE_ATTN at once. SQL Server
                        ' would instead cancel the request still in progress.
                        Hecho(w, &HFD, &H20, 0, 0)
                End Select
                Envia(salida.ToArray())
            Loop
        Catch ex As Exception
            ' A broken or unreadable connection ends this session only.
        Finally
            conSqlite.Dispose()
            red.Dispose()
        End Try
    End Sub

    ' Reads the packets of one message up to the one marked end of message.
    Private Function LeeMensaje(ByRef tipo As Byte) As Byte()
        Dim mensaje As New MemoryStream
        Dim encabezado(7) As Byte
        Do
            If Not Lee(encabezado) Then Return Nothing
            tipo = encabezado(0)
            ' A pooled connection used again comes with the reset flag: its open transaction ends.
            If (encabezado(1) And 8) <> 0 AndAlso trnSqlite IsNot Nothing Then
                trnSqlite.Rollback()
                trnSqlite = Nothing
            End If
            Dim cuerpo(encabezado(2) * 256 + encabezado(3) - 9) As Byte
            If Not Lee(cuerpo) Then Return Nothing
            mensaje.Write(cuerpo, 0, cuerpo.Length)
        Loop Until (encabezado(1) And 1) = 1
        Return mensaje.ToArray()
    End Function

    Private Function Lee(ByVal buffer As Byte()) As Boolean
        Dim intLeidos As Integer = 0
        While intLeidos < buffer.Length
            Dim intN As Integer = red.Read(buffer, intLeidos, buffer.Length - intLeidos)
            If intN = 0 Then Return False
            intLeidos += intN
        End While
        Return True
    End Function

    ' Sends a reply in packets of at most 4096 bytes, the login packet size.
    Private Sub Envia(ByVal datos As Byte())
        Dim intPos As Integer = 0
        Dim intPaquete As Integer = 1
        Do
            Dim intN As Integer = Math.Min(4088, datos.Length - intPos)
            Dim intFin As Integer = If(intPos + intN = datos.Length, 1, 0)
            red.Write(New Byte() {4, CByte(intFin), CByte((intN + 8) >> 8), CByte((intN + 8) And 255), 0, 0, CByte(intPaquete And 255), 0}, 0, 8)
            red.Write(datos, intPos, intN)
            intPos += intN
            intPaquete += 1
        Loop Until intPos = datos.Length
    End Sub

    Private Shared Sub CambiaEntorno(ByVal w As BinaryWriter, ByVal tipo As Byte, ByVal nuevo As Byte(), ByVal intNuevo As Integer, ByVal anterior As Byte(), ByVal intAnterior As Integer)
        w.Write(CByte(&HE3))
        w.Write(CShort(3 + nuevo.Length + anterior.Length))
        w.Write(tipo)
        w.Write(CByte(intNuevo))
        w.Write(nuevo)
        w.Write(CByte(intAnterior))
        w.Write(anterior)
    End Sub

    Private Shared Sub Hecho(ByVal w As BinaryWriter, ByVal token As Byte, ByVal estado As Short, ByVal comando As Short, ByVal filas As Long)
        w.Write(token)
        w.Write(estado)
        w.Write(comando)
        w.Write(filas)
    End Sub

    ' TM_BEGIN_XACT (5), TM_COMMIT_XACT (7) and TM_ROLLBACK_XACT (8), answered with their ENVCHANGE.
    Private Sub Transaccion(ByVal w As BinaryWriter, ByVal intTipo As Integer)
        If intTipo = 5 Then
            trnSqlite = conSqlite.BeginTransaction()
            lngTransaccion = Threading.Interlocked.Increment(lngUltimaTransaccion)
            CambiaEntorno(w, 8, BitConverter.GetBytes(lngTransaccion), 8, New Byte() {}, 0)
        Else
            ' Any request other than 5 and 7 rolls the whole SQLite transaction back, including a
            ' save point request and a rollback to a named save point. SQL Server would keep that
            ' save point or return to it.
            If trnSqlite IsNot Nothing Then
                If intTipo = 7 Then trnSqlite.Commit() Else trnSqlite.Rollback()
            End If
            trnSqlite = Nothing
            CambiaEntorno(w, CByte(If(intTipo = 7, 9, 10)), New Byte() {}, 0, BitConverter.GetBytes(lngTransaccion), 8)
        End If
        Hecho(w, &HFD, 0, 0, 0)
    End Sub

    ' sp_executesql: the statement, its declaration, then the values of its parameters.
    Private Sub Rpc(ByVal w As BinaryWriter, ByVal datos As Byte())
        Dim r As New BinaryReader(New MemoryStream(datos), Encoding.Unicode)
        r.BaseStream.Position = BitConverter.ToInt32(datos, 0)
        Dim intNombre As Integer = r.ReadUInt16()
        ' The procedure's id or name is read and skipped, so every RPC runs as sp_executesql. SQL
        ' Server would run whichever procedure the request names.
        If intNombre = &HFFFF Then r.ReadUInt16() Else r.ReadChars(intNombre)
        r.ReadUInt16()
        Dim strSql As String = ""
        Dim parametros As New List(Of SqliteParameter)
        Dim intParametro As Integer = 0
        While r.BaseStream.Position < r.BaseStream.Length
            Dim strNombre As New String(r.ReadChars(r.ReadByte()))
            r.ReadByte()
            Dim valor As Object = LeeValor(r)
            intParametro += 1
            If intParametro = 1 Then
                strSql = valor
            ElseIf intParametro > 2 Then
                parametros.Add(New SqliteParameter(strNombre, valor))
            End If
        End While
        Ejecuta(w, strSql, parametros, True)
    End Sub

    ' The value of one RPC parameter: nvarchar (also max), int, bit, float and datetime.
    Private Shared Function LeeValor(ByVal r As BinaryReader) As Object
        Dim tipo As Byte = r.ReadByte()
        If tipo = &HE7 OrElse tipo = &HEF Then
            Dim intMaximo As Integer = r.ReadUInt16()
            r.ReadBytes(5)
            If intMaximo <> &HFFFF Then
                Dim intLargo As Integer = r.ReadUInt16()
                If intLargo = &HFFFF Then Return DBNull.Value
                Return Encoding.Unicode.GetString(r.ReadBytes(intLargo))
            End If
            If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
            Dim texto As New MemoryStream
            Dim intTrozo As Integer = r.ReadInt32()
            While intTrozo > 0
                texto.Write(r.ReadBytes(intTrozo), 0, intTrozo)
                intTrozo = r.ReadInt32()
            End While
            Return Encoding.Unicode.GetString(texto.ToArray())
        End If
        r.ReadByte()
        Dim intBytes As Integer = r.ReadByte()
        If intBytes = 0 Then Return DBNull.Value
        Select Case tipo
            Case &H68
                Return r.ReadByte() <> 0
            Case &H6D
                If intBytes = 4 Then Return CDbl(r.ReadSingle())
                Return r.ReadDouble()
            Case &H6F
                Dim fecha As Date = New Date(1900, 1, 1).AddDays(r.ReadInt32())
                Return fecha.AddMilliseconds(Math.Round(r.ReadInt32() / 0.3)).ToString("yyyy-MM-dd HH:mm:ss")
            Case Else
                Select Case intBytes
                    Case 1 : Return CInt(r.ReadByte())
                    Case 2 : Return CInt(r.ReadInt16())
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
        End Select
    End Function

    ' Runs the SQL on SQLite: each result set with its rows, the row count, or an ERROR token.
    Private Sub Ejecuta(ByVal w As BinaryWriter, ByVal strSql As String, ByVal parametros As List(Of SqliteParameter), ByVal boolProc As Boolean)
        Dim token As Byte = If(boolProc, &HFF, &HFD)
        Try
            Using cmd As New SqliteCommand(Traduce(strSql), conSqlite, trnSqlite)
                If parametros IsNot Nothing Then cmd.Parameters.AddRange(parametros.ToArray())
                Using lector As SqliteDataReader = cmd.ExecuteReader()
                    Do
                        If lector.FieldCount > 0 Then Hecho(w, token, &H11, &HC1, Resultado(w, lector))
                    Loop While lector.NextResult()
                    Hecho(w, token, &H10, 0, Math.Max(lector.RecordsAffected, 0))
                End Using
            End Using
        Catch ex As Exception
            Dim strServidor As String = "ServidorSql"
            Dim strMensaje As String = If(ex.Message.Length > 2000, ex.Message.Substring(0, 2000), ex.Message)
            w.Write(CByte(&HAA))
            w.Write(CShort(14 + strMensaje.Length * 2 + strServidor.Length * 2))
            ' Every failure goes out as error 50000, state 1, class 16, carrying SQLite's message,
            ' whereas SQL Server gives each error its own number and text.
            w.Write(50000)
            w.Write(New Byte() {1, 16})
            w.Write(CShort(strMensaje.Length))
            w.Write(strMensaje.ToCharArray())
            w.Write(CByte(strServidor.Length))
            w.Write(strServidor.ToCharArray())
            w.Write(CByte(0))
            w.Write(1)
            Hecho(w, token, 2, 0, 0)
        End Try
        If boolProc Then Hecho(w, &HFE, 0, 0, 0)
    End Sub

    ' COLMETADATA and the ROW tokens of one result set, read whole before anything is written.
    Private Shared Function Resultado(ByVal w As BinaryWriter, ByVal lector As SqliteDataReader) As Integer
        Dim filas As New List(Of Object())
        While lector.Read()
            Dim valores(lector.FieldCount - 1) As Object
            lector.GetValues(valores)
            filas.Add(valores)
        End While
        Dim tipos(lector.FieldCount - 1) As Byte
        w.Write(CByte(&H81))
        w.Write(CShort(lector.FieldCount))
        For i As Integer = 0 To lector.FieldCount - 1
            tipos(i) = TipoDe(filas, i)
            w.Write(0)
            w.Write(CShort(1))
            Select Case tipos(i)
                Case 4 : w.Write(New Byte() {&H26, 4})
                Case 8 : w.Write(New Byte() {&H26, 8})
                Case 1 : w.Write(New Byte() {&H68, 1})
                Case &H6D, &H6F : w.Write(New Byte() {tipos(i), 8})
                Case Else
                    w.Write(CByte(&HE7))
                    w.Write(CShort(8000))
                    w.Write(Colacion)
            End Select
            w.Write(CByte(lector.GetName(i).Length))
            w.Write(lector.GetName(i).ToCharArray())
        Next
        For Each valores As Object() In filas
            w.Write(CByte(&HD1))
            For i As Integer = 0 To valores.Length - 1
                Dim valor As Object = valores(i)
                Dim boolNulo As Boolean = valor Is Nothing OrElse TypeOf valor Is DBNull
                If tipos(i) = &HE7 Then
                    Dim strValor As String = If(boolNulo, "", Convert.ToString(valor))
                    w.Write(CShort(If(boolNulo, -1, strValor.Length * 2)))
                    w.Write(strValor.ToCharArray())
                    Continue For
                End If
                w.Write(CByte(If(boolNulo, 0, If(tipos(i) > 8, 8, tipos(i)))))
                If boolNulo Then Continue For
                Select Case tipos(i)
                    Case 1 : w.Write(Convert.ToBoolean(valor))
                    Case 4 : w.Write(Convert.ToInt32(valor))
                    Case 8 : w.Write(Convert.ToInt64(valor))
                    Case &H6D : w.Write(Convert.ToDouble(valor))
                    Case &H6F
                        Dim fecha As Date = Convert.ToDateTime(valor)
                        w.Write(CInt((fecha.Date - New Date(1900, 1, 1)).TotalDays))
                        w.Write(CInt(fecha.TimeOfDay.TotalMilliseconds * 0.3))
                End Select
            Next
        Next
        Return filas.Count
    End Function

    ' The column's type from its first value: bit (1), int (4), bigint (8), float, datetime or nvarchar.
    Private Shared Function TipoDe(ByVal filas As List(Of Object()), ByVal i As Integer) As Byte
        For Each valores As Object() In filas
            If valores(i) Is Nothing OrElse TypeOf valores(i) Is DBNull Then Continue For
            Select Case Type.GetTypeCode(valores(i).GetType())
                Case TypeCode.Boolean : Return 1
                Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32 : Return 4
                Case TypeCode.Int64
                    For Each otros As Object() In filas
                        If TypeOf otros(i) Is Long AndAlso Math.Abs(CLng(otros(i))) > Integer.MaxValue Then Return 8
                    Next
                    Return 4
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : Return &H6D
                Case TypeCode.DateTime : Return &H6F
            End Select
            Exit For
        Next
        ' A column whose values are all null, or that has no rows, is sent as nvarchar. SQL Server
        ' reports the column's declared type.
        Return &HE7
    End Function

    ' The T-SQL that the library sends, in SQLite's words. Like SQL Server, an empty in () is refused.
    Private Shared Function Traduce(ByVal strSql As String) As String
        Dim opciones As RegexOptions = RegexOptions.IgnoreCase
        If Regex.IsMatch(strSql, "\bin\s*\(\s*\)", opciones) Then Throw New ArgumentException("Incorrect syntax near ')'.")
        ' Only the five T-SQL forms handled in this function are rewritten. Any other T-SQL
        ' reaches SQLite unchanged and either fails there or does what SQLite does with it.
        strSql = Regex.Replace(strSql, "convert\s*\(\s*datetime\s*,\s*'(\d+)/(\d+)/(\d+)(?:\s+(\d+:\d\d:\d\d))?'\s*,\s*103\s*\)",
            Function(m) String.Format("'{0:0000}-{1:00}-{2:00} {3}'", CInt(m.Groups(3).Value), CInt(m.Groups(2).Value), CInt(m.Groups(1).Value),
                                      If(m.Groups(4).Success, m.Groups(4).Value.PadLeft(8, "0"c), "00:00:00")), opciones)
        strSql = Regex.Replace(strSql, "convert\s*\(\s*char\s*,\s*([\w.]+)\s*,\s*112\s*\)", "strftime('%Y%m%d',$1)", opciones)
        strSql = Regex.Replace(strSql, "\bisnull\s*\(", "ifnull(", opciones)
        strSql = Regex.Replace(strSql, "\bgetdate\s*\(\s*\)", "datetime('now','localtime')", opciones)
        Return Regex.Replace(strSql, "\bspace\s*\(\s*(\d+)\s*\)", "printf('%$1s','')", opciones)
    End Function
End Class
