Namespace Serialisation
''' <summary>
''' Writes one object to the file at Path with BinaryFormatter and reads it back. Errors go into
''' serr instead of being thrown. Nothing here clears serr, so a caller must reset it before a call
''' to learn whether that call failed.
''' </summary>
Public Class BinarySerialiser
    ''' <summary>
    ''' Every method reads this through its backing field _Path, so changing Path redirects all
    ''' later calls.
    ''' </summary>
    Public Property Path As String = ""
    Public Property serr As String = ""
    Public Sub New()

    End Sub
    Public Sub New(ByVal path As String)
        Me.Path = path
    End Sub
    Public Sub Serialise(ByVal obj As Object)
        Try
            ' For a bare file name such as "data.bin" this is empty, so no folder is created and
            ' the file lands in the current directory.
            Dim directoryP As String = System.IO.Path.GetDirectoryName(Path)
            If directoryP <> "" Then
                System.IO.Directory.CreateDirectory(directoryP)

            End If
            ' FileMode.Create truncates an existing file first, so a failure inside Serialize
            ' leaves a partial or empty file, not the previous one.
            Using stream As New System.IO.FileStream(_Path, System.IO.FileMode.Create)
                ' The File streaming context is handed to any custom serialisation code in the
                ' object graph; the readers below pass the same state.
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
                formatter.Serialize(stream, obj)
            End Using
        Catch ex As System.Runtime.Serialization.SerializationException
            serr = ex.Message
        Catch ex As Exception
            serr = ex.Message

        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file is missing, when the data is unreadable or names a refused
    ''' type, or when the root object is not a t. Opening the stream happens outside the Try, so an
    ''' I/O failure propagates to the caller.
    ''' </summary>
    Public Function DeSerialise(Of t As Class)() As t
        If System.IO.File.Exists(_Path) Then
            Using stream As New System.IO.FileStream(_Path, System.IO.FileMode.Open)
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
                formatter.Binder = New ExpectedTypesBinder(GetType(t))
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
    ''' <summary>
    ''' Covers types where TryCast cannot be used, such as structures. obj is left untouched unless
    ''' True is returned. A root object of the wrong type fails the implicit conversion and ends up
    ''' in serr.
    ''' </summary>
    Public Function DeSerialiseNonClass(Of t)(ByRef obj As t) As Boolean
        If System.IO.File.Exists(_Path) Then

            Using stream As New System.IO.FileStream(_Path, System.IO.FileMode.Open)
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
                formatter.Binder = New ExpectedTypesBinder(GetType(t))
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

    ''' <summary>
    ''' Lets the formatter make only the type asked for and the types that its serialised fields
    ''' declare, through base classes, arrays and generic arguments. A file that names any other
    ''' type is refused before that type is made.
    ''' </summary>
    Private Class ExpectedTypesBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        Private ReadOnly _types As New HashSet(Of Type)
        Public Sub New(root As Type)
            Add(root)
        End Sub
        Private Sub Add(tp As Type)
            ' HashSet.Add returns False for a type already seen, which stops recursion on
            ' self-referencing types, for example a node holding a field of its own type.
            If tp Is Nothing OrElse Not _types.Add(tp) Then Return
            Add(tp.GetElementType())
            For Each ga In tp.GetGenericArguments()
                Add(ga)
            Next
            ' DeclaredOnly while walking BaseType collects the private fields of each base class,
            ' which GetFields on the derived type alone would omit.
            Do While tp IsNot Nothing
                For Each f In tp.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                    ' Only the declared field type is added, so a field typed as a base class or
                    ' interface accepts that type but refuses a derived object stored in it.
                    If Not f.IsNotSerialized Then Add(f.FieldType)
                Next
                tp = tp.BaseType
            Loop
        End Sub
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            ' Only the simple assembly name is compared, so version, culture and key differences
            ' between writer and reader do not prevent binding.
            Dim asmName = New Reflection.AssemblyName(assemblyName).Name
            For Each tp In _types
                If tp.FullName = typeName AndAlso tp.Assembly.GetName().Name = asmName Then Return tp
            Next
            ' This aborts Deserialize; the callers above catch it, store the message in serr and
            ' report failure.
            Throw New System.Runtime.Serialization.SerializationException("Type not expected in this file: " & typeName)
        End Function
    End Class
End Class
End Namespace
