' Stand-in for SQL Server (see README): "SqlServerStandIn.exe <port> <folder>" serves the
' <table>.csv files of the folder on 127.0.0.1:<port> until the process is ended.
Module Program
    Sub Main(args As String())
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: SqlServerStandIn.exe <port> <folder with <table>.csv files>")
            Environment.Exit(2)
        End If
        Dim server As New TdsServer(args(1))
        server.Start(CInt(args(0)))
        Console.WriteLine($"SQL Server stand-in on 127.0.0.1:{args(0)}, tables from {IO.Path.GetFullPath(args(1))}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
