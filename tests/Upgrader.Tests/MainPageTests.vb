Imports System.IO
Imports System.Reflection
Imports SULogic

''' <summary>
''' The Main page's jobs, through the program's own forms.
''' </summary>
Public Class MainPageTests
    Inherits SettingsTest

    <Fact>
    Public Sub Start_ShowsVersion_CtrlSShowsDebugPage_AndItsEventClosesIt()
        Dim f As New Upgrader.frmMain
        Dim closed As Boolean
        ' The flag is set from FormClosed, so the loop below can tell when the window closes
        ' without any reference to its disposal.
        AddHandler f.FormClosed, Sub() closed = True
        f.Show()
        ' Pumping once lets the window's load and show handlers run before the caption is read.
        Application.DoEvents()
        Assert.StartsWith("Version ", f.barVersion.Caption)
        Assert.False(f.rpdebug.Visible)
        ' The protected OnKeyDown is called through reflection, as if Ctrl+S were pressed,
        ' whichever control has focus.
        GetType(Form).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {New KeyEventArgs(Keys.Control Or Keys.S)})
        Assert.True(f.rpdebug.Visible)
        Assert.Equal(DevExpress.XtraBars.Ribbon.ShowPageHeadersMode.Show, f.RibbonControl1.ShowPageHeadersMode)
        ' Test Event on an application named as the Upgrader closes this window.
        Threading.Thread.Sleep(300)
        ' The answerer lives only for this call and answers any dialog the event raises.
        Using answer As New DialogAnswerer
            Events.SetEventWaitHandleMsgbox("Upgrader")
        End Using
        Dim t = Now
        ' The window closes through its message loop, so messages are pumped for up to 5 s.
        While Not closed AndAlso (Now - t).TotalSeconds < 5
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Assert.True(closed)
    End Sub

    <Fact>
    Public Sub SettingsPath_SaveWritesRegistry()
        Dim other = Path.Combine(Dir, "other")
        Using f As New Upgrader.frmSettingsFilepath
            f.Show()
            ' The form edits the bound Reg object. The registry keeps Dir until Save, which the
            ' next two lines check.
            Dim reg = CType(f.RegBindingSource.DataSource, UpgraderApp.Reg)
            Assert.Equal(Dir, reg.UpgraderSettingsPath)
            reg.UpgraderSettingsPath = other
            Assert.Equal(Dir, DirectoryPathInfo.UpgraderSettingsPath)
            f.barSave.PerformClick()
        End Using
        Assert.Equal(other, DirectoryPathInfo.UpgraderSettingsPath)
    End Sub

    <Fact>
    Public Sub ApplicationDirectories_AddEditSaveReload()
        Dim appdir = Path.Combine(Dir, "App")
        Directory.CreateDirectory(appdir)
        File.WriteAllText(Path.Combine(appdir, "App.exe"), "x")
        Using f As New Upgrader.frmApplicationDirectories
            f.Show()
            ' The private _di is read through reflection. Changes made to it are what the form's
            ' Save writes.
            Dim di = CType(Field(f, "_di"), DirectoryPathInfo)
            Dim df As New DirectoryPathInfo.DirectoryFiles
            df.SetFilwithversion(Path.Combine(appdir, "App.exe"))
            di.DirectoryList.Add(df)
            Using fe As New Upgrader.frmExtensions(df)
                fe.Show()
                fe.barAddfile.PerformClick()
                ' Add file adds one empty row, and its text is then set on the bound list.
                CType(fe.StringWrapperBindingSource.DataSource, List(Of CR.StringWrapper))(0).StrValue = ".dll"
                fe.barSave.PerformClick()
            End Using
            Using fs As New Upgrader.frmExcludeFileStartnames(df)
                fs.Show()
                fs.barAddfile.PerformClick()
                CType(fs.StringWrapperBindingSource.DataSource, List(Of CR.StringWrapper))(0).StrValue = "log"
                ' A value still in the cell's editor when Save is clicked is saved too.
                fs.barAddfile.PerformClick()
                ' The new row's text is left in the cell editor without being committed. The
                ' result {"log", "tmp"} shows that Save commits it.
                Dim g = fs.MyGridControl1.Controls.OfType(Of DataGridView)().Single()
                g.CurrentCell = g.Rows(1).Cells(0)
                g.BeginEdit(True)
                g.EditingControl.Text = "tmp"
                g.NotifyCurrentCellDirty(True)
                fs.barSave.PerformClick()
            End Using
            ' With four entries, the expected {c.cfg, d.cfg} means each delete removed the first
            ' one left: a, then b.
            df.AllExcludeFilesList = New List(Of String) From {"a.cfg", "b.cfg", "c.cfg", "d.cfg"}
            Using fx As New Upgrader.frmExludedfiles(df)
                fx.Show()
                ' The second delete starts from what the first left.
                fx.BarDeleteSelected.PerformClick()
                fx.BarDeleteSelected.PerformClick()
                fx.barSave.PerformClick()
            End Using
            f.barSave.PerformClick()
        End Using
        ' Reading back from the settings folder proves that the edits reached disk and not just
        ' the form's object.
        Dim back = DirectoryPathInfo.Deserialise(False, False).DirectoryList.Single()
        Assert.Equal("App", back.ApplicationName)
        Assert.Equal(appdir, back.FileDirectory)
        Assert.Equal({".dll"}, back.Extensions)
        Assert.Equal({"log", "tmp"}, back.ExclusionList)
        Assert.Equal({"c.cfg", "d.cfg"}, back.AllExcludeFilesList)
    End Sub

    <Fact>
    Public Sub UpgraderDirectory_CopyRevertCompareSave()
        Dim src = Path.Combine(Dir, "src"), dst = Path.Combine(Dir, "dst")
        ' The old copy of a.txt in PreviousFolderName is what Revert puts back over the source's
        ' a.txt.
        Directory.CreateDirectory(Path.Combine(src, DirectoryPathInfo.DirectoryFiles.PreviousFolderName))
        Directory.CreateDirectory(dst)
        File.WriteAllText(Path.Combine(src, "a.txt"), "new")
        File.WriteAllText(Path.Combine(src, DirectoryPathInfo.DirectoryFiles.PreviousFolderName, "a.txt"), "old")
        Using f As New Upgrader.frmUpgraderDirectories
            f.Show()
            Dim di = CType(Field(f, "_di"), DirectoryPathInfo)
            di.Upgrader.FileDirectory = src
            di.Upgrader.TestDirectoryPath = dst
            f.barcopytotest.PerformClick()
            Assert.Equal("new", File.ReadAllText(Path.Combine(dst, "a.txt")))
            Using answer As New DialogAnswerer
                f.BarRevert.PerformClick()
            End Using
            Assert.Equal("old", File.ReadAllText(Path.Combine(src, "a.txt")))
            ' Check Files opens frmCompare modally; the comparison is made inside it.
            Dim result As String = Nothing
            ' Check Files does not return until frmCompare closes. The timer therefore runs on the
            ' UI thread inside that modal loop, fills in both names, reads the result and closes
            ' the form, and it stops itself so it acts only once.
            Dim tm As New Timer With {.Interval = 200}
            AddHandler tm.Tick, Sub()
                                    Dim c = Application.OpenForms.OfType(Of Upgrader.frmCompare).FirstOrDefault()
                                    If c Is Nothing Then Return
                                    tm.Stop()
                                    Dim fd = CType(c.BteAndFileFunctions_FilediffsBindingSource.DataSource, BteAndFileFunctions.Filediffs)
                                    fd.FileName1 = Path.Combine(src, "a.txt")
                                    fd.FileName2 = Path.Combine(dst, "a.txt")
                                    c.bargetResult.PerformClick()
                                    result = CStr(c.ErrorCompareTextEdit.EditValue) & "|" & CStr(c.checkbyts1TextEdit.EditValue)
                                    c.barexit.PerformClick()
                                End Sub
            tm.Start()
            f.barcheck.PerformClick()
            tm.Dispose()
            ' After Revert the source holds "old" and the test folder "new", so they differ at
            ' byte 0. checkbyts1 shows the first file's bytes from there as hyphenated hex.
            Assert.Equal("files differ at byte 0|6F-6C-64", result)
            f.barSave.PerformClick()
        End Using
        Assert.Equal(dst, DirectoryPathInfo.Deserialise().Upgrader.TestDirectoryPath)
    End Sub

    <Fact>
    Public Sub UpstreamAndDownstream_SaveReload()
        Using f As New Upgrader.frmServerSettings
            f.Show()
            ' Each form edits its bound settings object and saves it. Deserialise then reads the
            ' value back from the settings folder.
            CType(f.ServerUploadsettingsBindingSource.DataSource, ServerUploadSettings).Port = 12345
            f.barSave.PerformClick()
        End Using
        Using f As New Upgrader.frmClientSettings
            f.Show()
            CType(f.ClientUploadsettingsBindingSource.DataSource, ClientUploadsettings).RegistrationPort = 12346
            f.barSave.PerformClick()
        End Using
        Assert.Equal(12345, ServerUploadSettings.Deserialise().Port)
        Assert.Equal(12346, ClientUploadsettings.Deserialise().RegistrationPort)
    End Sub

    <Fact>
    Public Sub LogFile_ListsTodaysLog_AndDeletesOnConfirm()
        ' Today's log gets a known line; the form shows the log file's path as its Text.
        Logging.UpgradeLogger.Inst.LogAlways("log file test line")
        Using f As New Upgrader.frmLogFile, answer As New DialogAnswerer
            f.Show()
            Assert.True(File.Exists(f.Text))
            Assert.Contains(f.listBox1.Items.Cast(Of Object), Function(o) o.ToString.Contains("log file test line"))
            ' The delete asks for confirmation, which the answerer gives, so the file is gone
            ' afterwards.
            f.barDelete.PerformClick()
            Assert.False(File.Exists(f.Text))
        End Using
    End Sub

    <Fact>
    Public Sub Service_ShowsStatus_AndOpensLog()
        Using f As New Upgrader.frmService, answer As New DialogAnswerer
            f.Show()
            Application.DoEvents()
            Dim status = f.ServiceControl1.Controls.Find("barStatus", True).Single().Text
            Assert.Contains("Prirobex Upgrader Service", status)
            f.OpenLoggingForm("some.log", Logging.UpgradeLogger.Inst)
            ' Captions holds the captions of the dialogs the answerer handled, and one of them
            ' names the log.
            Assert.Contains("some.log", answer.Captions)
        End Using
    End Sub

    ''' <summary>The notepad.exe/explorer.exe processes started since the last call ("exe argument line"), each then ended.</summary>
    Private Shared Function StartedStandIns() As List(Of String)
        Dim found As New List(Of String)
        ' Process folders under /proc have all-digit names. cmdline holds the arguments separated
        ' by NUL characters, and a read fails if the process has already ended, so that folder is
        ' skipped.
        For Each d In Directory.GetDirectories("/proc").Where(Function(x) Path.GetFileName(x).All(AddressOf Char.IsDigit))
            Dim args As String()
            Try
                args = File.ReadAllText(Path.Combine(d, "cmdline")).TrimEnd(ChrW(0)).Split(ChrW(0))
            Catch ex As Exception
                Continue For
            End Try
            Dim i = Array.FindIndex(args, Function(a) a = "notepad.exe" OrElse a = "explorer.exe")
            If i < 0 Then Continue For
            found.Add(args(i) & " " & String.Join(" ", args.Skip(i + 1)))
            ' Each match is killed, so the next call reports only processes started after this
            ' one. The sort makes the order in which they started irrelevant.
            Process.GetProcessById(CInt(Path.GetFileName(d))).Kill()
        Next
        Return found.OrderBy(Function(s) s).ToList
    End Function

    <Fact>
    Public Sub OpenInNotepadAndExplore_StartTheStandInsForTheFormsFileOrFolder_AndTheProgramGoesOn()
        Dim old = Environment.CurrentDirectory
        Dim app = Path.Combine(Dir, "App Two")
        ' Started as the README says: in the program's folder, beside the notepad.exe and explorer.exe stand-ins.
        Environment.CurrentDirectory = Path.GetDirectoryName(New Uri(GetType(Upgrader.frmMain).Assembly.CodeBase).LocalPath)
        Try
            StartedStandIns()
            Using f As New Upgrader.frmSettingsFilepath
                f.Show()
                f.barOpenNote.PerformClick()
                f.BarExplore.PerformClick()
            End Using
            Using f As New Upgrader.frmClientSettings
                f.Show()
                f.BarOpenNote.PerformClick()
            End Using
            Using f As New Upgrader.frmServerSettings
                f.Show()
                f.BarOpenInNotePad.PerformClick()
            End Using
            Using f As New Upgrader.frmUpgraderDirectories
                f.Show()
                ' The folder "App Two" contains a space and is never created, so only the argument
                ' line is tested.
                CType(Field(f, "_di"), DirectoryPathInfo).Upgrader.FileDirectory = app
                f.BarExploreDirectory.PerformClick()
            End Using
            Using f As New Upgrader.frmApplicationDirectories
                f.Show()
                CType(Field(f, "_di"), DirectoryPathInfo).DirectoryList.Add(New DirectoryPathInfo.DirectoryFiles With {.FileDirectory = app})
                f.gvDirectoryFiles.RefreshData()
                f.gvDirectoryFiles.FocusedRowHandle = 0
                f.BarOpendir.PerformClick()
            End Using
            Dim x = "explorer.exe /n, /e, ", n = "notepad.exe " & Dir & Path.DirectorySeparatorChar
            ' Dir comes from the settings-path form. app appears once for the Upgrader form and
            ' once for the application form. The three XML files come from the notepad buttons,
            ' though the sort hides which form opened which.
            Assert.Equal({x & Dir, x & app, x & app, n & "UpgraderClientSettings.xml", n & "UpgraderDirectorySettings.xml", n & "UpgraderServerSettings.xml"}, StartedStandIns())
        Finally
            Environment.CurrentDirectory = old
        End Try
    End Sub

    <Fact>
    Public Sub SettingsPath_SetPathShowsTheChosenFolder()
        Dim other = Path.Combine(Dir, "other")
        Directory.CreateDirectory(other)
        Using f As New Upgrader.frmSettingsFilepath
            f.Show()
            Assert.Equal(Dir, f.UpgraderSettingsPathLabel2.Text)
            ' The folder dialog opens at the saved folder, and is answered OK.
            Dim reg As New UpgraderApp.Reg With {.UpgraderSettingsPath = other}
            Using answer As New DialogAnswerer
                f.barsetPath.PerformClick()
            End Using
            Assert.Equal(other, f.UpgraderSettingsPathLabel2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Compare_FileThatStartsTheOther_SaysWhereTheyDiffer()
        Dim a = Path.Combine(Dir, "a.txt"), b = Path.Combine(Dir, "b.txt")
        File.WriteAllText(a, "abc")
        File.WriteAllText(b, "abcdef")
        Using c As New Upgrader.frmCompare(New DirectoryPathInfo.DirectoryFiles)
            c.Show()
            Dim fd = CType(c.BteAndFileFunctions_FilediffsBindingSource.DataSource, BteAndFileFunctions.Filediffs)
            fd.FileName1 = a
            fd.FileName2 = b
            c.bargetResult.PerformClick()
            ' a's three bytes equal b's first three, so they differ at byte 3. a has no bytes
            ' there, which leaves the first field empty, while the second shows b's remaining
            ' bytes.
            Assert.Equal("files differ at byte 3||64-65-66", CStr(c.ErrorCompareTextEdit.EditValue) & "|" & CStr(c.checkbyts1TextEdit.EditValue) & "|" & CStr(c.checkbyts2TextEdit.EditValue))
        End Using
    End Sub

    <Fact>
    Public Sub ApplicationDirectories_RightClickDeleteOtherFilePath_DeletesTheFocusedOne()
        Using f As New Upgrader.frmApplicationDirectories
            f.Show()
            Dim paths = CType(Field(f, "_di"), DirectoryPathInfo).OtherfilePaths
            paths.Add(New DirectoryPathInfo.ApplicationandPath With {.Path = "one.cfg"})
            paths.Add(New DirectoryPathInfo.ApplicationandPath With {.Path = "two.cfg"})
            ' RefreshData makes the grid show the rows added to the list. Focusing row 1 picks
            ' "two.cfg", so only that entry may go.
            f.GridView2.RefreshData()
            f.GridView2.FocusedRowHandle = 1
            f.BarDeleteotherfiles.PerformClick()
            Assert.Equal({"one.cfg"}, paths.Select(Function(p) p.Path))
        End Using
    End Sub

    <Fact>
    Public Sub ApplicationDirectories_RowHeaderClick_FocusesThatApplication_AndADeleteKeepsTheMarkerOnTheFocusedRow()
        Using f As New Upgrader.frmApplicationDirectories
            f.Show()
            Dim apps = CType(Field(f, "_di"), DirectoryPathInfo).DirectoryList
            For Each n In {"AppA", "AppB", "AppC"}
                apps.Add(New DirectoryPathInfo.DirectoryFiles With {.ApplicationName = n})
            Next
            f.gvDirectoryFiles.RefreshData()
            Dim g = DirectCast(f.GridControl1.Controls(0), DataGridView)
            ' This aims at the middle of the second row's header: x = 5, and y is 5 below that
            ' row's top.
            Dim y = g.GetRowDisplayRectangle(1, False).Y + 5
            For Each m In {"OnMouseDown", "OnMouseUp"}
                ' Calling the protected OnMouseDown and OnMouseUp stands in for a real click on
                ' the row header.
                GetType(Control).GetMethod(m, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New MouseEventArgs(MouseButtons.Left, 1, 5, y, 0)})
            Next
            Assert.Equal({1, 1}, {f.gvDirectoryFiles.FocusedRowHandle, g.CurrentCell.RowIndex})
            f.bardeleteApp.PerformClick()
            Assert.Equal({"AppA", "AppC"}, apps.Select(Function(a) a.ApplicationName))
            ' After AppB is removed, AppC moves up into index 1. The focus, the current cell and
            ' the single selected row all stay on index 1.
            Assert.Equal({1, 1}, {f.gvDirectoryFiles.FocusedRowHandle, g.CurrentCell.RowIndex})
            Assert.Equal({1}, g.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) r.Index))
        End Using
    End Sub
End Class
