' Stand-in for SQL Server (no SQL Server runs on the Linux/Mono machines): listens on 127.0.0.1 at the port given
' on the command line, speaks enough TDS for System.Data.SqlClient and runs the statements on SQLite databases,
' one file per database name, in the folder given as second argument (default: a folder under the temp path).
' Usage: mono SqlServerStandIn.exe PORT [DATAFOLDER]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: SqlServerStandIn.exe PORT [DATAFOLDER]")
            Return 2
        End If
        Dim port As Integer = Integer.Parse(args(0))
        Dim folder As String = If(args.Length > 1, args(1), Path.Combine(Path.GetTempPath(), "SqlServerStandIn-" & port))
        Directory.CreateDirectory(folder)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & port & " (databases in " & folder & ")")
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, folder)
            Dim th As New Thread(AddressOf session.Run)
            th.IsBackground = True
            th.Start()
        Loop
    End Function

End Module
