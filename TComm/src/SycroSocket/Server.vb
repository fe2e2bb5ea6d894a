' Serves one client at a time on a background thread: it binds the listening socket, accepts a
' connection, runs the receive-then-reply loop on it to the end, closes it and accepts the next.
' IsConnected reports whether the listener is bound and running, not whether a client is attached.
' CloseandShutdown clears that flag and closes the listener, which makes the blocked Accept throw
' so the loop exits from its catch.
Imports System.Net.Sockets
Imports CR.Bytes
Imports CR.Logging

Namespace SycroSocket
  Public Class Server
    Inherits BaseSock

    Private _th As Threading.Thread
    Private _ListeningSocOK As Boolean

    Public Sub New()
    End Sub


    Public Sub ConnectandStart()
      ' ConnectandStart returns at once; bind failures show only in the log and through
      ' IsConnected.
      Dim th = New Threading.Thread(Sub() ConnectListen())
      th.Start()
    End Sub

    Public Overrides ReadOnly Property IsConnected() As Boolean
      Get
        Return _ListeningSocOK
      End Get
    End Property

    Private Function ConnectListen() As Boolean
      _ListeningSocOK = BindMe()
      If _ListeningSocOK Then
        Dim newsock As SockBuff = Nothing
        While True
          If _ListeningSocOK = False Then Exit While
          LogInDebug("listening " + GetSoc().ToString)
          Listen(100)
          Try
            newsock = Accept()
            TryReceiveSendLoop(Of ByteAppender)(newsock)
            AfterTryReceiveSendLoop(newsock)
            LogInDebug("closing socket at end of TryReceiveSendLoop " + newsock.ToString())
            newsock.Close()

          Catch ex As Exception
            LogException("ConnectandListen " + If(newsock?.ToString(), Nothing), ex)
            OnConnectfail(ex, newsock)
            newsock?.Close()
            If _ListeningSocOK = False Then Exit While
          End Try
        End While
      End If
      Return False
    End Function

    Public Overrides Sub CloseandShutdown()
      If _ListeningSocOK Then
        _ListeningSocOK = False
        Dim sb As SockBuff = GetSoc()
        sb?.CloseAlways()
        _ListeningSocOK = False
      End If
    End Sub

    Protected Overridable Sub AfterTryReceiveSendLoop(sb As SockBuff)
    End Sub
  End Class
End Namespace
