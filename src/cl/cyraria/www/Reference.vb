' Client proxy for a SOAP web service with four remote operations: FechaServidor, Carpetas,
' Archivos and DireccionCarpeta. Each operation has a blocking call that goes through Invoke, and
' an Async pair that goes through InvokeAsync. The async pair lazily creates a cached callback,
' which raises a typed Completed event. The event carries an args object whose Result property
' rethrows any failure or cancellation before unpacking the first result. The endpoint comes from
' My.MySettings at construction, and the Url and UseDefaultCredentials properties share a flag so
' that default credentials follow a localhost endpoint unless the caller set them deliberately.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml

Namespace cl.cyraria.www
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1099.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://updates.example/fx6_update/fx.asmx")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback delegate for asynchronous FechaServidor calls. It is created on the first async
        ''' call and reused for every later one; the next three fields work the same way for their
        ''' operations.
        ''' </summary>
        Private FechaServidorOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CarpetasOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ArchivosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DireccionCarpetaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has chosen UseDefaultCredentials, or once the constructor's
        ''' endpoint was not local. While False, moving Url away from localhost turns default
        ''' credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter, so the credential rule there already applies
            ' to the first assignment.
            Me.Url = My.MySettings.Default.FXUpdate_cl_cyraria_www_Service
            ' For example, a configured endpoint at localhost on port 8080 counts as local, so
            ' default credentials are switched on and still treated as not chosen by the caller.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Set after the property write, because the UseDefaultCredentials setter on the
                ' line above marks the choice as explicit.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Hides the base Url so that changing endpoints can also adjust credentials.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Clears default credentials only when all three hold: the old URL is local, the
                ' caller never set credentials, and the new URL is not local. For example, moving
                ' from localhost:8080 to a remote host drops them, while moving between two local
                ' ports keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Hides the base property so that every explicit assignment is recorded in
        ''' useDefaultCredentialsSetExplicitly.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once this is set, later Url changes never override the caller's credential
                ' choice.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised on completion of FechaServidorAsync; the three events below follow the same
        ''' pattern for their operations.
        ''' </summary>
        Public Event FechaServidorCompleted As FechaServidorCompletedEventHandler
        
        Public Event CarpetasCompleted As CarpetasCompletedEventHandler
        
        Public Event ArchivosCompleted As ArchivosCompletedEventHandler
        
        Public Event DireccionCarpetaCompleted As DireccionCarpetaCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal, wrapped call: the operation name is the wrapper element, and the
        ''' request and response use the namespace given here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://updates.example/fx6_update/fx.asmx/FechaServidor", RequestNamespace:="http://updates.example/fx6_update/fx.asmx", ResponseNamespace:="http://updates.example/fx6_update/fx.asmx", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FechaServidor() As String
            ' New Object(-1) {} is a zero-length array, because the remote method takes no
            ' arguments. Invoke blocks until the reply arrives and throws on SOAP or transport
            ' failure.
            Dim results() As Object = Me.Invoke("FechaServidor", New Object(-1) {})
            ' The single return value is the first element of the results array.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes no user state.
        ''' </summary>
        Public Overloads Sub FechaServidorAsync()
            Me.FechaServidorAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState travels with the call and comes back in the event args, so callers can tell
        ''' concurrent requests apart or cancel one of them through CancelAsync.
        ''' </summary>
        Public Overloads Sub FechaServidorAsync(ByVal userState As Object)
            If (Me.FechaServidorOperationCompleted Is Nothing) Then
                Me.FechaServidorOperationCompleted = AddressOf Me.OnFechaServidorOperationCompleted
            End If
            Me.InvokeAsync("FechaServidor", New Object(-1) {}, Me.FechaServidorOperationCompleted, userState)
        End Sub
        
        Private Sub OnFechaServidorOperationCompleted(ByVal arg As Object)
            ' FechaServidorCompletedEvent is the backing delegate field behind the event; when
            ' nothing is subscribed, the completion is dropped without building an args object.
            If (Not (Me.FechaServidorCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands the callback an InvokeCompletedEventArgs, whose results,
                ' error, cancel flag and state are copied into the typed args.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FechaServidorCompleted(Me, New FechaServidorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://updates.example/fx6_update/fx.asmx/Carpetas", RequestNamespace:="http://updates.example/fx6_update/fx.asmx", ResponseNamespace:="http://updates.example/fx6_update/fx.asmx", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Carpetas() As String
            ' No arguments; the reply is read as a String, the same way as in FechaServidor.
            Dim results() As Object = Me.Invoke("Carpetas", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub CarpetasAsync()
            Me.CarpetasAsync(Nothing)
        End Sub
        
        Public Overloads Sub CarpetasAsync(ByVal userState As Object)
            If (Me.CarpetasOperationCompleted Is Nothing) Then
                Me.CarpetasOperationCompleted = AddressOf Me.OnCarpetasOperationCompleted
            End If
            ' Reuses the cached callback, so all pending Carpetas calls report through the single
            ' CarpetasCompleted event.
            Me.InvokeAsync("Carpetas", New Object(-1) {}, Me.CarpetasOperationCompleted, userState)
        End Sub
        
        Private Sub OnCarpetasOperationCompleted(ByVal arg As Object)
            If (Not (Me.CarpetasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CarpetasCompleted(Me, New CarpetasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://updates.example/fx6_update/fx.asmx/Archivos", RequestNamespace:="http://updates.example/fx6_update/fx.asmx", ResponseNamespace:="http://updates.example/fx6_update/fx.asmx", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Archivos(ByVal carpeta As String) As XmlNode
            ' carpeta is the only SOAP parameter. The reply element is returned as an XmlNode
            ' rather than being deserialized into a typed object.
            Dim results() As Object = Me.Invoke("Archivos", New Object() {carpeta})
            Return CType(results(0),XmlNode)
        End Function
        
        Public Overloads Sub ArchivosAsync(ByVal carpeta As String)
            Me.ArchivosAsync(carpeta, Nothing)
        End Sub
        
        Public Overloads Sub ArchivosAsync(ByVal carpeta As String, ByVal userState As Object)
            If (Me.ArchivosOperationCompleted Is Nothing) Then
                Me.ArchivosOperationCompleted = AddressOf Me.OnArchivosOperationCompleted
            End If
            ' The carpeta argument is packed in the same single-element array form that the
            ' synchronous call uses.
            Me.InvokeAsync("Archivos", New Object() {carpeta}, Me.ArchivosOperationCompleted, userState)
        End Sub
        
        Private Sub OnArchivosOperationCompleted(ByVal arg As Object)
            If (Not (Me.ArchivosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Consumers read ArchivosCompletedEventArgs.Result to get the XmlNode, which is
                ' subject to the same error check as the other operations.
                RaiseEvent ArchivosCompleted(Me, New ArchivosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://updates.example/fx6_update/fx.asmx/DireccionCarpeta", RequestNamespace:="http://updates.example/fx6_update/fx.asmx", ResponseNamespace:="http://updates.example/fx6_update/fx.asmx", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DireccionCarpeta() As String
            ' No arguments; the String result is the first element, as with the other
            ' parameterless operations.
            Dim results() As Object = Me.Invoke("DireccionCarpeta", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub DireccionCarpetaAsync()
            Me.DireccionCarpetaAsync(Nothing)
        End Sub
        
        Public Overloads Sub DireccionCarpetaAsync(ByVal userState As Object)
            If (Me.DireccionCarpetaOperationCompleted Is Nothing) Then
                Me.DireccionCarpetaOperationCompleted = AddressOf Me.OnDireccionCarpetaOperationCompleted
            End If
            Me.InvokeAsync("DireccionCarpeta", New Object(-1) {}, Me.DireccionCarpetaOperationCompleted, userState)
        End Sub
        
        Private Sub OnDireccionCarpetaOperationCompleted(ByVal arg As Object)
            If (Not (Me.DireccionCarpetaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DireccionCarpetaCompleted(Me, New DireccionCarpetaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which cancels the pending asynchronous call started with
        ''' this same userState object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats a URL as local only when its host is localhost, compared ignoring case, and its
        ''' port is 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A Nothing URL returns False here, before any parsing.
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw, and the exception
            ' propagates out of the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Result holder for FechaServidorAsync; the three classes below mirror it for the other
    ''' operations.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1099.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class FechaServidorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw result array from the asynchronous invoke; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only the proxy's completion handlers in this assembly can build one.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Read Error and Cancelled first when failures are possible, because this getter throws in
        ''' those cases instead of returning a value.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                ' AsyncCompletedEventArgs throws InvalidOperationException for a cancelled call,
                ' and a TargetInvocationException that wraps Error for a failed one.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1099.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CarpetasCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the Invoke results, of which only element 0 (the String reply) is used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Same rule as FechaServidor: the getter throws on error or cancel, so check those
        ''' properties before reading it.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1099.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ArchivosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 holds the XmlNode returned by Archivos.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws when the call failed or was cancelled; otherwise it returns the reply node
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Property Result() As XmlNode
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),XmlNode)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1099.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DireccionCarpetaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 holds the String returned by DireccionCarpeta.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws on error or cancellation before casting element 0 to String.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for FechaServidorCompleted. The sender is the Service instance that raised
    ''' the event, and the remaining delegates follow the same shape.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1099.0")>  _
    Public Delegate Sub FechaServidorCompletedEventHandler(ByVal sender As Object, ByVal e As FechaServidorCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1099.0")>  _
    Public Delegate Sub CarpetasCompletedEventHandler(ByVal sender As Object, ByVal e As CarpetasCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1099.0")>  _
    Public Delegate Sub ArchivosCompletedEventHandler(ByVal sender As Object, ByVal e As ArchivosCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1099.0")>  _
    Public Delegate Sub DireccionCarpetaCompletedEventHandler(ByVal sender As Object, ByVal e As DireccionCarpetaCompletedEventArgs)
    
End Namespace
