Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports RenvaVo.Components.StagService

''' <summary>StagLogin against the service stand-in (stubs/StagLoginService) on a free loopback port.</summary>
Public Class StagServiceTests
    Implements IDisposable

    Private ReadOnly service As HttpListener
    Private ReadOnly client As New StagLogin()

    ''' <summary>
    ''' The OS picks a free loopback port for port 0; the probe is stopped so the listener can bind
    ''' that port. xUnit builds a new instance for each test, so each test gets its own port.
    ''' </summary>
    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' The version given here is the string that Version_AnswersTheServiceVersion expects back.
        service = StagLoginService.Service.Start(port, "3.1.4")
        client.Url = $"http://localhost:{port}/StagLogin.asmx"
    End Sub

    ''' <summary>
    ''' The client is disposed before the listener is closed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        client.Dispose()
        service.Close()
    End Sub

    <Fact>
    Public Sub Version_AnswersTheServiceVersion()
        Assert.Equal("3.1.4", client.Version())
    End Sub

    <Fact>
    Public Sub Login_IsRefusedWithTheNamesEchoed()
        Dim result = client.Login("jan", "RENVAVO", "PC-7", "3.1", "3.9")

        Assert.Equal(eLoginResult.LoginResult_Refused, result.eResult)
        Assert.False(String.IsNullOrEmpty(result.sError))
        Assert.Equal({"jan", "RENVAVO", "PC-7"}, {result.sUserName, result.sDomainName, result.sPcName})
    End Sub

    <Fact>
    Public Sub LoginAsync_RaisesLoginCompletedWithTheResult()
        Dim completed As LoginCompletedEventArgs = Nothing
        Dim done As New ManualResetEventSlim()
        ' The handler may run on another thread, so it stores the event args before signalling
        ' done.
        AddHandler client.LoginCompleted, Sub(sender, e)
                                              completed = e
                                              done.Set()
                                          End Sub

        ' The last argument is the user state, which comes back as UserState.
        client.LoginAsync("piet", "RENVAVO", "PC-8", "3.1", "3.9", "call 1")

        ' If Wait times out it returns False, and the test fails instead of hanging.
        Assert.True(done.Wait(TimeSpan.FromSeconds(20)))
        Assert.Null(completed.Error)
        Assert.Equal("call 1", completed.UserState)
        Assert.Equal("piet", completed.Result.sUserName)
        Assert.Equal(eLoginResult.LoginResult_Refused, completed.Result.eResult)
    End Sub
End Class
