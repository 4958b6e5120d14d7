' Stand-in for SQL Server, which cannot be had here: runs the T-SQL scripts it is given, then answers
' on 127.0.0.1 at the port it is given until stopped.
'     dotnet run --project stubs/SqlServer -- PORT script.sql ...
Module Program
    Sub Main(args As String())
        Dim server As New Server()
        For Each script As String In args.Skip(1)
            server.RunScript(script)
        Next
        server.Start(Integer.Parse(args(0)))
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
