' Wraps one remote SOAP operation, ServidorActual, which sends one string and returns one string.
' It can be called as a blocking call or as an event-based asynchronous call. The constructor
' reads the endpoint address from application settings. The Url and UseDefaultCredentials
' overrides share a flag recording whether the credentials were chosen by a caller, so default
' credentials switched on automatically for a localhost endpoint are switched off again when the
' address later moves elsewhere. Asynchronous completions go through one cached callback that
' turns the base class's results into typed event arguments, whose Result rethrows any failure
' before reading the reply.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ServidorActual
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://www.servicios.example/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback, created on the first asynchronous call and reused for every later
        ''' call on this instance.
        ''' </summary>
        Private ServidorActualOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were enabled automatically for a localhost
        ''' endpoint; any explicit assignment of UseDefaultCredentials, or a non-local address at
        ''' construction, leaves it true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.InstalarClave40Est.My.MySettings.Default.InstalarClave40_mx_com_evrelor_www_Service
            ' Example: for an address on host localhost at port 8080, the check passes, so default
            ' credentials are turned on. The flag is then reset to false, because the property
            ' setter just called marks it true.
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
                ' Undoes only the automatic choice. Moving from localhost:8080 to a remote host
                ' turns default credentials off unless a caller set them. MyBase.Url must be read
                ' before the assignment below, or the old address would be lost.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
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
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event ServidorActualCompleted As ServidorActualCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.servicios.example/ServidorActual", RequestNamespace:="http://www.servicios.example/", ResponseNamespace:="http://www.servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServidorActual(ByVal Contra As String) As String
            ' Blocks until the reply arrives; the wrapped response carries a single value, read at
            ' index 0 and cast to String.
            Dim results() As Object = Me.Invoke("ServidorActual", New Object() {Contra})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ServidorActualAsync(ByVal Contra As String)
            Me.ServidorActualAsync(Contra, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState lets the handler tell overlapping calls apart, and is the key CancelAsync uses
        ''' to cancel a particular pending call.
        ''' </summary>
        Public Overloads Sub ServidorActualAsync(ByVal Contra As String, ByVal userState As Object)
            If (Me.ServidorActualOperationCompleted Is Nothing) Then
                Me.ServidorActualOperationCompleted = AddressOf Me.OnServidorActualOperationCompleted
            End If
            Me.InvokeAsync("ServidorActual", New Object() {Contra}, Me.ServidorActualOperationCompleted, userState)
        End Sub
        
        Private Sub OnServidorActualOperationCompleted(ByVal arg As Object)
            ' With no subscribers, the completion, including any error or cancellation, is
            ' silently dropped.
            If (Not (Me.ServidorActualCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ServidorActualCompleted(Me, New ServidorActualCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' True only for host localhost, compared ignoring case, on port 1024 or higher. Nothing or
        ''' String.Empty returns false, while a text that is not a valid absolute URI makes the Uri
        ''' constructor throw.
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub ServidorActualCompletedEventHandler(ByVal sender As Object, ByVal e As ServidorActualCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class ServidorActualCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the reply values exactly as the base class delivered them; only index 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws when the call failed or was cancelled, so results is read only after a
                ' successful completion.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
