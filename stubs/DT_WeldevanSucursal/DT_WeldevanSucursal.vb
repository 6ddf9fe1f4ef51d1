' Stand-in for the outside DT_WeldevanSucursal library: only the two members that Recetas calls.
' Paths may come with Windows backslashes; under Mono, MONO_IOMAP=all resolves them.
Public Class DT_WeldevanSucursal
    ' Runs each non-blank line of the file as one statement on the connection, opening it
    ' when it is closed and closing it again afterwards.
    Public Sub MEjecutaArchivoSQL(ByVal strArchivo As String, ByVal conSQL As System.Data.SqlClient.SqlConnection)
        Dim boolAbrio As Boolean = conSQL.State = System.Data.ConnectionState.Closed
        If boolAbrio Then conSQL.Open()
        Try
            For Each strLinea As String In System.IO.File.ReadAllLines(strArchivo)
                If strLinea.Trim.Length = 0 Then Continue For
                Using cmdLinea As New System.Data.SqlClient.SqlCommand(strLinea, conSQL)
                    cmdLinea.ExecuteNonQuery()
                End Using
            Next
        Finally
            If boolAbrio Then conSQL.Close()
        End Try
    End Sub

    ' Moves the file into the folder under its own name.
    Public Sub MMoverArchivo(ByVal strArchivo As String, ByVal strCarpeta As String)
        System.IO.File.Move(strArchivo, System.IO.Path.Combine(strCarpeta, System.IO.Path.GetFileName(strArchivo.Replace("\", "/"))))
    End Sub
End Class
