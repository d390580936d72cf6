' Test stand-in for Microsoft SQL Server: a console program that speaks the TDS protocol to
' SqlClient (as Mono's System.Data.SqlClient sends it) on 127.0.0.1 and runs every query on
' PostgreSQL through Npgsql. Port: first argument, else env TDS_PORT, else 14330.
' PostgreSQL: env PG_CNN (Npgsql connection string). Env TDS_LOG=1 prints the rewritten SQL.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim port = 14330
        Dim envPort = Environment.GetEnvironmentVariable("TDS_PORT")
        If args.Length > 0 Then port = CInt(args(0)) Else If Not String.IsNullOrEmpty(envPort) Then port = CInt(envPort)
        Dim pgCnn = Environment.GetEnvironmentVariable("PG_CNN")
        If String.IsNullOrEmpty(pgCnn) Then pgCnn = "Host=127.0.0.1;Port=15432;Username=postgres;Database=torrevio;Pooling=false"
        TdsSession.LogSql = Environment.GetEnvironmentVariable("TDS_LOG") = "1"
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in (TDS -> PostgreSQL) listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim session As New TdsSession(client, pgCnn)
            Dim th As New Thread(AddressOf session.Run) With {.IsBackground = True}
            th.Start()
        Loop
    End Function
End Module
