' Extension helpers on FileInfo that build paths by joining a file's name or folder with another
' directory, and move or copy a file into a target directory after deleting any same-named file
' there. The path-building helpers only create objects and do not touch the disk.
Imports System.IO
Module FileInfoExtensions


    <System.Runtime.CompilerServices.Extension>
    Public Function GetAppendedirectory(fi As FileInfo, dir As String) As DirectoryInfo
        Return New DirectoryInfo(Path.Combine(fi.DirectoryName, dir))
    End Function


    <System.Runtime.CompilerServices.Extension>
    Public Sub MoveToDirOverwrite(fi As FileInfo, dir As DirectoryInfo)
        Dim newname As String
        newname = Path.Combine(dir.FullName, fi.Name)
        ' MoveTo fails when the destination exists, so any existing file is removed first.
        If File.Exists(newname) Then File.Delete(newname)
        fi.MoveTo(newname)
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Sub CopyToDirOverwrite(fi As FileInfo, dir As DirectoryInfo)
        Dim newname As String
        newname = Path.Combine(dir.FullName, fi.Name)
        If File.Exists(newname) Then File.Delete(newname)
        fi.CopyTo(newname, True)
    End Sub


    <System.Runtime.CompilerServices.Extension>
    Public Function Combine(fi As FileInfo, dir As DirectoryInfo) As FileInfo
        Return New FileInfo(Path.Combine(dir.FullName, fi.Name))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function Combine(fi As FileInfo, dir As String) As FileInfo
        Return New FileInfo(Path.Combine(dir, fi.Name))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function NameNoExtension(fi As FileInfo) As String
        Dim ext = fi.Extension
        ' Cuts the extension off the end, e.g. "data.tar.gz" has Extension ".gz" and yields
        ' "data.tar"; with no extension nothing is removed.
        Return fi.Name.Remove(fi.Name.Length - ext.Length, ext.Length)
    End Function

End Module
