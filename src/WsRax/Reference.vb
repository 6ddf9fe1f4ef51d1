' Calls a SOAP service with three operations, each taking numeric or string arguments and
' returning a string together with a DataSet passed ByRef. WsRax reads its endpoint from
' application settings and tracks whether default credentials were chosen by the caller, so moving
' the URL off localhost can undo credentials that were enabled automatically. Each operation pairs
' a blocking method built on Invoke with Async overloads built on InvokeAsync. A callback cached
' on first use turns the outcome into a typed EventArgs and raises the operation's Completed
' event. Those EventArgs return the string at index 0 and the DataSet at index 1, and throw the
' call's error or cancellation when read.
Option Strict On
Option Explicit On


Namespace WsRax
    
    ''' <summary>
    ''' Binds every call on this class to the WsRaxSoap binding; the per-method attributes set the
    ''' SOAP action and the wrapped, literal messages.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WsRaxSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class WsRax
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Cached completion callbacks, one per operation, each Nothing until its operation's first
        ''' async call.
        ''' </summary>
        Private LeerPedidoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LeerCabTraspasosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LeeDetTraspasosOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Stays False only while credentials were enabled automatically for a local endpoint. The
        ''' constructor's else branch and any UseDefaultCredentials assignment set it True, and
        ''' nothing sets it back.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Stored through the shadowed Url setter, using the endpoint from application
            ' settings.
            Me.Url = Global.Herramientas.My.MySettings.Default.Herramientas_WsRax_WsRax
            ' A localhost endpoint on port 1024 or above gets default credentials. Because the
            ' UseDefaultCredentials setter marks the flag True, the flag is reset afterwards;
            ' swapping these two lines would make the automatic choice look explicit.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Any other starting endpoint leaves credentials entirely to the caller.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Only calls made through a WsRax-typed reference reach this setter; a base-class
        ''' reference changes the URL without the credential check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Clears credentials only when all three conditions hold: the current URL is
                ' local, the credentials were enabled automatically, and the new URL is not local.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Assigning here records an explicit choice, which the Url setter respects from then on.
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
        Public Event LeerPedidoCompleted As LeerPedidoCompletedEventHandler
        
        '''<remarks/>
        Public Event LeerCabTraspasosCompleted As LeerCabTraspasosCompletedEventHandler
        
        '''<remarks/>
        Public Event LeeDetTraspasosCompleted As LeeDetTraspasosCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LeerPedido", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LeerPedido(ByVal intSucursal As Integer, ByVal strTipoSuc As String, ByVal strPedido As String, ByRef dsPedidoR As Global.System.Data.DataSet) As String
            ' The DataSet travels in both the request and the response. results(1) replaces the
            ' caller's reference with the DataSet read from the reply, and results(0) is the
            ' returned string.
            Dim results() As Object = Me.Invoke("LeerPedido", New Object() {intSucursal, strTipoSuc, strPedido, dsPedidoR})
            dsPedidoR = CType(results(1),Global.System.Data.DataSet)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub LeerPedidoAsync(ByVal intSucursal As Integer, ByVal strTipoSuc As String, ByVal strPedido As String, ByVal dsPedidoR As Global.System.Data.DataSet)
            ' dsPedidoR is ByVal here, so the DataSet from the reply is read from dsPedidoR on
            ' LeerPedidoCompletedEventArgs and is not written back to the caller's variable.
            Me.LeerPedidoAsync(intSucursal, strTipoSuc, strPedido, dsPedidoR, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub LeerPedidoAsync(ByVal intSucursal As Integer, ByVal strTipoSuc As String, ByVal strPedido As String, ByVal dsPedidoR As Global.System.Data.DataSet, ByVal userState As Object)
            ' Creates the delegate on the first call only; later calls reuse it.
            If (Me.LeerPedidoOperationCompleted Is Nothing) Then
                Me.LeerPedidoOperationCompleted = AddressOf Me.OnLeerPedidoOperationCompleted
            End If
            ' Returns immediately; the cached callback runs once the reply, a failure or a
            ' cancellation comes in.
            Me.InvokeAsync("LeerPedido", New Object() {intSucursal, strTipoSuc, strPedido, dsPedidoR}, Me.LeerPedidoOperationCompleted, userState)
        End Sub
        
        Private Sub OnLeerPedidoOperationCompleted(ByVal arg As Object)
            ' If no handler is attached, the reply and any error are discarded.
            If (Not (Me.LeerPedidoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LeerPedidoCompleted(Me, New LeerPedidoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LeerCabTraspasos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LeerCabTraspasos(ByVal intSucursal As Integer, ByRef dsTraspasos As Global.System.Data.DataSet) As String
            ' Same in-out pattern as LeerPedido: the DataSet passed in is replaced by the one in
            ' results(1).
            Dim results() As Object = Me.Invoke("LeerCabTraspasos", New Object() {intSucursal, dsTraspasos})
            dsTraspasos = CType(results(1),Global.System.Data.DataSet)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub LeerCabTraspasosAsync(ByVal intSucursal As Integer, ByVal dsTraspasos As Global.System.Data.DataSet)
            ' Async callers receive the returned DataSet through dsTraspasos on the completed
            ' event's arguments.
            Me.LeerCabTraspasosAsync(intSucursal, dsTraspasos, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub LeerCabTraspasosAsync(ByVal intSucursal As Integer, ByVal dsTraspasos As Global.System.Data.DataSet, ByVal userState As Object)
            If (Me.LeerCabTraspasosOperationCompleted Is Nothing) Then
                Me.LeerCabTraspasosOperationCompleted = AddressOf Me.OnLeerCabTraspasosOperationCompleted
            End If
            Me.InvokeAsync("LeerCabTraspasos", New Object() {intSucursal, dsTraspasos}, Me.LeerCabTraspasosOperationCompleted, userState)
        End Sub
        
        Private Sub OnLeerCabTraspasosOperationCompleted(ByVal arg As Object)
            ' Nothing is raised without a subscriber, so a failed async call goes unnoticed.
            If (Not (Me.LeerCabTraspasosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LeerCabTraspasosCompleted(Me, New LeerCabTraspasosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LeeDetTraspasos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LeeDetTraspasos(ByVal intSucursal As Integer, ByVal intOrigen As Integer, ByVal intFolio As Integer, ByRef dsDetTraspaso As Global.System.Data.DataSet) As String
            ' Sends intSucursal, intOrigen and intFolio together with the DataSet. After the
            ' reply, dsDetTraspaso refers to the server's DataSet, and the string comes from
            ' results(0).
            Dim results() As Object = Me.Invoke("LeeDetTraspasos", New Object() {intSucursal, intOrigen, intFolio, dsDetTraspaso})
            dsDetTraspaso = CType(results(1),Global.System.Data.DataSet)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub LeeDetTraspasosAsync(ByVal intSucursal As Integer, ByVal intOrigen As Integer, ByVal intFolio As Integer, ByVal dsDetTraspaso As Global.System.Data.DataSet)
            Me.LeeDetTraspasosAsync(intSucursal, intOrigen, intFolio, dsDetTraspaso, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub LeeDetTraspasosAsync(ByVal intSucursal As Integer, ByVal intOrigen As Integer, ByVal intFolio As Integer, ByVal dsDetTraspaso As Global.System.Data.DataSet, ByVal userState As Object)
            If (Me.LeeDetTraspasosOperationCompleted Is Nothing) Then
                Me.LeeDetTraspasosOperationCompleted = AddressOf Me.OnLeeDetTraspasosOperationCompleted
            End If
            Me.InvokeAsync("LeeDetTraspasos", New Object() {intSucursal, intOrigen, intFolio, dsDetTraspaso}, Me.LeeDetTraspasosOperationCompleted, userState)
        End Sub
        
        Private Sub OnLeeDetTraspasosOperationCompleted(ByVal arg As Object)
            ' LeeDetTraspasosCompletedEvent is the event's hidden backing field, checked so
            ' RaiseEvent runs only when at least one handler exists.
            If (Not (Me.LeeDetTraspasosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LeeDetTraspasosCompleted(Me, New LeeDetTraspasosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending call whose userState is this same object; that call's Completed
            ' event then reports Cancelled, and reading its results throws.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Local means the host is localhost, in any letter case, on port 1024 or above. The
        ''' default port 80 or a numeric loopback address counts as remote. Nothing returns False
        ''' before the Uri constructor is reached, which throws on a relative string.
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
    Public Delegate Sub LeerPedidoCompletedEventHandler(ByVal sender As Object, ByVal e As LeerPedidoCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LeerPedidoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Index 0 holds the string return value and index 1 the DataSet from the reply.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws the call's error wrapped in a TargetInvocationException, or
                ' InvalidOperationException if the call was cancelled, before any result is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property dsPedidoR() As Global.System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' The DataSet returned in place of dsPedidoR, guarded the same way as Result.
                Return CType(Me.results(1),Global.System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub LeerCabTraspasosCompletedEventHandler(ByVal sender As Object, ByVal e As LeerCabTraspasosCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LeerCabTraspasosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Results of LeerCabTraspasos, with the same index layout as LeerPedido's.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property dsTraspasos() As Global.System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Global.System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub LeeDetTraspasosCompletedEventHandler(ByVal sender As Object, ByVal e As LeeDetTraspasosCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LeeDetTraspasosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Results of LeeDetTraspasos; the DataSet at index 1 is exposed as dsDetTraspaso.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property dsDetTraspaso() As Global.System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Every property reads through RaiseExceptionIfNecessary, so handlers should check
                ' Error and Cancelled first to avoid an exception.
                Return CType(Me.results(1),Global.System.Data.DataSet)
            End Get
        End Property
    End Class
End Namespace
