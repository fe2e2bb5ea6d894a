' Cuts a stream of received bytes into pieces that begin at a marker byte sequence. Each Split
' call adds the new bytes to _lastbytes and feeds them one at a time to Beginningtest. When a
' whole marker is seen, everything before it is cut off the front of _lastbytes as one piece.
' Bytes after the last marker stay held, along with Beginningtest's partial-match state, until a
' later call finds the next marker or CanRemoveLast lets them out.
Namespace Bytes
Public Class StartingbytesSplitter
    Implements IByteSplitter
    Private maxBufflen As Integer

    Private _BegginingBytes() As Byte
    Private _lastbytes As FlexiBytes
    Private Begtest As Beginningtest
    ''' <summary>
    ''' Gives the text of the bytes currently held in _lastbytes, through its Getstring.
    ''' </summary>
    Public ReadOnly Property Laststring As String
        Get
            Return _lastbytes.Getstring
        End Get
    End Property
    Public Sub New(BegginingBytes() As Byte, maxBufflen As Integer)
        Me.maxBufflen = maxBufflen
        _BegginingBytes = BegginingBytes
        _lastbytes = New FlexiBytes(maxBufflen)
        Begtest = New Beginningtest(BegginingBytes)
    End Sub

    Public Sub New(str As String, maxBufflen As Integer)
        Me.maxBufflen = maxBufflen
        _BegginingBytes = System.Text.Encoding.ASCII.GetBytes(str)
        _lastbytes = New FlexiBytes(maxBufflen)
        Begtest = New Beginningtest(_BegginingBytes)
    End Sub

    ''' <summary>
    ''' Matches the marker one byte at a time. Beginningcount is the number of marker bytes matched
    ''' so far, or -1 when no attempt is under way. AddByteCheckFinished returns True both when the
    ''' marker completes (IsOK True) and when an attempt breaks (IsOK False), so callers must check
    ''' IsOK.
    ''' </summary>
    Private Class Beginningtest
        Public Beginningcount As Integer = -1
        Private _BegginingBytes() As Byte
        Public IsOK As Boolean
        Public Sub New(BegginingBytes() As Byte)
            _BegginingBytes = BegginingBytes
        End Sub
        Public Function AddByteCheckFinished(bt As Byte) As Boolean
            If Beginningcount >= 0 Then
                If _BegginingBytes(Beginningcount) = bt Then
                    Beginningcount += 1
                    If Beginningcount = _BegginingBytes.Count Then
                        IsOK = True
                        Beginningcount = -1
                        Return True
                    End If
                Else
                    IsOK = False
                    ' The attempt goes on from the longest end of the bytes seen that starts the
                    ' marker, so "AAB" is still found in "AAAB".
                    Dim seen = _BegginingBytes.Take(Beginningcount).Concat({bt}).ToArray()
                    Beginningcount = -1
                    ' For marker 'ABC' with seen 'ABA', k = 2 compares 'BA' with 'AB' and fails,
                    ' then k = 1 matches 'A', so the new attempt has one byte matched. k stays
                    ' below seen.Length, so the new count is always shorter than the marker.
                    For k = seen.Length - 1 To 1 Step -1
                        If seen.Skip(seen.Length - k).SequenceEqual(_BegginingBytes.Take(k)) Then Beginningcount = k : Exit For
                    Next
                    Return True
                End If
            Else
                ' A byte equal to the marker's first byte starts an attempt, and a one-byte marker
                ' is complete at once.
                If _BegginingBytes(0) = bt Then
                    IsOK = False
                    Beginningcount = 1
                    If _BegginingBytes.Count = 1 Then IsOK = True : Beginningcount = -1 : Return True
                End If
            End If
            Return False
        End Function

        Friend Sub Clear()
            Beginningcount = -1
            IsOK = False
        End Sub

    End Class
    Public Function Split(ba As ByteAppender, receivedlen As Integer) As List(Of ByteAppender) Implements IByteSplitter.Split
        Dim lret As New List(Of ByteAppender)
        Dim beforecounter As Integer
        Dim cuttotal As ByteAppender
        Dim i As Integer
        Dim cutlen As Integer
        Try
            beforecounter = _lastbytes.Counter
            _lastbytes.SetBytes(ba.Buff, receivedlen)
            ' Scanning starts up to one marker length before the first new byte, so with 10 bytes
            ' held and a 4-byte marker it starts at 6.
            i = Math.Max(0, beforecounter - _BegginingBytes.Length)
            Do While i <= _lastbytes.Counter - 1
                If Begtest.AddByteCheckFinished(_lastbytes._buff(i)) Then
                    If Begtest.IsOK Then
                        ' cutlen is the number of bytes before the marker that just ended at i, so
                        ' a 2-byte marker ending at 7 gives 6. A marker at the very start gives 0
                        ' and nothing is cut, so pieces run from one marker up to the next.
                        cutlen = Math.Max(0, i - _BegginingBytes.Length + 1)
                        If cutlen > 0 Then
                            cuttotal = _lastbytes.CutFromStart(cutlen)
                            If cuttotal IsNot Nothing Then
                                lret.Add(cuttotal)
                                ' After the cut the marker is taken to sit at the front, so i
                                ' moves to its last index and the increment below resumes just
                                ' after it, with the matcher reset.
                                i = _BegginingBytes.Length - 1
                                Begtest.Clear()
                            End If
                        End If
                    End If

                End If
                i += 1
            Loop
            If CanRemoveLast(_lastbytes, cutlen) Then
                cuttotal = _lastbytes.CutFromStart(cutlen)
                If cuttotal IsNot Nothing Then lret.Add(cuttotal)
            End If
            Return lret
        Catch ex As Exception
            ' On any exception, the received chunk comes back unsplit as the only piece.
            lret.Add(ba)
            Return lret
        End Try
    End Function

    ''' <summary>
    ''' Returns False here, so the tail after the last marker stays held; a subclass can set cutlen
    ''' and return True to release it.
    ''' </summary>
    Public Overridable Function CanRemoveLast(fb As FlexiBytes, ByRef cutlen As Integer) As Boolean
        Return False
    End Function
End Class
End Namespace
