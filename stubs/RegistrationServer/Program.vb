' Stand-in for the registration (licence) server, which is not part of the program: listens on 127.0.0.1 at the
' port given on the command line and answers every request of SULogic's ClientRegistrationServiceFuncs (one line
' "REG|group|date") with the one line "NotRegistered" and no licence bytes. It never grants a registration and
' holds no key. Each request and its answer are written to standard output.
' Usage: mono RegistrationServer.exe PORT
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program

    Function Main(args As String()) As Integer
        Dim port As Integer
        If args.Length < 1 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("usage: RegistrationServer.exe PORT")
            Return 2
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("registration server stand-in listening on 127.0.0.1:" & port & ", refusing every request")
        Do
            Using cl = listener.AcceptTcpClient()
                Try
                    cl.ReceiveTimeout = 5000
                    Dim strm = cl.GetStream()
                    Dim req = New StreamReader(strm, Encoding.ASCII).ReadLine()
                    Dim answer = Encoding.ASCII.GetBytes("NotRegistered" & vbLf)
                    strm.Write(answer, 0, answer.Length)
                    Console.WriteLine(cl.Client.RemoteEndPoint.ToString & " " & req & " -> NotRegistered")
                Catch ex As Exception
                    Console.WriteLine("request failed: " & ex.Message)
                End Try
            End Using
        Loop
    End Function
End Module
