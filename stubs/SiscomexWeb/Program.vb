' Stand-in for the Siscomex Web drawback site. Start: mono SiscomexWeb.exe [port] (default 8088,
' the port that the shipped XML_Navigation.xml uses).
Module Program

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), Server.DefaultPort)
        Server.Start(port)
        Console.WriteLine("Siscomex Web stand-in on http://localhost:{0}/", port)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
