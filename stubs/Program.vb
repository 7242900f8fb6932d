' Stand-in server's start: StandIn.exe <port> <data folder>. Not the real service.
Module Program
    Sub Main(ByVal args As String())
        Dim server As New StandInServer(CInt(args(0)), args(1))
        Console.WriteLine("Stand-in server listening on " & server.Url)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
