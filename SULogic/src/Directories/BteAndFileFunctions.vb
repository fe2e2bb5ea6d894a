Imports System.IO

''' <summary>
''' Byte-level helpers for files.
''' </summary>
Public Class BteAndFileFunctions

    ''' <summary>
    ''' Compares two files: their sizes, and from the first byte where they differ the next bytes
    ''' of each in hex. ErrorCompare is "ok", where they differ, or why they could not be read.
    ''' </summary>
    Public Class Filediffs
        Private _FileName1 As String = ""

        Public Property FileName1 As String
            Get
                Return _FileName1
            End Get
            Set(value As String)
                _FileName1 = value
                fi = If(value = "", Nothing, New FileInfo(value))
            End Set
        End Property

        Public Property FileName2 As String = ""
        Public Property fi As FileInfo
        Public Property ErrorCompare As String = ""
        Public Property FileSizeone As Long
        Public Property FileSizeTwo As Long
        Public Property checkbyts1 As String = ""
        Public Property checkbyts2 As String = ""

        Public Sub GetResults()
            checkbyts1 = ""
            checkbyts2 = ""
            Try
                Dim b1 = File.ReadAllBytes(FileName1)
                Dim b2 = File.ReadAllBytes(FileName2)
                FileSizeone = b1.Length
                FileSizeTwo = b2.Length
                Dim i = 0
                While i < b1.Length AndAlso i < b2.Length AndAlso b1(i) = b2(i)
                    i += 1
                End While
                If i = b1.Length AndAlso i = b2.Length Then
                    ErrorCompare = "ok"
                Else
                    ErrorCompare = "files differ at byte " & i
                    checkbyts1 = If(i < b1.Length, BitConverter.ToString(b1, i, Math.Min(8, b1.Length - i)), "")
                    checkbyts2 = If(i < b2.Length, BitConverter.ToString(b2, i, Math.Min(8, b2.Length - i)), "")
                End If
            Catch ex As Exception
                ErrorCompare = ex.Message
            End Try
        End Sub
    End Class
End Class
