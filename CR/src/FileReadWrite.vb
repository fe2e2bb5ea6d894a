' Reads a fixed-path text file one line at a time without keeping the lines, and writes the name
' of each top-level directory of D:\ to a text file in the current working directory; the other
' three methods are empty.
Imports System

Imports System.IO
Friend Class FileReadWrite
    Sub LineByLineRead()

        Dim myFilePath As String = "whatever"

        Dim myFileStream As New StreamReader(myFilePath)

        While Not myFileStream.EndOfStream

            Dim inputLine As String = myFileStream.ReadLine()

        End While 'myFileStream.EndOfStream

        myFileStream.Close()

    End Sub


    Sub writeLines()
        Dim cDriveInfo As New DirectoryInfo("D:\")

        Dim cDriveDirectories As DirectoryInfo() = cDriveInfo.GetDirectories()

        ' Using closes and flushes the writer even if a write throws.
        Using txtFileStream As New StreamWriter("CDriveDirs.txt")

            For Each dirInfo As DirectoryInfo In cDriveDirectories

                txtFileStream.WriteLine(dirInfo.Name)

            Next

        End Using 'txtFileStream

    End Sub

    Sub OpenFile()

    End Sub


    Sub OpenFolder()
    End Sub

    Sub binary()

    End Sub


End Class
