' Stand-in for the head-office web services: not those services. A small SOAP 1.1 server on
' 127.0.0.1 (HttpListener) that answers the operations of the clients in src/WSEvnezaCorp
' (/Service1.asmx) and src/WsRax (/Service.asmx), document/literal, from a folder of its own:
'   FOLDER/NAME                      each file that RecibeArchivo receives
'   FOLDER/BRANCH/NAME               the files waiting for a branch (EnviaLista, EnviaArchivo)
'   FOLDER/LeerPedido_BRANCH_TYPE_ORDER.xml, FOLDER/LeerCabTraspasos_BRANCH.xml and
'   FOLDER/LeeDetTraspasos_BRANCH_ORIGIN_FOLIO.xml   the DataSets (XML with their schema)
' Start: mono ServiciosCorp.exe PORT FOLDER
Public Module Programa
    Public Sub Main(ByVal args As String())
        ServidorSoap.Inicia(CInt(args(0)), args(1))
        Console.WriteLine("ServiciosCorp en http://127.0.0.1:" & args(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Public Class ServidorSoap
    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"

    ' Listens on 127.0.0.1 until the returned listener is stopped.
    Public Shared Function Inicia(ByVal intPuerto As Integer, ByVal strCarpeta As String) As HttpListener
        Dim escucha As New HttpListener
        escucha.Prefixes.Add("http://127.0.0.1:" & intPuerto & "/")
        escucha.Start()
        Dim hilo As New Threading.Thread(
            Sub()
                While escucha.IsListening
                    Try
                        Atiende(escucha.GetContext(), strCarpeta)
                    Catch ex As Exception
                        ' A lost client, or the listener stopped, which ends the loop.
                    End Try
                End While
            End Sub)
        hilo.IsBackground = True
        hilo.Start()
        Return escucha
    End Function

    Private Shared Sub Atiende(ByVal contexto As HttpListenerContext, ByVal strCarpeta As String)
        Dim texto As New StringBuilder
        Dim xw As XmlWriter = XmlWriter.Create(texto, New XmlWriterSettings With {.Encoding = Encoding.UTF8})
        xw.WriteStartElement("soap", "Envelope", SoapNs)
        xw.WriteStartElement("soap", "Body", SoapNs)
        Try
            Dim solicitud As New XmlDocument
            solicitud.Load(contexto.Request.InputStream)
            ' The operation comes only from the first element of the SOAP Body. The SOAPAction
            ' header, the HTTP method and the URL path are never read, so a request to any path on
            ' the port is served. An ASMX service, by default, dispatches by SOAPAction and
            ' answers only at its own .asmx address.
            Dim operacion As XmlElement = solicitud.GetElementsByTagName("Body", SoapNs)(0).SelectSingleNode("*")
            Dim p As New Dictionary(Of String, String)
            For Each parametro As XmlNode In operacion.SelectNodes("*")
                p(parametro.LocalName) = parametro.InnerText
            Next
            Dim salidas As New List(Of KeyValuePair(Of String, Object))
            Dim resultado As Object
            Select Case operacion.LocalName
                Case "RecibeArchivo"
                    Dim bytes As Byte() = Convert.FromBase64String(p("docbinaryarray"))
                    File.WriteAllBytes(Path.Combine(strCarpeta, Path.GetFileName(p("NombreArchivo"))), bytes)
                    resultado = 1
                    salidas.Add(New KeyValuePair(Of String, Object)("docbinaryarray", bytes))
                Case "EnviaLista"
                    Dim strSucursal As String = Path.Combine(strCarpeta, p("NumSuc"))
                    Dim nombres As New List(Of String)
                    If Directory.Exists(strSucursal) Then
                        For Each strArchivo As String In Directory.GetFiles(strSucursal)
                            nombres.Add(Path.GetFileName(strArchivo))
                        Next
                    End If
                    resultado = Encoding.UTF8.GetBytes(String.Join(vbCrLf, nombres))
                Case "EnviaArchivo"
                    resultado = File.ReadAllBytes(Path.Combine(strCarpeta, p("NumSuc"), Path.GetFileName(p("sLine"))))
                Case "PruebaConexion"
                    resultado = "Conectado"
                Case "LeerPedido"
                    resultado = DataSetDe(strCarpeta, "LeerPedido_" & p("intSucursal") & "_" & p("strTipoSuc") & "_" & p("strPedido"), "dsPedidoR", salidas)
                Case "LeerCabTraspasos"
                    resultado = DataSetDe(strCarpeta, "LeerCabTraspasos_" & p("intSucursal"), "dsTraspasos", salidas)
                Case "LeeDetTraspasos"
                    resultado = DataSetDe(strCarpeta, "LeeDetTraspasos_" & p("intSucursal") & "_" & p("intOrigen") & "_" & p("intFolio"), "dsDetTraspaso", salidas)
                Case Else
                    Throw New NotSupportedException("No such operation: " & operacion.LocalName)
            End Select
            salidas.Insert(0, New KeyValuePair(Of String, Object)(operacion.LocalName & "Result", resultado))
            xw.WriteStartElement(operacion.LocalName & "Response", operacion.NamespaceURI)
            For Each salida As KeyValuePair(Of String, Object) In salidas
                xw.WriteStartElement(salida.Key, operacion.NamespaceURI)
                If TypeOf salida.Value Is Data.DataSet Then
                    CType(salida.Value, Data.DataSet).WriteXmlSchema(xw)
                    CType(salida.Value, Data.DataSet).WriteXml(xw, Data.XmlWriteMode.DiffGram)
                ElseIf TypeOf salida.Value Is Byte() Then
                    xw.WriteString(Convert.ToBase64String(salida.Value))
                Else
                    xw.WriteString(salida.Value.ToString())
                End If
                xw.WriteEndElement()
            Next
            xw.WriteEndElement()
        Catch ex As Exception
            contexto.Response.StatusCode = 500
            xw.WriteStartElement("soap", "Fault", SoapNs)
            xw.WriteElementString("faultcode", "soap:Server")
            xw.WriteElementString("faultstring", ex.Message)
            xw.WriteEndElement()
        End Try
        xw.WriteEndElement()
        xw.WriteEndElement()
        xw.Close()
        Dim respuesta As Byte() = Encoding.UTF8.GetBytes(texto.ToString().Replace("encoding=""utf-16""", "encoding=""utf-8"""))
        contexto.Response.ContentType = "text/xml; charset=utf-8"
        contexto.Response.OutputStream.Write(respuesta, 0, respuesta.Length)
        contexto.Response.Close()
    End Sub

    ' The DataSet kept for these inputs and "OK", or an empty DataSet and a message.
    Private Shared Function DataSetDe(ByVal strCarpeta As String, ByVal strNombre As String, ByVal strSalida As String, ByVal salidas As List(Of KeyValuePair(Of String, Object))) As String
        Dim ds As New Data.DataSet
        Dim strArchivo As String = Path.Combine(strCarpeta, strNombre & ".xml")
        If File.Exists(strArchivo) Then ds.ReadXml(strArchivo)
        salidas.Add(New KeyValuePair(Of String, Object)(strSalida, ds))
        Return If(File.Exists(strArchivo), "OK", "No hay datos: " & strNombre)
    End Function
End Class
