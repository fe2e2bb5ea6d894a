' Stand-in for SQL Server: one client connection. Reads TDS messages (PRELOGIN, LOGIN7, SQL batch, RPC,
' attention) and answers them; the statements themselves go to SqlRunner (SQLite).
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Serves one TCP client: Run reads each TDS message whole, dispatches it by type, gathers the
''' answer tokens in a TokenWriter and sends them as one reply split to the negotiated packet size.
''' Login must come first, since it creates _runner, which Batch and Rpc use. The runner is disposed
''' and the socket closed once the client leaves or I/O fails.
''' </summary>
Friend Class TdsSession
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _folder As String
    Private _packetSize As Integer = 4096
    Private _runner As SqlRunner

    Public Sub New(client As TcpClient, folder As String)
        _client = client
        _stream = client.GetStream()
        _folder = folder
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg As Byte() = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Dim w As New TokenWriter()
                Select Case type
                    Case &H12 : PreLogin(msg) : Continue Do
                    Case &H10 : Login(msg, w)
                    Case &H1 : Batch(msg, w)
                    Case &H3 : Rpc(msg, w)
                    ' An attention gets only a DONE with the attention flag. Messages are handled
                    ' one after another, so no batch is still running to cancel, whereas SQL
                    ' Server stops the request in progress.
                    Case &H6 : w.Done(TokenWriter.TOKDONE, TokenWriter.ATTN, 0)
                    Case Else
                        w.ErrorToken(50000, "Request type " & type & " is not supported by the SQL Server stand-in.")
                        w.FinishBatch(True)
                End Select
                Send(&H4, w.Buffer.ToArray())
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        Finally
            If _runner IsNot Nothing Then _runner.Dispose()
            _client.Close()
        End Try
    End Sub

    ''' <summary>Reads packets up to the one flagged end-of-message; Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim ms As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFull(header, 8) Then Return Nothing
            type = header(0)
            Dim length As Integer = header(2) * 256 + header(3)
            Dim body(length - 9) As Byte
            If Not ReadFull(body, length - 8) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadFull(buf As Byte(), count As Integer) As Boolean
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = _stream.Read(buf, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    Private Sub Send(type As Byte, data As Byte())
        Dim chunk As Integer = _packetSize - 8
        Dim offset As Integer = 0
        Dim id As Byte = 1
        Do
            Dim n As Integer = Math.Min(chunk, data.Length - offset)
            Dim last As Boolean = offset + n >= data.Length
            Dim packet(n + 7) As Byte
            packet(0) = type
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((n + 8) >> 8) : packet(3) = CByte((n + 8) And &HFF)
            packet(6) = id
            Array.Copy(data, offset, packet, 8, n)
            _stream.Write(packet, 0, packet.Length)
            offset += n
            id = CByte((id + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>Pre-login answer: version, encryption not supported, no instance check failure, no MARS.</summary>
    Private Sub PreLogin(msg As Byte())
        ' The encryption option is 2, encryption not supported, so TLS is never negotiated; SQL
        ' Server can offer or require encryption here.
        Dim options As Byte()() = {New Byte() {15, 0, &H7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim tokens As Byte() = {0, 1, 2, 4}
        Dim ms As New MemoryStream()
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            ms.WriteByte(tokens(i))
            ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And &HFF))
            ms.WriteByte(0) : ms.WriteByte(CByte(options(i).Length))
            offset += options(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each o As Byte() In options
            ms.Write(o, 0, o.Length)
        Next
        Send(&H4, ms.ToArray())
    End Sub

    ''' <summary>LOGIN7: takes the packet size and database name, opens the database, acknowledges.</summary>
    Private Sub Login(msg As Byte(), w As TokenWriter)
        Dim requested As Integer = BitConverter.ToInt32(msg, 8)
        If requested >= 512 AndAlso requested <= 32767 Then _packetSize = requested
        Dim ib As Integer = BitConverter.ToUInt16(msg, 68), cch As Integer = BitConverter.ToUInt16(msg, 70)
        Dim database As String = If(cch > 0, Encoding.Unicode.GetString(msg, ib, cch * 2), "master")
        ' No login name or password is read or checked, so any login whose database opens
        ' succeeds, whereas SQL Server authenticates the login first.
        Try
            _runner = New SqlRunner(_folder, database)
        Catch ex As Exception
            w.ErrorToken(4060, "Cannot open database """ & database & """ requested by the login. " & ex.Message)
            w.FinishBatch(True)
            Return
        End Try
        w.EnvChange(1, database, "master")
        w.EnvChangeBytes(7, New Byte() {&H9, &H4, &HD0, &H0, &H34})
        w.EnvChange(2, "us_english", "")
        w.LoginAck("SqlServerStandIn")
        w.EnvChange(4, _packetSize.ToString(), _packetSize.ToString())
        w.FinishBatch(False)
    End Sub

    Private Shared Function SkipHeaders(msg As Byte()) As Integer
        Return BitConverter.ToInt32(msg, 0)
    End Function

    Private Sub Batch(msg As Byte(), w As TokenWriter)
        Dim start As Integer = SkipHeaders(msg)
        Dim text As String = Encoding.Unicode.GetString(msg, start, msg.Length - start)
        Dim failed As Boolean = False
        Try
            _runner.RunBatch(text, SqlRunner.NewVariables(), w, False)
        Catch ex As Exception
            SqlRunner.WriteError(w, ex)
            failed = True
        End Try
        w.FinishBatch(failed)
    End Sub

    Private Class RpcParam
        Public Name As String
        Public Output As Boolean
        Public Type As ColType
        Public Value As Object
    End Class

    ''' <summary>RPC requests: sp_executesql (ProcID 10 or by name) or a stored procedure by name.</summary>
    Private Sub Rpc(msg As Byte(), w As TokenWriter)
        Dim r As New PayloadReader(msg, SkipHeaders(msg))
        Do While Not r.AtEnd
            Dim nameLen As Integer = r.ReadUShort()
            Dim procName As String
            If nameLen = &HFFFF Then
                Dim procId As Integer = r.ReadUShort()
                procName = If(procId = 10, "sp_executesql", "sp_procid" & procId)
            Else
                procName = r.ReadUnicode(nameLen)
            End If
            r.ReadUShort() ' option flags
            Dim params As New List(Of RpcParam)
            Do While Not r.AtEnd AndAlso r.Data(r.Pos) <> &HFF AndAlso r.Data(r.Pos) <> &H80 AndAlso r.Data(r.Pos) <> &HFE
                Dim p As New RpcParam()
                p.Name = r.ReadUnicode(r.ReadByte())
                p.Output = (r.ReadByte() And 1) <> 0
                p.Type = ColType.ReadParam(r, p.Value)
                params.Add(p)
            Loop
            If Not r.AtEnd Then r.Pos += 1
            RunRpc(procName, params, w, Not r.AtEnd)
        Loop
    End Sub

    Private Sub RunRpc(procName As String, params As List(Of RpcParam), w As TokenWriter, more As Boolean)
        Dim vars As Dictionary(Of String, Object) = SqlRunner.NewVariables()
        Dim failed As Boolean = False
        Try
            If procName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                For i As Integer = 2 To params.Count - 1
                    vars(params(i).Name) = params(i).Value
                Next
                _runner.RunBatch(CStr(params(0).Value), vars, w, True)
            Else
                Dim args As New List(Of KeyValuePair(Of String, Object))
                For Each p As RpcParam In params
                    args.Add(New KeyValuePair(Of String, Object)(p.Name, p.Value))
                Next
                w.ReturnStatus(_runner.RunProcedure(procName, args, vars, w))
            End If
            For i As Integer = 0 To params.Count - 1
                If params(i).Output Then
                    Dim v As Object = Nothing
                    vars.TryGetValue(params(i).Name, v)
                    w.ReturnValue(i, params(i).Name, params(i).Type, v)
                End If
            Next
        Catch ex As Exception
            SqlRunner.WriteError(w, ex)
            failed = True
        End Try
        w.Done(TokenWriter.TOKDONEPROC, If(more, TokenWriter.MORE, 0) Or If(failed, TokenWriter.ERR, 0), 0)
    End Sub

End Class
