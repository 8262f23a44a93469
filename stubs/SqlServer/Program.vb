' Stand-in for Microsoft SQL Server, which cannot run here: listens on 127.0.0.1, speaks TDS 7.4 to
' the program's SqlClient and hands every statement to PostgreSQL.
' Usage: SqlServer <port> <Npgsql connection string>
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Sub Main(ByVal args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Session(client, args(1))
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub
End Module
