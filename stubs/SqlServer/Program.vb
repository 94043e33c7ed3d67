' Stands in for Microsoft SQL Server: a small TDS server for Mono's SqlClient that runs each batch on SQLite.
' Usage: mono SqlServer.exe PORT DATABASE_FILE SCHEMA_SCRIPT
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: SqlServer PORT DATABASE_FILE SCHEMA_SCRIPT")
            Return 2
        End If
        Dim port As Integer = Integer.Parse(args(0))
        Dim db As New Engine(args(1), args(2))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on " & port)
        Console.Out.Flush()
        Dim spid As Integer = 50
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            client.NoDelay = True
            spid += 1
            Dim conn As New TdsConnection(client, db, spid)
            Dim t As New Thread(AddressOf conn.Run)
            t.IsBackground = True
            t.Start()
        Loop
    End Function

End Module
