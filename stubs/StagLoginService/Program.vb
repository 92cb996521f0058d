' Stand-in for the StagLogin licence service, run as a program: StagLoginService.exe [PORT] [VERSION].
Module Program
    Sub Main(args As String())
        Dim port = If(args.Length > 0, CInt(args(0)), Service.DefaultPort)
        Dim version = If(args.Length > 1, args(1), "1.0")
        Service.Start(port, version)
        Console.WriteLine($"StagLogin service stand-in on http://127.0.0.1:{port}/StagLogin.asmx, version {version}; every login is refused.")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
