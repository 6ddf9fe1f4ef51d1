' The head-office tests share the stand-in's port, which the tests' App.config names.
<Collection("ServiciosCorp")>
Public Class EnviaArchivosEvnezaTests
    ' The tests run inside the test host, whose .config My.Settings would read: the tests' own
    ' App.config is read once here and handed to My.Settings.
    Private Shared ReadOnly boolAppConfig As Boolean = LeeAppConfig()

    ''' <summary>
    ''' Points a file map at the test assembly's own .config and opens its applicationSettings
    ''' section for Herramientas.My.MySettings. It copies each setting's value text, by name, into
    ''' the Default settings object, reached by reflection through the Herramientas assembly. It
    ''' returns True so that the shared field runs it once. If the section is missing, seccion is
    ''' Nothing and the loop throws during type initialization.
    ''' </summary>
    Private Shared Function LeeAppConfig() As Boolean
        Dim mapa As New Configuration.ExeConfigurationFileMap With {.ExeConfigFilename = GetType(EnviaArchivosEvnezaTests).Assembly.Location & ".config"}
        Dim seccion As Configuration.ClientSettingsSection = Configuration.ConfigurationManager.OpenMappedExeConfiguration(mapa, Configuration.ConfigurationUserLevel.None).GetSection("applicationSettings/Herramientas.My.MySettings")
        Dim ajustes As Configuration.ApplicationSettingsBase = GetType(Herramientas.Utilerias).Assembly.GetType("Herramientas.My.MySettings").GetProperty("Default").GetValue(Nothing)
        For Each ajuste As Configuration.SettingElement In seccion.Settings
            ajustes(ajuste.Name) = ajuste.Value.ValueXml.InnerText
        Next
        Return True
    End Function

    ' The port of the stand-in that the settings name, after checking that they name this machine.
    Friend Shared Function PuertoDeServicios() As Integer
        ' Reading boolAppConfig makes sure the settings were copied before any client below is
        ' created.
        Assert.True(boolAppConfig)
        Dim strUrl As String = New Herramientas.WSEvnezaCorp.Service1().Url
        ' Both clients must point at this machine; otherwise the test fails here before any
        ' request goes out.
        Assert.StartsWith("http://127.0.0.1:", strUrl)
        Assert.StartsWith("http://127.0.0.1:", New Herramientas.WsRax.WsRax().Url)
        Return New Uri(strUrl).Port
    End Function

    ''' <summary>
    ''' The folder exists before the server starts. Each caller closes the returned listener in
    ''' Finally, which frees the shared port for the next test in the collection.
    ''' </summary>
    Friend Shared Function IniciaServicios(ByVal strCarpeta As String) As Net.HttpListener
        IO.Directory.CreateDirectory(strCarpeta)
        Return ServidorSoap.Inicia(PuertoDeServicios(), strCarpeta)
    End Function

    ''' <summary>
    ''' Each file's content ends with its own name, so a received copy can be matched to its source.
    ''' boolBandera adds the empty Prueba.Con, whose presence decides whether an unforced Enviar
    ''' sends.
    ''' </summary>
    Private Shared Function SucursalConPendientes(ByVal boolBandera As Boolean, ByVal ParamArray nombres() As String) As String
        Dim strBase As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(strBase, "Pendientes"))
        For Each strNombre As String In nombres
            IO.File.WriteAllText(IO.Path.Combine(strBase, "Pendientes", strNombre), "update R_X set a = 1 -- " & strNombre)
        Next
        If boolBandera Then IO.File.WriteAllText(IO.Path.Combine(strBase, "Pendientes", "Prueba.Con"), "")
        Return strBase
    End Function

    <Fact>
    Public Sub EnviarMandaLosPendientesYLosMueveAEnviados()
        Dim strBase As String = SucursalConPendientes(True, "A.Evneza", "B.Evneza")
        ' Read before sending: the test expects sent files under Enviados, by year and two-digit
        ' month of A's creation time, e.g. Enviados\2024\03 for a file created in March 2024.
        Dim fecha As Date = IO.File.GetCreationTime(IO.Path.Combine(strBase, "Pendientes", "A.Evneza"))
        Dim strRecibidos As String = IO.Path.Combine(strBase, "Corporativo")
        Dim servicios As Net.HttpListener = IniciaServicios(strRecibidos)
        Try
            Call New Herramientas.EnviaArchivosEvneza().Enviar(strBase, False)
        Finally
            ' Closing in Finally frees the port even when Enviar throws.
            servicios.Close()
        End Try
        ' B arrived with its content unchanged.
        Assert.Equal("update R_X set a = 1 -- B.Evneza", IO.File.ReadAllText(IO.Path.Combine(strRecibidos, "B.Evneza")))
        Assert.True(IO.File.Exists(IO.Path.Combine(strRecibidos, "A.Evneza")))
        Dim strEnviados As String = IO.Path.Combine(strBase, "Enviados", fecha.Year.ToString, fecha.Month.ToString("00"))
        Assert.True(IO.File.Exists(IO.Path.Combine(strEnviados, "A.Evneza")))
        Assert.True(IO.File.Exists(IO.Path.Combine(strEnviados, "B.Evneza")))
        ' Only the marker stays, because both sent files left Pendientes.
        Assert.Equal({"Prueba.Con"}, IO.Directory.GetFiles(IO.Path.Combine(strBase, "Pendientes")).Select(Function(f) IO.Path.GetFileName(f)))
    End Sub

    <Fact>
    Public Sub EnviarSinBanderaSoloForzado()
        Dim strBase As String = SucursalConPendientes(False, "A.Evneza")
        Dim strRecibidos As String = IO.Path.Combine(strBase, "Corporativo")
        Dim servicios As Net.HttpListener = IniciaServicios(strRecibidos)
        Try
            ' Without the marker and unforced, Enviar returns False, sends nothing and keeps the
            ' file pending.
            Assert.False(New Herramientas.EnviaArchivosEvneza().Enviar(strBase, False))
            Assert.Empty(IO.Directory.GetFiles(strRecibidos))
            Assert.True(IO.File.Exists(IO.Path.Combine(strBase, "Pendientes", "A.Evneza")))
            Call New Herramientas.EnviaArchivosEvneza().Enviar(strBase, True)
        Finally
            servicios.Close()
        End Try
        Assert.True(IO.File.Exists(IO.Path.Combine(strRecibidos, "A.Evneza")))
        ' The marker, absent at the start, exists after the forced send.
        Assert.True(IO.File.Exists(IO.Path.Combine(strBase, "Pendientes", "Prueba.Con")))
    End Sub

    <Fact>
    Public Sub EnviarConElServicioCaidoBorraLaBandera()
        Dim strBase As String = SucursalConPendientes(True, "A.Evneza")
        ' Only loads the settings and checks the loopback URLs; no server is started, so the send
        ' fails.
        PuertoDeServicios()
        Call New Herramientas.EnviaArchivosEvneza().Enviar(strBase, False)
        ' The failed send removes the marker but keeps the pending file.
        Assert.False(IO.File.Exists(IO.Path.Combine(strBase, "Pendientes", "Prueba.Con")))
        Assert.True(IO.File.Exists(IO.Path.Combine(strBase, "Pendientes", "A.Evneza")))
    End Sub
End Class

''' <summary>
''' Shares the collection, and with it the port, with EnviaArchivosEvnezaTests; xUnit runs the tests
''' of one collection one at a time.
''' </summary>
<Collection("ServiciosCorp")>
Public Class ClientesCorpTests
    <Fact>
    Public Sub Service1ListaYEnviaArchivosDeLaSucursal()
        Dim strCarpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' Files sit in a subfolder named after the branch argument, here "25".
        IO.Directory.CreateDirectory(IO.Path.Combine(strCarpeta, "25"))
        IO.File.WriteAllText(IO.Path.Combine(strCarpeta, "25", "Precios.Evneza"), "update R_Productos set P_ClaveTipo = 'N'")
        Dim servicios As Net.HttpListener = EnviaArchivosEvnezaTests.IniciaServicios(strCarpeta)
        Try
            Dim cliente As New Herramientas.WSEvnezaCorp.Service1
            Assert.Equal("Precios.Evneza", Text.Encoding.UTF8.GetString(cliente.EnviaLista("25")))
            Assert.Equal("update R_Productos set P_ClaveTipo = 'N'", Text.Encoding.UTF8.GetString(cliente.EnviaArchivo("Precios.Evneza", "25")))
            Dim respuesta As String = Nothing
            ' The completed event can fire on another thread. The wait is capped at 20 seconds, so
            ' a lost reply fails the test instead of hanging it.
            Dim listo As New Threading.ManualResetEvent(False)
            AddHandler cliente.PruebaConexionCompleted, Sub(sender, e)
                                                            respuesta = e.Result
                                                            listo.Set()
                                                        End Sub
            cliente.PruebaConexionAsync()
            Assert.True(listo.WaitOne(20000))
            Assert.Equal("Conectado", respuesta)
        Finally
            servicios.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WsRaxLeeLosDataSetsGuardados()
        Dim strCarpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim servicios As Net.HttpListener = EnviaArchivosEvnezaTests.IniciaServicios(strCarpeta)
        Try
            Dim guardado As New DataSet("Traspasos")
            guardado.Tables.Add("CabTraspasos").Columns.Add("Folio", GetType(Integer))
            guardado.Tables(0).Rows.Add(31)
            ' Written with its schema so that Folio reads back as Integer and equals 31. The file
            ' names carry the call and its arguments joined by '_'.
            guardado.WriteXml(IO.Path.Combine(strCarpeta, "LeerCabTraspasos_25.xml"), XmlWriteMode.WriteSchema)
            guardado.WriteXml(IO.Path.Combine(strCarpeta, "LeerPedido_25_T_P1.xml"), XmlWriteMode.WriteSchema)
            Dim cliente As New Herramientas.WsRax.WsRax
            Dim ds As DataSet = Nothing
            Assert.Equal("OK", cliente.LeerCabTraspasos(25, ds))
            Assert.Equal(31, ds.Tables("CabTraspasos").Rows(0)("Folio"))
            ' Cleared so that the next check can't pass on the previous call's data.
            ds = Nothing
            Assert.Equal("OK", cliente.LeerPedido(25, "T", "P1", ds))
            Assert.Equal(31, ds.Tables("CabTraspasos").Rows(0)("Folio"))
            ' No file was saved for this call, so the answer isn't "OK" and the DataSet comes back
            ' without tables.
            Assert.NotEqual("OK", cliente.LeeDetTraspasos(25, 1, 31, ds))
            Assert.Equal(0, ds.Tables.Count)
        Finally
            servicios.Close()
        End Try
    End Sub
End Class
