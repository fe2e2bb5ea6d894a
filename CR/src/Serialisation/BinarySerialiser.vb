Namespace Serialisation
Public Class BinarySerialiser
    Public Property Path As String = ""
    Public Property serr As String = ""
    Public Sub New()

    End Sub
    Public Sub New(ByVal path As String)
        Me.Path = path
    End Sub
    Public Sub Serialise(ByVal obj As Object)
        Try
            Dim directoryP As String = System.IO.Path.GetDirectoryName(Path)
            If directoryP <> "" Then
                System.IO.Directory.CreateDirectory(directoryP)

            End If
            Using stream As New System.IO.FileStream(_Path, System.IO.FileMode.Create)
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
                formatter.Serialize(stream, obj)
            End Using
        Catch ex As System.Runtime.Serialization.SerializationException
            serr = ex.Message
        Catch ex As Exception
            serr = ex.Message

        End Try
    End Sub

    Public Function DeSerialise(Of t As Class)() As t
        If System.IO.File.Exists(_Path) Then
            Using stream As New System.IO.FileStream(_Path, System.IO.FileMode.Open)
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
                Try
                    stream.Position = 0
                    Return TryCast(formatter.Deserialize(stream), t)
                Catch ex As Exception
                    serr = ex.Message
                    Return Nothing
                End Try
            End Using
        Else
            Return Nothing

        End If
    End Function
    Public Function DeSerialiseNonClass(Of t)(ByRef obj As t) As Boolean
        If System.IO.File.Exists(_Path) Then

            Using stream As New System.IO.FileStream(_Path, System.IO.FileMode.Open)
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
                Try
                    obj = formatter.Deserialize(stream)
                    Return True
                Catch ex As Exception
                    serr = ex.Message
                End Try
            End Using

        End If
        Return False
    End Function
End Class
End Namespace
