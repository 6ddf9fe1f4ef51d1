' Example: what the branch program does at the day's close. Run it from the branch folder, which
' holds Temp\ and Pendientes\:
'   MONO_IOMAP=all mono Ejemplo.exe CONNECTION-FILE COMPANY BRANCH yyyy-mm-dd
Module Ejemplo
    Sub Main(ByVal args As String())
        Dim strCon As String = New Herramientas.Conexiones().GetStringConnection(args(0))
        Dim dtFecha As Date = Date.ParseExact(args(3), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Dim strRet As String = ""
        Dim boolRecetas As Boolean = New Herramientas.Recetas().GeneraMovimientos(New SqlConnection(strCon), CInt(args(1)), CInt(args(2)), dtFecha, strRet)
        Console.WriteLine("GeneraMovimientos: " & boolRecetas & " " & strRet)
        Console.WriteLine("Enviar: " & New Herramientas.EnviaArchivosEvneza().Enviar(IO.Directory.GetCurrentDirectory, True).ToString)
    End Sub
End Module
