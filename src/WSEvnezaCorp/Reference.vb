' Calls a SOAP service whose four operations exchange byte arrays and strings: three send or
' receive byte arrays, and one takes no arguments and returns a string. Service1 reads its
' endpoint from application settings and keeps a flag that decides whether the current user's
' default credentials survive a change of URL. Each operation has a blocking method that calls
' Invoke and unpacks the results array, and Async overloads that call InvokeAsync with a callback
' created on first use. That callback wraps the outcome in the operation's EventArgs class and
' raises its Completed event; reading that class's properties rethrows the call's error or
' cancellation.
Option Strict On
Option Explicit On


Namespace WSEvnezaCorp
    
    ''' <summary>
    ''' Every request from this class uses the binding and XML namespace declared here, and each
    ''' operation's SoapDocumentMethod attribute sets its SOAP action and the wrapped, literal
    ''' message style.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://corpserver.example/")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback for RecibeArchivoAsync, left Nothing until the first async call creates it; the
        ''' next three fields do the same for their own operations.
        ''' </summary>
        Private RecibeArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EnviaListaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EnviaArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PruebaConexionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on automatically for a local
        ''' endpoint, and only then may the Url setter switch them off again. The constructor's else
        ''' branch and any assignment to UseDefaultCredentials set it True, and nothing after
        ''' construction sets it back.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The endpoint comes from the application settings entry named here and is stored
            ' through the shadowed Url setter below.
            Me.Url = Global.Herramientas.My.MySettings.Default.Herramientas_WSEvnezaCorp_Service1
            ' A localhost endpoint on port 1024 or higher gets default credentials. Setting the
            ' property marks the flag True, so the reset on the next line must come after it to
            ' record that this choice was automatic and may be undone by a later Url change.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local starting URL counts as an explicit choice, so later Url changes
                ' never alter UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Declared Shadows, not Overrides: code that sets Url through a SoapHttpClientProtocol
        ''' reference reaches the base property and skips this credential check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' For example, after the constructor enabled credentials for a localhost URL,
                ' assigning a remote URL clears them first. Assigning another localhost URL, or
                ' any URL once the caller has set UseDefaultCredentials, leaves them unchanged.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, so the flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Every assignment, even of the current value, counts as the caller's decision and turns
        ''' off the automatic reset in Url.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event RecibeArchivoCompleted As RecibeArchivoCompletedEventHandler
        
        '''<remarks/>
        Public Event EnviaListaCompleted As EnviaListaCompletedEventHandler
        
        '''<remarks/>
        Public Event EnviaArchivoCompleted As EnviaArchivoCompletedEventHandler
        
        '''<remarks/>
        Public Event PruebaConexionCompleted As PruebaConexionCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://corpserver.example/RecibeArchivo", RequestNamespace:="http://corpserver.example/", ResponseNamespace:="http://corpserver.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecibeArchivo(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef docbinaryarray() As Byte, ByVal NombreArchivo As String) As Integer
            ' Invoke serializes the arguments in this order and blocks until the response arrives.
            ' The results array holds the return value at index 0, followed by the ByRef output at
            ' index 1.
            Dim results() As Object = Me.Invoke("RecibeArchivo", New Object() {docbinaryarray, NombreArchivo})
            ' The caller's array variable is replaced with the array the server returns, rather
            ' than filled in place.
            docbinaryarray = CType(results(1),Byte())
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RecibeArchivoAsync(ByVal docbinaryarray() As Byte, ByVal NombreArchivo As String)
            ' The async form takes the array ByVal, so the server's returned array reaches the
            ' caller only through docbinaryarray on the completed event's arguments.
            Me.RecibeArchivoAsync(docbinaryarray, NombreArchivo, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RecibeArchivoAsync(ByVal docbinaryarray() As Byte, ByVal NombreArchivo As String, ByVal userState As Object)
            ' Built once per proxy instance and reused afterwards, so repeated async calls share a
            ' single delegate.
            If (Me.RecibeArchivoOperationCompleted Is Nothing) Then
                Me.RecibeArchivoOperationCompleted = AddressOf Me.OnRecibeArchivoOperationCompleted
            End If
            ' Returns at once; when the response, an error or a cancellation arrives, the base
            ' class calls the stored callback with an InvokeCompletedEventArgs.
            Me.InvokeAsync("RecibeArchivo", New Object() {docbinaryarray, NombreArchivo}, Me.RecibeArchivoOperationCompleted, userState)
        End Sub
        
        Private Sub OnRecibeArchivoOperationCompleted(ByVal arg As Object)
            ' RecibeArchivoCompletedEvent is the event's hidden backing field. With no subscriber,
            ' the outcome is dropped without notice, errors included.
            If (Not (Me.RecibeArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied into typed arguments, so
                ' handlers avoid casting the object array.
                RaiseEvent RecibeArchivoCompleted(Me, New RecibeArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://corpserver.example/EnviaLista", RequestNamespace:="http://corpserver.example/", ResponseNamespace:="http://corpserver.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EnviaLista(ByVal NumSuc As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The byte array the service returns is the only result, at index 0; EnviaArchivo
            ' below has the same shape with two string arguments.
            Dim results() As Object = Me.Invoke("EnviaLista", New Object() {NumSuc})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub EnviaListaAsync(ByVal NumSuc As String)
            Me.EnviaListaAsync(NumSuc, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EnviaListaAsync(ByVal NumSuc As String, ByVal userState As Object)
            ' Follows the same cached-callback pattern as RecibeArchivoAsync, with NumSuc as the
            ' single argument.
            If (Me.EnviaListaOperationCompleted Is Nothing) Then
                Me.EnviaListaOperationCompleted = AddressOf Me.OnEnviaListaOperationCompleted
            End If
            Me.InvokeAsync("EnviaLista", New Object() {NumSuc}, Me.EnviaListaOperationCompleted, userState)
        End Sub
        
        Private Sub OnEnviaListaOperationCompleted(ByVal arg As Object)
            If (Not (Me.EnviaListaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnviaListaCompleted(Me, New EnviaListaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://corpserver.example/EnviaArchivo", RequestNamespace:="http://corpserver.example/", ResponseNamespace:="http://corpserver.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EnviaArchivo(ByVal sLine As String, ByVal NumSuc As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("EnviaArchivo", New Object() {sLine, NumSuc})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub EnviaArchivoAsync(ByVal sLine As String, ByVal NumSuc As String)
            Me.EnviaArchivoAsync(sLine, NumSuc, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EnviaArchivoAsync(ByVal sLine As String, ByVal NumSuc As String, ByVal userState As Object)
            If (Me.EnviaArchivoOperationCompleted Is Nothing) Then
                Me.EnviaArchivoOperationCompleted = AddressOf Me.OnEnviaArchivoOperationCompleted
            End If
            ' Arguments go in the order sLine, NumSuc, the same order the blocking EnviaArchivo
            ' call uses.
            Me.InvokeAsync("EnviaArchivo", New Object() {sLine, NumSuc}, Me.EnviaArchivoOperationCompleted, userState)
        End Sub
        
        Private Sub OnEnviaArchivoOperationCompleted(ByVal arg As Object)
            If (Not (Me.EnviaArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnviaArchivoCompleted(Me, New EnviaArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://corpserver.example/PruebaConexion", RequestNamespace:="http://corpserver.example/", ResponseNamespace:="http://corpserver.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PruebaConexion() As String
            ' New Object(-1) {} is a zero-length array, so the request carries no parameters;
            ' results(0) is the string the service returns.
            Dim results() As Object = Me.Invoke("PruebaConexion", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub PruebaConexionAsync()
            Me.PruebaConexionAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PruebaConexionAsync(ByVal userState As Object)
            If (Me.PruebaConexionOperationCompleted Is Nothing) Then
                Me.PruebaConexionOperationCompleted = AddressOf Me.OnPruebaConexionOperationCompleted
            End If
            Me.InvokeAsync("PruebaConexion", New Object(-1) {}, Me.PruebaConexionOperationCompleted, userState)
        End Sub
        
        Private Sub OnPruebaConexionOperationCompleted(ByVal arg As Object)
            If (Not (Me.PruebaConexionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PruebaConexionCompleted(Me, New PruebaConexionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class. userState must be the same object given to an Async
            ' overload, and the cancelled call's Completed event then reports Cancelled.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' A URL counts as local only if its host equals localhost, ignoring case, and its port is
        ''' 1024 or higher. Localhost on port 8080 gives True, while localhost on the default HTTP
        ''' port 80 gives False, and so does 127.0.0.1. Nothing gives False, but a string that is
        ''' not an absolute URI makes the Uri constructor throw.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub RecibeArchivoCompletedEventHandler(ByVal sender As Object, ByVal e As RecibeArchivoCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RecibeArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results of the call: index 0 holds the Integer return value and index 1 the byte
        ''' array sent back.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' RaiseExceptionIfNecessary throws if the call failed or was cancelled, so a
                ' failure surfaces when a handler reads Result, not when the event is raised.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property docbinaryarray() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub EnviaListaCompletedEventHandler(ByVal sender As Object, ByVal e As EnviaListaCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EnviaListaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds EnviaLista's results; only index 0, the returned byte array, is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub EnviaArchivoCompletedEventHandler(ByVal sender As Object, ByVal e As EnviaArchivoCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EnviaArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as EnviaListaCompletedEventArgs, filled from EnviaArchivo's reply.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Reading Result after a failed call throws a TargetInvocationException wrapping
                ' the original error.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub PruebaConexionCompletedEventHandler(ByVal sender As Object, ByVal e As PruebaConexionCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PruebaConexionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds PruebaConexion's results, with the returned string at index 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' After a cancellation, this throws InvalidOperationException instead of returning
                ' a string.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
