' Starts the PBX stand-in: OxoServer.exe <port> [users file].
Module Program
    Sub Main(ByVal args As String())
        Dim dataFile As String = If(args.Length > 1, args(1), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "users.xml"))
        Dim server As New PbxServer(CInt(args(0)), dataFile)
        server.Start()
        Console.WriteLine("PBX stand-in listening on http://127.0.0.1:" & args(0) & PbxServer.BasePath)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
