' Client side of the synchronous socket pair, opening a new connection for every Send or
' SendReceive and closing it when that call ends. SendReceive sends once, then lets the shared
' receive loop answer the server until it stops, and closes through AfterSocketNormalClose; any
' exception closes through OnConnectfail.
Imports System.Net.Sockets
Imports CR.Bytes
Imports CR.Logging

Namespace SycroSocket
  Public Class Client
    Inherits BaseSock


    Public Sub New()
    End Sub

    Public Sub Send(ba As ByteAppender)
      If Connect() Then
        Dim sb = GetSoc()
        Try
          sb.Send(ba)
        Catch ex As Exception
          Me.LogException("Send", ex)
        End Try
        ' Runs even when the send threw, so the connection opened by Connect is released.
        sb.Shutdown(System.Net.Sockets.SocketShutdown.Both)
        sb.Close()
      End If
    End Sub

    Public Sub SendReceive(Of t As {New, CR.Bytes.ByteAppender})(ba As t)
      If Connect() Then
        Dim sb = GetSoc()
        With sb
          Try
            .Send(ba)
            TryReceiveSendLoop(Of t)(sb)
            LogInDebug("closing socket after tryreceive loop" + sb.ToString)
            AfterSocketNormalClose()
          Catch ex As Exception
            LogException("Send Receive", ex)
            OnConnectfail(ex, sb)
            sb.TryReceive = False
          End Try

        End With
      End If
    End Sub

    Protected Overrides Sub OnConnectfail(ex As Exception, sb As SockBuff)
      MyBase.CloseandShutdown()
    End Sub

    ''' <summary>
    ''' Reads on the socket from the last Connect and returns its SockBuff; after a logged exception
    ''' it returns Nothing.
    ''' </summary>
    Public Function Receive(Of t As {New, CR.Bytes.ByteAppender})(Optional receivbuflen As Integer = -1) As SockBuff
      If receivbuflen = -1 Then receivbuflen = _settings.Receivebuflen

      With GetSoc()
        Try
          .Receive(Of t)(receivbuflen)
          Return GetSoc()
        Catch ex As Exception
          Me.LogException("Receive", ex)
        End Try
      End With
    End Function


    Protected Overridable Sub AfterSocketNormalClose()
      CloseandShutdown()
    End Sub
  End Class
End Namespace
