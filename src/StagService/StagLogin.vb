' This is a SOAP client for a login web service with two operations, Version and Login. Each
' operation can be called synchronously through Invoke, or asynchronously through InvokeAsync,
' which raises a completion event when the call finishes. The endpoint URL comes from the
' application settings. A private flag coordinates the shadowed Url and UseDefaultCredentials
' properties, so default credentials switched on automatically for a localhost endpoint are
' switched off again when the URL moves to a remote host. LoginStruct carries the Login reply,
' which XmlSerializer fills through its public properties.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace StagService
'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="StagLoginSoap", [Namespace]:="http://tempuri.org/")>  _
Public Class StagLogin
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' The completion delegate is created on the first VersionAsync call and reused by every later
    ''' call.
    ''' </summary>
    Private VersionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LoginOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' This flag is True once credentials count as the caller's choice. Only while it is False may
    ''' the Url setter switch default credentials off.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    '''<remarks/>
    Public Sub New()
        MyBase.New
        Me.Url = Global.RenvaVo.Components.My.MySettings.Default.RenvaVo_Components_StagService_StagLogin
        ' For a localhost endpoint, default credentials are switched on automatically.
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            Me.UseDefaultCredentials = true
            Me.useDefaultCredentialsSetExplicitly = false
        Else
            ' For a non-local endpoint, the flag is set to True up front, so later URL changes
            ' never touch the credentials.
            Me.useDefaultCredentialsSetExplicitly = true
        End If
    End Sub
    
    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set
            ' Default credentials are switched off only when all three conditions hold: the URL
            ' moves from localhost on a port of 1024 or higher to a non-local address, and the
            ' credentials were never set explicitly. A move from localhost on port 8080 to a
            ' remote host clears them; a move from one remote host to another leaves them
            ' unchanged.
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
            ' Any assignment, including one made inside this class, counts as explicit and
            ' protects the value from the Url setter.
            MyBase.UseDefaultCredentials = value
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    '''<remarks/>
    Public Event VersionCompleted As VersionCompletedEventHandler
    
    '''<remarks/>
    Public Event LoginCompleted As LoginCompletedEventHandler
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Version", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function Version() As String
        ' Version takes no arguments, so an empty array is passed. The reply's first element is
        ' the returned string.
        Dim results() As Object = Me.Invoke("Version", New Object(-1) {})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub VersionAsync()
        Me.VersionAsync(Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub VersionAsync(ByVal userState As Object)
        ' The delegate is created lazily, so every async call shares one callback.
        If (Me.VersionOperationCompleted Is Nothing) Then
            Me.VersionOperationCompleted = AddressOf Me.OnVersionOperationCompleted
        End If
        Me.InvokeAsync("Version", New Object(-1) {}, Me.VersionOperationCompleted, userState)
    End Sub
    
    Private Sub OnVersionOperationCompleted(ByVal arg As Object)
        Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
        ' This repackages the framework's completion data, including any error and the
        ' cancellation state, into the service-specific event arguments.
        RaiseEvent VersionCompleted(Me, New VersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Login", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function Login(ByVal sUserName As String, ByVal sDomainName As String, ByVal sPcName As String, ByVal sProgVersion As String, ByVal sProgVersionMax As String) As LoginStruct
        ' Invoke matches arguments to the service parameters by position, so this order must match
        ' the order in the method signature.
        Dim results() As Object = Me.Invoke("Login", New Object() {sUserName, sDomainName, sPcName, sProgVersion, sProgVersionMax})
        Return CType(results(0),LoginStruct)
    End Function
    
    '''<remarks/>
    Public Overloads Sub LoginAsync(ByVal sUserName As String, ByVal sDomainName As String, ByVal sPcName As String, ByVal sProgVersion As String, ByVal sProgVersionMax As String)
        Me.LoginAsync(sUserName, sDomainName, sPcName, sProgVersion, sProgVersionMax, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub LoginAsync(ByVal sUserName As String, ByVal sDomainName As String, ByVal sPcName As String, ByVal sProgVersion As String, ByVal sProgVersionMax As String, ByVal userState As Object)
        If (Me.LoginOperationCompleted Is Nothing) Then
            Me.LoginOperationCompleted = AddressOf Me.OnLoginOperationCompleted
        End If
        ' The arguments are built in the same order as the synchronous Login call. The userState
        ' value comes back unchanged in LoginCompleted, which lets the caller tell overlapping
        ' calls apart.
        Me.InvokeAsync("Login", New Object() {sUserName, sDomainName, sPcName, sProgVersion, sProgVersionMax}, Me.LoginOperationCompleted, userState)
    End Sub
    
    Private Sub OnLoginOperationCompleted(ByVal arg As Object)
        Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
        RaiseEvent LoginCompleted(Me, New LoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
    End Sub
    
    '''<remarks/>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        ' This cancels only the pending async call that was started with the same userState.
        MyBase.CancelAsync(userState)
    End Sub
    
    ''' <summary>
    ''' A null URL or a URL that is the String.Empty instance returns False without being parsed.
    ''' Any other string must be an absolute URI, otherwise the Uri constructor throws.
    ''' </summary>
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        Dim wsUri As System.Uri = New System.Uri(url)
        ' Both conditions are required: a localhost address on port 80 returns False and one on
        ' port 8080 returns True. The host name is compared without regard to case.
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Class LoginStruct
    
    ''' <summary>
    ''' XmlSerializer reads and writes these fields through the public properties below. The
    ''' property names are the XML element names, so renaming a property breaks the mapping with the
    ''' service reply.
    ''' </summary>
    Private sUserNameField As String
    
    Private sDomainNameField As String
    
    Private sPcNameField As String
    
    Private sFunctionsField As String
    
    Private dtStartField As Date
    
    Private dtExpiredField As Date
    
    Private sMinVersionField As String
    
    Private sMaxVersionField As String
    
    Private nStatusField As Long
    
    Private nRemainingField As Long
    
    ''' <summary>
    ''' XmlSerializer writes and reads an enum value by its member name.
    ''' </summary>
    Private eResultField As eLoginResult
    
    Private sErrorField As String
    
    '''<remarks/>
    Public Property sUserName() As String
        Get
            Return Me.sUserNameField
        End Get
        Set
            Me.sUserNameField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property sDomainName() As String
        Get
            Return Me.sDomainNameField
        End Get
        Set
            Me.sDomainNameField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property sPcName() As String
        Get
            Return Me.sPcNameField
        End Get
        Set
            Me.sPcNameField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property sFunctions() As String
        Get
            Return Me.sFunctionsField
        End Get
        Set
            Me.sFunctionsField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property dtStart() As Date
        Get
            Return Me.dtStartField
        End Get
        Set
            Me.dtStartField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property dtExpired() As Date
        Get
            Return Me.dtExpiredField
        End Get
        Set
            Me.dtExpiredField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property sMinVersion() As String
        Get
            Return Me.sMinVersionField
        End Get
        Set
            Me.sMinVersionField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property sMaxVersion() As String
        Get
            Return Me.sMaxVersionField
        End Get
        Set
            Me.sMaxVersionField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property nStatus() As Long
        Get
            Return Me.nStatusField
        End Get
        Set
            Me.nStatusField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property nRemaining() As Long
        Get
            Return Me.nRemainingField
        End Get
        Set
            Me.nRemainingField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property eResult() As eLoginResult
        Get
            ' The eLoginResult value returned by the service can be read together with sError,
            ' which holds the text the service sent with it.
            Return Me.eResultField
        End Get
        Set
            Me.eResultField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property sError() As String
        Get
            Return Me.sErrorField
        End Get
        Set
            Me.sErrorField = value
        End Set
    End Property
End Class

End Namespace
