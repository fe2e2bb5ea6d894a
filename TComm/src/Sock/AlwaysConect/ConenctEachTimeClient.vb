' Sends a byte buffer over a new TCP connection opened for each call, and can read one reply back
' into the same buffer. After a failed connect, send or receive, the failure time is recorded and
' further sends are refused until RetryConnectwaitSecs have passed. A successful send clears that
' time. The remote endpoint comes from the settings; SendBuff builds it on first use if Init was
' not called. Errors and connect timeouts are logged through the inherited logging class with the
' settings Name as a prefix.
Imports TComm.Sock
Imports TordeLix.Common
Imports TordeLix.Sock

Namespace Sock.AlwaysConect

Public Class ConenctEachTimeClient
    Inherits CR.Logging.LoggingClass
    Private _connection_point As Net.IPEndPoint

    Protected _settings As TordeLix.Sock.IClientSettings
    ''' <summary>
    ''' EMPTYDATE means no failure is pending, so the next send is tried at once.
    ''' </summary>
    Dim _lastFailAttempt As Date = CR.DateFMT.EMPTYDATE

    Public Sub New(settings As TordeLix.Sock.IClientSettings)
        _settings = settings

    End Sub

    Public Sub Init()
        ' IPAddress.Parse throws on bad address text, so a bad setting surfaces as an exception
        ' here, or inside SendBuff's Try when built lazily.
        _connection_point = New Net.IPEndPoint(Net.IPAddress.Parse(_settings.IPAddress), _settings.RemotePort)
    End Sub
    ''' <summary>
    ''' Example: with RetryConnectwaitSecs = 30 and a failure at 10:00:00, every call before
    ''' 10:00:30 returns False without opening a socket.
    ''' </summary>
    Private Function ShouldTrysend() As Boolean
        If _lastFailAttempt = CR.DateFMT.EMPTYDATE Then
            Return True
        End If
        If _lastFailAttempt.AddSeconds(_settings.RetryConnectwaitSecs) < Now Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <param name="awaitReply">Wait up to TimeoutMS for the reply, which then replaces the bytes of
    ''' BA. No reply within TimeoutMS counts as a failure.</param>
    ''' <returns>True if send ok.</returns>
    Public Function SendBuff(BA As CR.Bytes.ByteAppender, awaitReply As Boolean) As Boolean
        If ShouldTrysend() = False Then
            Return False
        End If
        If _connection_point Is Nothing Then
            Init()
        End If

        Try
            Using s As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
                Dim connected_ASR = s.BeginConnect(_connection_point, Nothing, Nothing)
                ' The wait on BeginConnect bounds the connect time to TimeoutMS. If the wait times
                ' out, the Else branch logs it and records a failure.
                Dim success = connected_ASR.AsyncWaitHandle.WaitOne(_settings.TimeoutMS, False)
                If success Then
                    s.EndConnect(connected_ASR)
                    s.Send(BA.Buff)
                    If awaitReply Then
                        s.ReceiveTimeout = _settings.TimeoutMS
                        Dim reply As New CR.Bytes.ByteAppender(_settings.ReceiveBuffLen)
                        ' A single Receive call is made and the reply is cut to the byte count it
                        ' returned. Bytes beyond ReceiveBuffLen, or bytes arriving after that
                        ' first read, are not collected. A receive timeout throws and is handled
                        ' by the Catch as a failure.
                        reply.Cut(s.Receive(reply.Buff))
                        BA.Clear()
                        BA.Append(reply)
                    End If
                    s.Shutdown(Net.Sockets.SocketShutdown.Both)
                    _lastFailAttempt = CR.DateFMT.EMPTYDATE

                    Return True
                Else
                    LogAlways(_settings.Name & " SendBuff Timeout on Connect ")
                    _lastFailAttempt = Now
                    Return False
                End If
            End Using
        Catch ex As Exception
            ' Any exception, including a failed connect, send or reply timeout, starts the retry
            ' wait.
            _lastFailAttempt = Now
            LogException(_settings.Name & " SendBuff", ex)
            Return False
        End Try
    End Function

End Class
End Namespace
