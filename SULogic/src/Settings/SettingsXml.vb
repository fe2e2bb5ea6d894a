Imports System.IO

''' <summary>
''' Reads and writes a settings class as XML under its file name in DirectoryPathInfo.UpgraderSettingsPath.
''' </summary>
Friend Module SettingsXml

    ''' <summary>
    ''' The saved settings, or the defaults when none are saved (or the file can't be read).
    ''' </summary>
    Public Function Load(Of T As {Class, New})(fileName As String) As T
        Dim serr As String = ""
        Dim settings = CR.General.XMLSerialiseHelper.DeSerailize(Of T)(Path.Combine(DirectoryPathInfo.UpgraderSettingsPath, fileName), serr)
        Return If(settings, New T)
    End Function

    ''' <summary>
    ''' Returns "" or the reason the file was not written.
    ''' </summary>
    Public Function Save(Of T)(fileName As String, settings As T) As String
        Dim serr As String = ""
        Try
            Directory.CreateDirectory(DirectoryPathInfo.UpgraderSettingsPath)
            CR.General.XMLSerialiseHelper.SerailizetoFile(Path.Combine(DirectoryPathInfo.UpgraderSettingsPath, fileName), settings, serr)
        Catch ex As Exception
            serr = ex.Message
        End Try
        Return serr
    End Function
End Module
