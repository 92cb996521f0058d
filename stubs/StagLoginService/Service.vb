' Stand-in for the StagLogin licence service: answers SOAP 1.1 Version and Login (http://tempuri.org/)
' on 127.0.0.1. It grants no licence: every Login is refused.
Imports System.Net
Imports System.Threading

''' <summary>
''' Start listens on both local prefixes, and one background thread serves requests in turn until
''' closing the listener ends GetContext. The first Body child picks the reply: Version returns the
''' given version, Login echoes the user, domain and PC names with a refusal, other names get a 500
''' SOAP fault, and a request that throws gets 400.
''' </summary>
Public NotInheritable Class Service
    Private Shared ReadOnly soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Shared ReadOnly tempuri As XNamespace = "http://tempuri.org/"

    ''' <summary>Default port; the library's StagLogin setting points at it.</summary>
    Public Const DefaultPort As Integer = 8736

    ''' <summary>
    ''' Starts serving on port of 127.0.0.1 (by address and as localhost) in the background; Version
    ''' answers version. Close the returned listener to stop.
    ''' </summary>
    Public Shared Function Start(port As Integer, version As String) As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Prefixes.Add($"http://localhost:{port}/")
        listener.Start()
        Dim worker As New Thread(Sub() Serve(listener, version)) With {.IsBackground = True}
        worker.Start()
        Return listener
    End Function

    Private Shared Sub Serve(listener As HttpListener, version As String)
        Do
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception When TypeOf ex Is HttpListenerException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
                Return ' closed
            End Try
            Try
                Answer(context, version)
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                context.Response.StatusCode = 400 ' not a SOAP request
                context.Response.Close()
            End Try
        Loop
    End Sub

    Private Shared Sub Answer(context As HttpListenerContext, version As String)
        Dim request = XDocument.Load(context.Request.InputStream)
        Dim operation = request.Root.Element(soap + "Body").Elements().First()
        Dim reply As XElement
        Dim status = 200
        If operation.Name = tempuri + "Version" Then
            reply = New XElement(tempuri + "VersionResponse", New XElement(tempuri + "VersionResult", version))
        ElseIf operation.Name = tempuri + "Login" Then
            Dim userName = CStr(operation.Element(tempuri + "sUserName"))
            reply = New XElement(tempuri + "LoginResponse",
                New XElement(tempuri + "LoginResult",
                    New XElement(tempuri + "sUserName", userName),
                    New XElement(tempuri + "sDomainName", CStr(operation.Element(tempuri + "sDomainName"))),
                    New XElement(tempuri + "sPcName", CStr(operation.Element(tempuri + "sPcName"))),
                    New XElement(tempuri + "eResult", "LoginResult_Refused"),
                    New XElement(tempuri + "sError", $"No licence for {userName}: this is a stand-in for the licence server, which grants none.")))
        Else
            status = 500
            reply = New XElement(soap + "Fault",
                New XElement("faultcode", "soap:Client"),
                New XElement("faultstring", $"Unknown operation {operation.Name}."))
        End If
        Dim envelope As New XDocument(New XElement(soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", soap), New XElement(soap + "Body", reply)))
        context.Response.StatusCode = status
        context.Response.ContentType = "text/xml; charset=utf-8"
        Using writer As New IO.StreamWriter(context.Response.OutputStream, New Text.UTF8Encoding(False))
            envelope.Save(writer)
        End Using
        context.Response.Close()
    End Sub
End Class
