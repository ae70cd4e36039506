' Stand-in for SQL Server: the listener. Port: --port N, else SQLSERVER_PORT, else 1433, on 127.0.0.1.
' All arguments also go to Engine.Configure (PostgreSQL connection, logins).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Sub Main(args As String())
        Dim port = 1433, i = Array.IndexOf(args, "--port")
        If i >= 0 AndAlso i + 1 < args.Length Then
            port = CInt(args(i + 1))
        ElseIf Environment.GetEnvironmentVariable("SQLSERVER_PORT") <> "" Then
            port = CInt(Environment.GetEnvironmentVariable("SQLSERVER_PORT"))
        End If
        Engine.Configure(args)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SqlServer stand-in listening on 127.0.0.1:" & port)
        Do
            Dim c = listener.AcceptTcpClient()
            c.NoDelay = True
            Dim t As New Thread(AddressOf New TdsConnection(c).Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module
