' Stands in for Microsoft SQL Server: listens on 127.0.0.1 (port from the command line, default 1433) for
' System.Data.SqlClient and hands every statement on to PostgreSQL (database lorvavex; see db/setup.sh).
' Usage: dotnet stubs/SqlServer/bin/SqlServer.dll [port] [-v]   (-v: log every statement)
' Environment: LORVAVEX_PG overrides the Npgsql connection string.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Program
    Public PgConnString As String =
        "Host=127.0.0.1;Port=5432;Database=lorvavex;Username=lorvavex;Password=lorvavex;Timeout=30;Command Timeout=0"
    Private verbose As Boolean
    Private ReadOnly logLock As New Object()

    Public Sub Log(line As String)
        If Not verbose Then Return
        SyncLock logLock
            Console.WriteLine(line)
        End SyncLock
    End Sub

    Public Function Main(args As String()) As Integer
        Dim port = 1433
        For Each a In args
            If a = "-v" Then verbose = True Else port = Integer.Parse(a)
        Next
        Dim env = Environment.GetEnvironmentVariable("LORVAVEX_PG")
        If Not String.IsNullOrEmpty(env) Then PgConnString = env
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim session As New TdsSession(client)
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module
