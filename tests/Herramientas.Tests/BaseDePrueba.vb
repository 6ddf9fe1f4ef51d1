' Test helper: a new SQLite database behind the SQL Server stand-in, with the library's schema.
Friend Module BaseDePrueba
    Friend Function BaseNueva() As String
        Dim intPuerto As Integer = ServidorTds.Inicia(0, IO.Path.GetTempFileName())
        Dim strCon As String = "Data Source=127.0.0.1," & intPuerto & ";User ID=sa;Password=sa"
        Ejecuta(strCon, IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "Esquema.sql")))
        Return strCon
    End Function

    ' Runs one statement whose values go in as @p0, @p1 and so on; gives its first value.
    Friend Function Ejecuta(ByVal strCon As String, ByVal strSql As String, ByVal ParamArray valores() As Object) As Object
        Using con As New SqlConnection(strCon)
            con.Open()
            Dim cmd As New SqlCommand(strSql, con)
            For i As Integer = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Module
