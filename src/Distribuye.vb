''' <summary>
''' Splits a text file line by line, writing each line that names one of three tables into its own
''' one-line file under ..\BandejaDeSalida, prefixed per table.
''' </summary>
Public Class Distribuye


    Public Function DistribuyeMovimiento(ByVal strArchivo As String)
        Dim strLinea As String

        Dim objRead As New System.IO.StreamReader(strArchivo)
        Try
            strLinea = objRead.ReadLine
            Do While strLinea IsNot Nothing
                Dim strDestino As String
                Dim strDestinoDet As String
                Dim strDestinoGS As String

                ' The three checks are independent, so a line naming several tables is written
                ' once per match.
                If strLinea.ToUpper.Contains("R_CABTRASPASOS") Then
                    ' strArchivo needs at least 17 characters: characters 15–17 choose the
                    ' subfolder, characters 5–7 follow the CT prefix, and the full name comes
                    ' last.
                    strDestino = "..\BandejaDeSalida\" & strArchivo.Substring(14, 3) & "\CT" & strArchivo.Substring(4, 3) & strArchivo
                    GeneraNewArchivo(strArchivo, strLinea, strDestino)
                End If

                If strLinea.ToUpper.Contains("R_DETTRASPASOS") Then
                    strDestinoDet = "..\BandejaDeSalida\" & strArchivo.Substring(14, 3) & "\DT" & strArchivo.Substring(4, 3) & strArchivo
                    GeneraNewArchivo(strArchivo, strLinea, strDestinoDet)
                End If

                If strLinea.ToUpper.Contains("R_TARJETASPROPIAS") Then
                    strDestinoGS = "..\BandejaDeSalida\" & "GS" & strArchivo.Substring(4, 3) & strArchivo
                    GeneraNewArchivo(strArchivo, strLinea, strDestinoGS)
                End If
                strLinea = objRead.ReadLine
            Loop
        Finally
            objRead.Close()
        End Try
        Return 1
    End Function

    Private Sub GeneraNewArchivo(ByVal strFile As String, ByVal strCommand As String, ByVal strDestino As String)

        ' The temp file lands in the current directory, matching the source path built for the
        ' move; File.Move throws if the destination exists.
        Dim objWrite As New System.IO.StreamWriter(strFile & ".tmp")
        objWrite.WriteLine(strCommand)
        objWrite.Close()

        System.IO.File.Move(System.IO.Directory.GetCurrentDirectory & "\" & strFile & ".tmp", strDestino)
    End Sub
End Class
