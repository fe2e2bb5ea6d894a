Imports CR.FilesandDir

Namespace Serialisation
Public Class XMLSerialise
    Private _path As String
    Public Property serr As String
    Public Sub New()

    End Sub
    Public Sub New(ByVal path As String)
        _path = path
    End Sub
    Public Property Path As String
        Get
            Return _path
        End Get
        Set(ByVal value As String)
            _path = value
        End Set
    End Property

    Public Sub Serialise(ByVal obj As Object)
        Try
            DirectoryCreator.CreateDirectory(Me.Path)
            WriteXml(_path, obj)

        Catch ex As Exception
            serr = ex.Message

        End Try
    End Sub
    ''' <summary>
    ''' Written in memory first, so a failed write leaves the old file as it was.
    ''' </summary>
    Friend Shared Sub WriteXml(path As String, obj As Object)
        Dim ser As New System.Xml.Serialization.XmlSerializer((obj.GetType))
        Using ms As New System.IO.MemoryStream()
            Using tw As System.IO.TextWriter = New System.IO.StreamWriter(ms)
                ser.Serialize(tw, obj)
            End Using
            System.IO.File.WriteAllBytes(path, ms.ToArray())
        End Using
    End Sub
    Public Function Deserialise(Of t)() As t
        If Not (IO.File.Exists(_path)) Then
            Return nothing
        End If
        Try
            Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(t))
            Using read As System.Xml.XmlReader = System.Xml.XmlReader.Create(_path)
                Return ser.Deserialize(read)
            End Using
        Catch ex As Exception
            serr = ex.Message
            Return Nothing
            'This would happen if there wass previously an XML file but the structure of the object has changed. New Fields were added
        End Try

    End Function


End Class
Public Class XMLSerialiser
    Private _path As String
    Public Property serr As String
    Public Sub New()

    End Sub
    Public Sub New(ByVal path As String)
        _path = path
    End Sub
    Public Property Path As String
        Get
            Return _path
        End Get
        Set(ByVal value As String)
            _path = value
        End Set
    End Property

    Public Sub Serialise(ByVal obj As Object)
        Try
            DirectoryCreator.CreateDirectory(Me.Path)
            XMLSerialise.WriteXml(_path, obj)

        Catch ex As Exception
            serr = ex.Message

        End Try
    End Sub
    Public Function Deserialise(Of T)() As T
        Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(T))
        If Not (IO.File.Exists(_path)) Then
            Return Nothing
        End If
        Using read As System.Xml.XmlReader = System.Xml.XmlReader.Create(_path)
            Try
                Return ser.Deserialize(read)
            Catch ex As Exception
                serr = ex.Message
                Return Nothing
                'This would happen if there wass previously an XML file but the structure of the object has changed. New Fields were added
            End Try
        End Using

    End Function


End Class
End Namespace
