' Acts as a SOAP client for a remote service with four operations: verificaCNPJ returns a Boolean,
' cadastraempresa and verificaregistro return a String, and gravalog returns nothing. Each
' operation has a blocking method that calls Invoke and casts the first result. Each also has an
' Async pair that calls InvokeAsync and later raises a matching Completed event carrying the
' result, error, cancel flag and caller state. The constructor reads the endpoint from application
' settings. The Url and UseDefaultCredentials wrappers share a flag, so default credentials
' switched on for a localhost endpoint are switched off again when the URL moves elsewhere, unless
' the caller set them. The event-args classes hold the raw result array and check for errors
' before handing out the value.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace br.com.sydevik.www
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="validaempresaSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class validaempresa
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks, one per operation, each created on the first async call and reused
        ''' after that; each forwards the base class's completion to that operation's event.
        ''' </summary>
        Private verificaCNPJOperationCompleted As System.Threading.SendOrPostCallback
        
        Private cadastraempresaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private gravalogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private verificaregistroOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has assigned UseDefaultCredentials, or when the constructor saw a
        ''' non-local URL. It stays False only while the constructor's own local-URL default is in
        ''' force.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' When the settings URL points at localhost on port 1024 or above, default credentials
            ' are turned on. The flag stays False, so a later change to a remote URL can undo it.
            Me.Url = My.MySettings.Default.garroTo_br_com_sydevik_www_validaempresa
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are cleared only when all three conditions hold: the old URL
                ' is local, the caller never set them, and the new URL is not local. For example,
                ' moving from localhost on port 8080 to a remote host on port 80 turns
                ' UseDefaultCredentials False, while moving from one local URL to another leaves
                ' it True.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' MyBase is used here so this implicit change does not set
                    ' useDefaultCredentialsSetExplicitly.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any assignment, even of the current value, counts as the caller's choice and
                ' stops the Url setter from changing it.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event verificaCNPJCompleted As verificaCNPJCompletedEventHandler
        
        '''<remarks/>
        Public Event cadastraempresaCompleted As cadastraempresaCompletedEventHandler
        
        '''<remarks/>
        Public Event gravalogCompleted As gravalogCompletedEventHandler
        
        '''<remarks/>
        Public Event verificaregistroCompleted As verificaregistroCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/verificaCNPJ", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function verificaCNPJ(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String) As Boolean
            ' Invoke sends the three strings as the wrapped request and returns the response
            ' values in order. Element 0 is the single return value, converted with CType.
            Dim results() As Object = Me.Invoke("verificaCNPJ", New Object() {vCNPJ, vRazSocial, vTelefone})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub verificaCNPJAsync(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String)
            Me.verificaCNPJAsync(vCNPJ, vRazSocial, vTelefone, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub verificaCNPJAsync(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String, ByVal userState As Object)
            ' The delegate is built once and reused, so repeated async calls share the same
            ' callback.
            If (Me.verificaCNPJOperationCompleted Is Nothing) Then
                Me.verificaCNPJOperationCompleted = AddressOf Me.OnverificaCNPJOperationCompleted
            End If
            ' InvokeAsync returns at once, and the result arrives later through
            ' OnverificaCNPJOperationCompleted. userState is passed back so callers can match a
            ' reply to its request or cancel it.
            Me.InvokeAsync("verificaCNPJ", New Object() {vCNPJ, vRazSocial, vTelefone}, Me.verificaCNPJOperationCompleted, userState)
        End Sub
        
        Private Sub OnverificaCNPJOperationCompleted(ByVal arg As Object)
            ' With no subscribers the completion is dropped, including any error, so an async call
            ' made without handling the event reports nothing.
            If (Not (Me.verificaCNPJCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args keep the whole Results array. Reading Result rethrows the call's
                ' error, or reports cancellation, instead of returning a value.
                RaiseEvent verificaCNPJCompleted(Me, New verificaCNPJCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/cadastraempresa", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cadastraempresa(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String, ByVal vEmail As String, ByVal vCidade As String, ByVal vUF As String) As String
            ' The six strings go out in parameter order, and the reply's first element is returned
            ' as a String.
            Dim results() As Object = Me.Invoke("cadastraempresa", New Object() {vCNPJ, vRazSocial, vTelefone, vEmail, vCidade, vUF})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub cadastraempresaAsync(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String, ByVal vEmail As String, ByVal vCidade As String, ByVal vUF As String)
            Me.cadastraempresaAsync(vCNPJ, vRazSocial, vTelefone, vEmail, vCidade, vUF, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub cadastraempresaAsync(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String, ByVal vEmail As String, ByVal vCidade As String, ByVal vUF As String, ByVal userState As Object)
            If (Me.cadastraempresaOperationCompleted Is Nothing) Then
                Me.cadastraempresaOperationCompleted = AddressOf Me.OncadastraempresaOperationCompleted
            End If
            ' This uses the same lazy callback setup as verificaCNPJAsync, with the six arguments
            ' passed in parameter order.
            Me.InvokeAsync("cadastraempresa", New Object() {vCNPJ, vRazSocial, vTelefone, vEmail, vCidade, vUF}, Me.cadastraempresaOperationCompleted, userState)
        End Sub
        
        Private Sub OncadastraempresaOperationCompleted(ByVal arg As Object)
            If (Not (Me.cadastraempresaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent cadastraempresaCompleted(Me, New cadastraempresaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/gravalog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub gravalog(ByVal MacAdress As String, ByVal CNPJ As String, ByVal log As String, ByVal app As String, ByVal machinename As String)
            ' No value comes back, so the Invoke result is ignored; a SOAP fault still surfaces as
            ' an exception from Invoke.
            Me.Invoke("gravalog", New Object() {MacAdress, CNPJ, log, app, machinename})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub gravalogAsync(ByVal MacAdress As String, ByVal CNPJ As String, ByVal log As String, ByVal app As String, ByVal machinename As String)
            Me.gravalogAsync(MacAdress, CNPJ, log, app, machinename, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub gravalogAsync(ByVal MacAdress As String, ByVal CNPJ As String, ByVal log As String, ByVal app As String, ByVal machinename As String, ByVal userState As Object)
            If (Me.gravalogOperationCompleted Is Nothing) Then
                Me.gravalogOperationCompleted = AddressOf Me.OngravalogOperationCompleted
            End If
            Me.InvokeAsync("gravalog", New Object() {MacAdress, CNPJ, log, app, machinename}, Me.gravalogOperationCompleted, userState)
        End Sub
        
        Private Sub OngravalogOperationCompleted(ByVal arg As Object)
            If (Not (Me.gravalogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' With no return value, plain AsyncCompletedEventArgs is enough: it carries only
                ' the error, the cancel flag and the user state.
                RaiseEvent gravalogCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/verificaregistro", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function verificaregistro(ByVal MacAdress As String, ByVal ProdID As String) As String
            ' Sends the two strings and returns the first reply element as a String. With Option
            ' Strict Off, CType does the conversion at run time.
            Dim results() As Object = Me.Invoke("verificaregistro", New Object() {MacAdress, ProdID})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub verificaregistroAsync(ByVal MacAdress As String, ByVal ProdID As String)
            Me.verificaregistroAsync(MacAdress, ProdID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub verificaregistroAsync(ByVal MacAdress As String, ByVal ProdID As String, ByVal userState As Object)
            If (Me.verificaregistroOperationCompleted Is Nothing) Then
                Me.verificaregistroOperationCompleted = AddressOf Me.OnverificaregistroOperationCompleted
            End If
            Me.InvokeAsync("verificaregistro", New Object() {MacAdress, ProdID}, Me.verificaregistroOperationCompleted, userState)
        End Sub
        
        Private Sub OnverificaregistroOperationCompleted(ByVal arg As Object)
            If (Not (Me.verificaregistroCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent verificaregistroCompleted(Me, New verificaregistroCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class, which cancels the pending async call that was started
            ' with this userState.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for a localhost host name, compared case-insensitively, on port 1024
        ''' or higher. For example, a localhost URL on port 8080 gives True, while one with no port
        ''' gives False because the HTTP default port is 80.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A string that is not an absolute URI makes the Uri constructor throw, and that
            ' exception reaches whoever called the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class verificaCNPJCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw response values from the call; element 0 is the return value, and it is read only
        ''' through Result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' RaiseExceptionIfNecessary throws if the call failed or was cancelled, so results
                ' is never read in those cases.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class cadastraempresaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Applies the same guard before reading the first result element, which is
                ' returned here as a String.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class verificaregistroCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Applies the same error and cancellation guard before returning the String
                ' result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
