' Base for loggers. Subclasses supply the directory, base file name, debug flag, dated file naming
' and the logging methods. On top of these, this class tracks the most recently registered form,
' loads log files line by line into a ListBox, and deletes old dated files. DeleteOldLogFiles
' recovers each file's date from the text after the first underscore using FileDatFormat, so
' GetChangingFileName and FileDatFormat have to agree.
Imports System.IO
Imports System.Windows.Forms

Namespace Logging
Public MustInherit Class ALogBase


    Public MustOverride ReadOnly Property Directorypath As String

    Public MustOverride ReadOnly Property GetfileNameNoex As String
    Public MustOverride ReadOnly Property ShouldLogDebug As Boolean

    Protected _lastform As IFormLogger

    Public MustOverride Function GetChangingFileName(dtnow As Date, Optional ext As String = "") As String
    ''' <summary>
    ''' Time of the last cleanup pass. DeleteOldLogFiles does nothing within 30 seconds of it.
    ''' </summary>
    Private _lastDelete As Date = DATENOTSET

    Public MustOverride Sub LogException(info As String, ex As Exception, ParamArray args As Object())
    Public MustOverride Sub LogAlways(ByVal msg As String)


    Public MustOverride Sub LogMessage(ByVal msg As String, ByVal onlyindebug As Boolean)

    Public MustOverride Sub Logindebug(ByVal msg As String)


    Protected Sub New()
        MyBase.New

    End Sub

    Public ReadOnly Property LastForm() As IFormLogger
        Get
            Return _lastform
        End Get

    End Property

    Public Overridable Sub InitFormLogger(ifrm As IFormLogger)

        _lastform = ifrm

    End Sub

    ''' <summary>
    ''' Opens the dialog in the log folder with today's file name preselected. Returns the loaded
    ''' path, or "" when the dialog is cancelled or the file is missing.
    ''' </summary>
    Public Function LoadFromFileDialog(ByVal ListBox1 As ListBox) As String

        Dim sFile = GetChangingFileName(Now)

        Dim OpenFileDialog1 As OpenFileDialog = New OpenFileDialog()

        OpenFileDialog1.InitialDirectory = Directorypath
        OpenFileDialog1.FileName = Path.GetFileName(sFile)

        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Return LoadFile(OpenFileDialog1.FileName, ListBox1)

        End If

        Return ""
    End Function

    Public Function LoadCurrentFiletoListBox(ByVal ListBox1 As ListBox) As String


        Dim sFile = GetChangingFileName(Now)
        Return LoadFile(sFile, ListBox1)

    End Function

    ''' <summary>
    ''' Clears the list, then adds one item per line. A missing file gives a single "File does not
    ''' exist" item and a "" return.
    ''' </summary>
    Public Shared Function LoadFile(sfile As String, LIstBox1 As ListBox) As String
        LIstBox1.Items.Clear()

        If IO.File.Exists(sfile) Then
            Dim sFileStream As New StreamReader(sfile)
            Do While sFileStream.EndOfStream = False
                Dim s = sFileStream.ReadLine()

                LIstBox1.Items.Add(s)

            Loop
            sFileStream.Close()

            Return sfile

        Else
            LIstBox1.Items.Add("File does not exist")

        End If

        Return ""


    End Function


    ''' <summary>
    ''' Returns the chosen path, or "" on cancel, without loading the file.
    ''' </summary>
    Public Function GetFilePathFromFileDialog() As String

        Dim sFile = GetChangingFileName(Now)

        Dim OpenFileDialog1 As OpenFileDialog = New OpenFileDialog()

        OpenFileDialog1.InitialDirectory = Directorypath

        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Return OpenFileDialog1.FileName

        End If

        Return ""
    End Function

    ''' <summary>
    ''' Runs at most once per 30 seconds per instance. Every file in the directory whose name
    ''' carries a parsable date is collected first and then deleted.
    ''' </summary>
    Public Sub DeleteOldLogFiles(Optional dayCount As Integer = 10)
        If _lastDelete.AddSeconds(30) <= Now Then

            _lastDelete = Now

            Dim dir As DirectoryInfo = New DirectoryInfo(Directorypath)
            Dim lst As New List(Of FileInfodate)

            If dir.Exists Then
                For Each fi In dir.GetFiles
                    Dim fd = New FileInfodate(fi, Me)
                    If fd.ShouldDelete(dayCount) Then
                        lst.Add(fd)
                    End If
                Next
                For Each fd As FileInfodate In lst
                    fd.Delete()
                Next

            End If


        End If
    End Sub

    Private Class FileInfodate
        Private _fi As FileInfo
        Private _parent As ALogBase

        Sub New(ByVal fi As FileInfo, parent As ALogBase)
            _fi = fi
            _parent = parent
        End Sub

        Friend Function ShouldDelete(ByVal daycount As Integer) As Boolean

            Dim dt = GetDate
            ' With daycount 10, a file dated day D parses to midnight of D and is deleted from
            ' midnight of day D+10 onward.
            If dt <> DATENOTSET AndAlso dt.AddDays(daycount) <= Now Then
                Return True

            Else
                Return False
            End If


        End Function


        ReadOnly Property GetDate() As Date
            Get
                Dim fstr = _parent.FileDatFormat

                ' App_yyyy-MM-dd.log splits into App and yyyy-MM-dd.log, and the part before the
                ' first dot is parsed. If the base name itself contains an underscore, index 1 no
                ' longer holds the date, so the file is kept.
                Dim nameArr = _fi.Name.Split("_")
                Dim dt As Date = DATENOTSET
                If nameArr.Count > 1 Then
                    Dim bitsDate = nameArr(1).Split(".")

                    ' A name without a date in this format keeps DATENOTSET, so it is never deleted.
                    If Not Date.TryParseExact(bitsDate(0), fstr, System.Globalization.CultureInfo.InvariantCulture, _
                       Globalization.DateTimeStyles.None, dt) Then dt = DATENOTSET


                End If

                Return dt

            End Get
        End Property


        ''' <summary>
        ''' Failures such as a locked file are ignored, and a later pass tries again.
        ''' </summary>
        Sub Delete()
            Try
                If _fi.Exists Then
                    _fi.Delete()

                End If

            Catch ex As Exception

            End Try


        End Sub


    End Class

    ''' <summary>
    ''' Default date format, matching the yyyy-MM-dd used in file names.
    ''' </summary>
    Public Overridable Function FileDatFormat() As String

        Return "yyyy-MM-dd"

    End Function

End Class
End Namespace
