Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The applications the upgrade system manages (DirectoryList), other single files it looks after
''' (OtherfilePaths) and the Upgrader's own entry (Upgrader), kept as UpgraderDirectorySettings.xml
''' in UpgraderSettingsPath. Deserialise also keeps what it loaded in Current for the rest of
''' SULogic (file server and clients).
''' </summary>
Public Class DirectoryPathInfo

    Public Const FileName As String = "UpgraderDirectorySettings.xml"

    Public Property Upgrader As DirectoryFiles
    Public Property DirectoryList As New List(Of DirectoryFiles)
    Public Property OtherfilePaths As New List(Of ApplicationandPath)

    ''' <summary>
    ''' The last instance Deserialise loaded or created; Nothing until then.
    ''' </summary>
    Public Shared Property Current As DirectoryPathInfo

    ''' <summary>
    ''' The folder of the three settings files: the registry value UpgraderApp.Reg holds, or the
    ''' program's folder while none is saved.
    ''' </summary>
    Public Shared ReadOnly Property UpgraderSettingsPath As String
        Get
            Dim spath = New UpgraderApp.Reg().UpgraderSettingsPath
            If spath = "" Then spath = My.Application.Info.DirectoryPath
            Return spath
        End Get
    End Property

    Public Shared ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(UpgraderSettingsPath, FileName)
        End Get
    End Property

    ''' <summary>
    ''' Loads the settings file. When it can't be read, bcreatenew gives a new set holding only the
    ''' Upgrader's entry (else Nothing), and bshowerror shows why it could not be read.
    ''' </summary>
    Public Shared Function Deserialise(Optional ByVal bcreatenew As Boolean = False, Optional ByVal bshowerror As Boolean = False) As DirectoryPathInfo
        Dim serr As String = ""
        Dim dpi = CR.General.XMLSerialiseHelper.DeSerailize(Of DirectoryPathInfo)(SettingsFile, serr)
        If dpi Is Nothing Then
            If bshowerror AndAlso File.Exists(SettingsFile) Then MsgBox(SettingsFile & " " & serr)
            If Not bcreatenew Then Return Nothing
            dpi = New DirectoryPathInfo
        End If
        If dpi.Upgrader Is Nothing Then
            dpi.Upgrader = New DirectoryFiles
            Dim entry = Reflection.Assembly.GetEntryAssembly()
            If entry IsNot Nothing Then dpi.Upgrader.SetFilwithversion(entry.Location)
        End If
        Current = dpi
        Return dpi
    End Function

    ''' <summary>
    ''' serr is "" on success, else the reason the file was not written.
    ''' </summary>
    Public Sub Serialise(ByRef serr As String)
        serr = SettingsXml.Save(FileName, Me)
        If serr = "" Then Current = Me
    End Sub

    ''' <summary>
    ''' The managed application of that name (case ignored), else Nothing.
    ''' </summary>
    Public Function GetApplication(ByVal appname As String) As DirectoryFiles
        If Upgrader IsNot Nothing AndAlso String.Equals(Upgrader.ApplicationName, appname, StringComparison.OrdinalIgnoreCase) Then Return Upgrader
        Return DirectoryList.Find(Function(d) String.Equals(d.ApplicationName, appname, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Where an application lives and what of it is sent: its folder, the file whose version is
    ''' the application's version, the extensions sent, and the start names of files not sent on
    ''' the first upload.
    ''' </summary>
    Public Class DirectoryBase
        Public Property FileDirectory As String = ""
        Public Property FileWithVersionName As String = ""
        Public Property TestDirectoryPath As String = ""
        Public Property ServiceToRestartName As String = ""
        Public Property ExclusionList As New List(Of String)
        Public Property Extensions As New List(Of String)

        ''' <summary>
        ''' Takes a full path: its folder becomes FileDirectory and its name FileWithVersionName.
        ''' </summary>
        Public Overridable Sub SetFilwithversion(ByVal sfilepath As String)
            FileDirectory = Path.GetDirectoryName(sfilepath)
            FileWithVersionName = Path.GetFileName(sfilepath)
        End Sub

        <XmlIgnore>
        Public ReadOnly Property ExclusionFiles As String
            Get
                Return String.Join(";", ExclusionList)
            End Get
        End Property

        <XmlIgnore>
        Public ReadOnly Property ExtensionsString As String
            Get
                Return String.Join(";", Extensions)
            End Get
        End Property

        ''' <summary>
        ''' The file version of FileWithVersionName in FileDirectory; "" when there is no such file.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property VersionString As String
            Get
                Dim sfile = Path.Combine(FileDirectory, FileWithVersionName)
                If FileWithVersionName = "" OrElse Not File.Exists(sfile) Then Return ""
                Return FileVersionInfo.GetVersionInfo(sfile).FileVersion
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One managed application. The files an upgrade replaced are kept in PreviousVersionDirectory,
    ''' from where RevertToPrevious puts them back.
    ''' </summary>
    Public Class DirectoryFiles
        Inherits DirectoryBase

        Public Const PreviousFolderName As String = "PreviousVersion"

        Public Property ApplicationName As String = ""
        Public Property AllExcludeFilesList As New List(Of String)
        Public Property ServiceRunsasUpgradeClient As Boolean
        Public Property ApplicationToShutDown As String = ""

        ''' <summary>
        ''' Also names the application after the file, when it has no name yet.
        ''' </summary>
        Public Overrides Sub SetFilwithversion(ByVal sfilepath As String)
            MyBase.SetFilwithversion(sfilepath)
            If ApplicationName = "" Then ApplicationName = Path.GetFileNameWithoutExtension(sfilepath)
        End Sub

        Public Function CloneExluedFilesList() As List(Of String)
            Return New List(Of String)(AllExcludeFilesList)
        End Function

        <XmlIgnore>
        Public ReadOnly Property PreviousVersionDirectory As String
            Get
                Return Path.Combine(FileDirectory, PreviousFolderName)
            End Get
        End Property

        ''' <summary>
        ''' Copies the kept previous files back over the application's files; serr says why not.
        ''' </summary>
        Public Sub RevertToPrevious(ByRef serr As String)
            serr = ""
            Try
                Dim prev As New DirectoryInfo(PreviousVersionDirectory)
                If Not prev.Exists OrElse prev.GetFiles().Length = 0 Then
                    serr = "No previous version kept in " & prev.FullName
                    Exit Sub
                End If
                For Each fi In prev.GetFiles()
                    fi.CopyTo(Path.Combine(FileDirectory, fi.Name), True)
                Next
            Catch ex As Exception
                serr = ex.Message
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' A single file kept up to date for an application.
    ''' </summary>
    Public Class ApplicationandPath
        Public Property Application As String = ""
        Public Property Path As String = ""
    End Class
End Class
