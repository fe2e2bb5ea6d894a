Imports System.IO
Namespace FilesandDir
Public Class DirectoryCreator

        ''' <summary>
        ''' Expects a file path, not a directory. Only its parent folder is created, and a bare file
        ''' name or a root path yields an empty or Nothing directory, so nothing is done.
        ''' </summary>
        Public Shared Sub CreateDirectory(ByVal sfilePath As String)

            Dim sdirectory As String = Path.GetDirectoryName(sfilePath)
            If (sdirectory <> "") Then


                If Not Directory.Exists(sdirectory) Then
                    Directory.CreateDirectory(sdirectory)
                End If
            End If

        End Sub

End Class

End Namespace
