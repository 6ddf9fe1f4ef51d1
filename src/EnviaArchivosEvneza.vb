''' <summary>
''' Uploads each pending .Evneza file to the WSEvnezaCorp web service and, on success, moves it into
''' Enviados\year\month by its creation date. Prueba.Con in Pendientes acts as a flag: it is present
''' after a successful upload and removed after a failed one. Without the flag, only a forced call
''' proceeds, and the first failure stops the batch.
''' </summary>
Public Class EnviaArchivosEvneza
    Public Function Enviar(ByVal strRutaBase As String, ByRef boolForzar As Boolean)

        ' Without the flag, boolForzar must be True or the method returns False before touching
        ' any file.
        If System.IO.File.Exists(strRutaBase & "\Pendientes\Prueba.Con") = False Then
            If boolForzar = False Then Return False
        End If

        Dim mPendientes As String
        mPendientes = strRutaBase & "\Pendientes"
        Dim arrArchivos() As String
        Try
            arrArchivos = System.IO.Directory.GetFiles(mPendientes, "*.Evneza")
        Catch ex As Exception
            Return False
        End Try

        Dim strArchivoPendiente As String
        Dim objWS As New WSEvnezaCorp.Service1


        For Each strArchivoPendiente In arrArchivos
            Dim strNombreArchivo As String
            strNombreArchivo = System.IO.Path.GetFileName(strArchivoPendiente)

            If strNombreArchivo.ToUpper.Contains(".EVNEZA") = False Then
                Continue For
            End If

            Dim mFechaCreacion As Date
            mFechaCreacion = System.IO.File.GetCreationTime(strArchivoPendiente)

            Dim strAno As String
            strAno = mFechaCreacion.Year.ToString.Trim
            Dim strMes As String
            ' The month is zero-padded, so a file created in March 2024 goes to Enviados\2024\03.
            strMes = mFechaCreacion.Month.ToString.Trim.PadLeft(2, "0"c)

            Dim strRutaEnviados As String
            strRutaEnviados = strRutaBase & "\Enviados\" & strAno & "\" & strMes

            If System.IO.Directory.Exists(strRutaBase & "\Enviados\") = False Then
                System.IO.Directory.CreateDirectory(strRutaBase & "\Enviados\")
            End If
            If System.IO.Directory.Exists(strRutaBase & "\Enviados\" & strAno & "\") = False Then
                System.IO.Directory.CreateDirectory(strRutaBase & "\Enviados\" & strAno & "\")
            End If

            If System.IO.Directory.Exists(strRutaEnviados & "\") = False Then
                System.IO.Directory.CreateDirectory(strRutaEnviados & "\")
            End If


            Dim arrBytes() As Byte
            arrBytes = System.IO.File.ReadAllBytes(strArchivoPendiente)

            Dim intResp As Integer = 0
            Try
                ' A thrown call leaves intResp at 0, so it counts as a failure.
                intResp = objWS.RecibeArchivo(arrBytes, strNombreArchivo)
            Catch ex As Exception

            End Try
            ' A non-positive reply removes the flag and stops the loop, leaving this and later
            ' files in Pendientes; the method still returns 0.
            If intResp <= 0 Then
                If System.IO.File.Exists(strRutaBase & "\Pendientes\Prueba.Con") Then System.IO.File.Delete(strRutaBase & "\Pendientes\Prueba.Con")
                Exit For
            Else
                If System.IO.File.Exists(strRutaBase & "\Pendientes\Prueba.Con") = False Then
                    System.IO.File.WriteAllText(strRutaBase & "\Pendientes\Prueba.Con", "Archivo Bandera")
                End If
                ' The move fails if a file of the same name already exists in the month folder.
                System.IO.File.Move(strArchivoPendiente, strRutaEnviados & "\" & strNombreArchivo)
            End If
        Next

        Return 0
    End Function
End Class
