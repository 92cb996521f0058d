Imports System.Security.Cryptography.X509Certificates
Imports System.Net
Imports System.IO


Namespace CommonUtils.WebUtils
Public Class FtpClient
    Private _HostName As String, _methodUri As String, _lastResponseDescription As String
    Private _userCredential As NetworkCredential, _enableSSL As Boolean
    Friend _serverCertificate As X509Certificate

    ' This lists save information about different sites the user can connect to. This avoids
    ' the need to pass the host name, user name, password and mode every time we interact
    ' with the server. The site information is fetched using the hostid.

    Private Shared _Sites As Dictionary(Of String, FtpClient)

    ' This static constructor code is run when the class is first loaded. It initializes
    ' the list of sites so it is available to every operation.
    Shared Sub New()
        _Sites = New Dictionary(Of String, FtpClient)()
    End Sub

    ''' <summary>
    ''' A site made with New is not in the registry. Only AddSite makes it reachable through
    ''' GetFtpClient.
    ''' </summary>
    Public Sub New(ByVal hostname As String, ByVal credential As System.Net.NetworkCredential, ByVal isSecured As Boolean)
        _HostName = hostname
        _userCredential = credential
        _enableSSL = isSecured
    End Sub

    ' This method creates an instance of this class, to save information about a site.
    Public Shared Sub AddSite(ByVal hostName As String, ByVal credential As System.Net.NetworkCredential, ByVal isSecured As Boolean)
        Dim site As New FtpClient(hostName, credential, isSecured)
        ' Keyed by the host name exactly as given. Adding the same name twice throws
        ' ArgumentException, and later lookups must match its case.
        _Sites.Add(site.HostId, site)
    End Sub

    ' This method fetches information about a site. If the host ID look up fails we know
    ' we have been passed an invalid host name to resolve to a site.
    Public Shared Function GetFtpClient(ByVal hostName As String) As FtpClient
        ' Callers catching ArgumentException or KeyNotFoundException will not see this
        ' InvalidCastException.
        If Not _Sites.ContainsKey(hostName) Then
            Throw New InvalidCastException(hostName + " does not identify a valid site!")
        Else
            Return _Sites.Item(hostName)
        End If
    End Function

    ' Consumers use the host credential to connect to an FTP site. For security reasons
    ' the password and user name only exist within this class and can not be accesed
    ' by the client.
    Public ReadOnly Property HostId As String
        Get
            Return Me._HostName
        End Get
    End Property

#Region "Utility functions"

    Private Function SetupRequest(ByVal requestUri As Uri, ByVal method As String) As FtpWebRequest
        Dim request As System.Net.FtpWebRequest
        ' The URI scheme picks the request type. Any scheme other than ftp returns another
        ' WebRequest, and the assignment throws InvalidCastException.
        request = FtpWebRequest.Create(requestUri)
        ' Stores the last URI on the instance, which every user of the same registered site
        ' shares.
        Me._methodUri = requestUri.ToString
        request.Method = method
        request.Credentials = Me._userCredential

        ' Closes the control connection after each request, so every request logs in again.
        request.KeepAlive = False
        ' Binary mode sends bytes unchanged, with no line-ending conversion.
        request.UseBinary = True
        request.EnableSsl = Me._enableSSL
        Return request
    End Function

#End Region

End Class
End Namespace
