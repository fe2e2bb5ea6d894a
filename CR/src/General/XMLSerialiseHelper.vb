Imports System.IO
Imports System.Xml.Serialization
Imports System.Runtime.Serialization

Namespace General
Public Class XMLSerialiseHelper
    ''' <summary>
    ''' Serializing into memory first means the file is written only after serialization succeeds.
    ''' Only SerializationException and InvalidOperationException are reported through serr, while
    ''' I/O errors from WriteAllBytes propagate. On success serr is left unchanged, so callers
    ''' should clear it beforehand.
    ''' </summary>
    Public Shared Sub SerailizetoFile(Of t)(ByVal path As String, ByVal obj As t,
                                            ByRef serr As String)
        Try
            Dim serializer As New XmlSerializer(GetType(t))
            Using strm As New MemoryStream()
                serializer.Serialize(strm, obj)
                File.WriteAllBytes(path, strm.ToArray())
            End Using
        Catch ex As SerializationException
            serr = ex.Message
        Catch ex As InvalidOperationException
            serr = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' When the file is missing or any exception occurs, serr is set and T's default value is
    ''' returned. Callers must therefore check serr rather than the result.
    ''' </summary>
    Public Shared Function DeSerailize(Of T)(ByVal path As String, ByRef serr As String) As T
        Dim robj As T
        Try
            If File.Exists(path) Then
                Dim serializer As XmlSerializer = New XmlSerializer(GetType(T))
                Using strm As New FileStream(path, FileMode.Open)

                    robj = CType(serializer.Deserialize(strm), T)
                    Return robj
                End Using
            Else
                serr = ("File does not exist")
                Return robj
            End If
        Catch ex As Exception
            serr = (ex.Message)
            Return robj
        End Try
        Return robj
    End Function

End Class
End Namespace
