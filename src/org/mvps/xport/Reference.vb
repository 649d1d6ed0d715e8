' Declares a SOAP client for the Register3 web method, which sends a key, two identifier arrays, a
' product name and a reactivate flag, and returns a string plus a message through lcMessage. Calls
' run synchronously through Invoke, through the Begin/End pair, or event-based through
' Register3Async, whose completion raises Register3Completed with a Register3CompletedEventArgs.
' The Url and UseDefaultCredentials wrappers share one flag, so default credentials are turned on
' automatically only for a localhost service and only until the caller sets them explicitly.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace org.mvps.xport
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="xPortTools3Soap", [Namespace]:="http://licensing.example/xPortTools3")>  _
    Partial Public Class xPortTools3
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback created on the first Register3Async call and reused for later ones.
        ''' </summary>
        Private Register3OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has set credentials or the initial URL is not local; while false,
        ''' the Url setter may turn default credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The initial address comes from application settings; a localhost address at port
            ' 1024 or above turns on default credentials without counting as an explicit choice.
            Me.Url = Global.CustomAction_Installer.My.MySettings.Default.Uninstall_org_mvps_xport_xPortTools3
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
                ' Switching from a local address to a non-local one drops automatically enabled
                ' default credentials but leaves credentials the caller set explicitly.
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
                ' Marks the choice as explicit, so later Url changes no longer alter it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event Register3Completed As Register3CompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licensing.example/xPortTools3/Register3", RequestNamespace:="http://licensing.example/xPortTools3", ResponseNamespace:="http://licensing.example/xPortTools3", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Register3(ByVal CdKey As String, ByVal IDs() As String, ByVal IDs2() As String, ByVal ProductToActivate As String, ByVal Reactivate As Boolean, ByRef lcMessage As String) As String
            ' Invoke returns the return value first and ByRef outputs after it, so results(0) is
            ' the returned string and results(1) the updated lcMessage.
            Dim results() As Object = Me.Invoke("Register3", New Object() {CdKey, IDs, IDs2, ProductToActivate, Reactivate, lcMessage})
            lcMessage = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginRegister3(ByVal CdKey As String, ByVal IDs() As String, ByVal IDs2() As String, ByVal ProductToActivate As String, ByVal Reactivate As Boolean, ByVal lcMessage As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Register3", New Object() {CdKey, IDs, IDs2, ProductToActivate, Reactivate, lcMessage}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndRegister3(ByVal asyncResult As System.IAsyncResult, ByRef lcMessage As String) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            lcMessage = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub Register3Async(ByVal CdKey As String, ByVal IDs() As String, ByVal IDs2() As String, ByVal ProductToActivate As String, ByVal Reactivate As Boolean, ByVal lcMessage As String)
            Me.Register3Async(CdKey, IDs, IDs2, ProductToActivate, Reactivate, lcMessage, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub Register3Async(ByVal CdKey As String, ByVal IDs() As String, ByVal IDs2() As String, ByVal ProductToActivate As String, ByVal Reactivate As Boolean, ByVal lcMessage As String, ByVal userState As Object)
            If (Me.Register3OperationCompleted Is Nothing) Then
                Me.Register3OperationCompleted = AddressOf Me.OnRegister3OperationCompleted
            End If
            ' lcMessage is passed by value here; the updated message comes back in the event
            ' arguments instead.
            Me.InvokeAsync("Register3", New Object() {CdKey, IDs, IDs2, ProductToActivate, Reactivate, lcMessage}, Me.Register3OperationCompleted, userState)
        End Sub
        
        Private Sub OnRegister3OperationCompleted(ByVal arg As Object)
            ' The event is raised only when at least one handler is attached; otherwise the
            ' completion is dropped.
            If (Not (Me.Register3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Register3Completed(Me, New Register3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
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
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class Register3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results of the completed call, in the same order Invoke returns them.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so Result and lcMessage can only be
                ' read after a successful completion.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property lcMessage() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub Register3CompletedEventHandler(ByVal sender As Object, ByVal e As Register3CompletedEventArgs)
    
End Namespace
