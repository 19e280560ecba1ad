' Wraps one remote SOAP operation, Operacion, which sends a string, an integer and a second string
' and returns a string. It can be called as a blocking call or as an asynchronous call that
' reports through an event. The constructor takes the endpoint address from application settings
' and turns on default credentials when that address is on localhost. The Url and
' UseDefaultCredentials overrides then track whether that choice was automatic, so it can be
' reversed when the address changes to a non-local one. The typed completion arguments keep the
' raw reply and expose it only after checking for an error or a cancellation.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace operaciones
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="OperacionesSoap", [Namespace]:="http://www.servicios.example/")>  _
    Public Class Operaciones
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created the first time OperacionAsync runs and shared by every later asynchronous call
        ''' on this instance.
        ''' </summary>
        Private OperacionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Distinguishes credentials enabled automatically for a local endpoint (false) from a
        ''' caller's own setting or a non-local starting address (true).
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.InstalarClave40Est.My.MySettings.Default.InstalarClave40_localhost_Operaciones
            ' Setting UseDefaultCredentials through the override sets the flag to true, so the
            ' next line must restore false to mark the choice as automatic.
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
                ' Example: if the current address is localhost:5000, the flag is false, and the
                ' new value points to a remote host, default credentials are cleared. A caller's
                ' explicit setting is left as it is. The old address is checked before being
                ' overwritten.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even to the current value, marks credentials as chosen by the caller,
        ''' which stops the Url setter from changing them later.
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
        
        Public Event OperacionCompleted As OperacionCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.servicios.example/Operacion", RequestNamespace:="http://www.servicios.example/", ResponseNamespace:="http://www.servicios.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Operacion(ByVal Contra As String, ByVal Tipo As Integer, ByVal Valor1 As String) As String
            ' The argument array order (Contra, Tipo, Valor1) must match the parameter order of
            ' the remote method; the single reply value is read at index 0.
            Dim results() As Object = Me.Invoke("Operacion", New Object() {Contra, Tipo, Valor1})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub OperacionAsync(ByVal Contra As String, ByVal Tipo As Integer, ByVal Valor1 As String)
            Me.OperacionAsync(Contra, Tipo, Valor1, Nothing)
        End Sub
        
        Public Overloads Sub OperacionAsync(ByVal Contra As String, ByVal Tipo As Integer, ByVal Valor1 As String, ByVal userState As Object)
            If (Me.OperacionOperationCompleted Is Nothing) Then
                Me.OperacionOperationCompleted = AddressOf Me.OnOperacionOperationCompleted
            End If
            ' The callback runs when the call finishes, fails or is cancelled, and receives the
            ' arguments together with userState.
            Me.InvokeAsync("Operacion", New Object() {Contra, Tipo, Valor1}, Me.OperacionOperationCompleted, userState)
        End Sub
        
        Private Sub OnOperacionOperationCompleted(ByVal arg As Object)
            ' Completions that arrive with no handler attached are discarded, so an error from an
            ' unobserved call goes unreported.
            If (Not (Me.OperacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent OperacionCompleted(Me, New OperacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes userState to the base class, which cancels the pending call started with that
        ''' same state object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A malformed or relative address throws here, while Nothing or String.Empty already
            ' returned false above.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Ports below 1024 on localhost are not treated as local, so default credentials are
            ' not turned on automatically for them.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub OperacionCompletedEventHandler(ByVal sender As Object, ByVal e As OperacionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class OperacionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows the call's exception, or signals cancellation, before the reply is
                ' touched, so Result never returns a value from a failed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
