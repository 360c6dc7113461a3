''' <summary>
''' The settings screen as the main window opens it: listing, backup, restore, delete and back.
''' </summary>
Public Class SettingsTests
    Inherits ProgramInThisProcess

    ''' <summary>
    ''' This text is listed in place of any backup names when no backup folders exist.
    ''' </summary>
    Private Const Placeholder As String = "No TC2000v7/TeleChart Settings Folder(s) Found"

    Private Function funcOpenSettings() As TC_Remover.formSettings
        ' The main window is shown first so that the settings button's handler runs as it would
        ' for a user.
        Forms.formMain.Show()
        Forms.formMain.buttonSettings.PerformClick()
        ' The button is expected to show this default instance; the tests then check that it is
        ' Visible.
        Return Forms.formSettings
    End Function

    Private Shared Function funcListed(ByVal settings As TC_Remover.formSettings) As String()
        ' Sorting makes the comparison independent of the list box's order.
        Return settings.listboxSettings.Items.Cast(Of Object).Select(Function(item) item.ToString()).OrderBy(Function(s) s).ToArray()
    End Function

    'A backup as subTCBackup leaves it, with "<folder> backed up" in each a.txt
    Private Function funcMakeBackup(ByVal name As String, ByVal withFKeys As Boolean, _
                                    ByVal ParamArray skipFolders() As String) As String
        ' Each listed skip folder is left out. For example, skipping "CustTemplates" makes seven
        ' of the eight data folders.
        Dim backup As String = Path.Combine(SettingsFolder, name)
        Directory.CreateDirectory(backup)
        For Each folder As String In DataFolders.Except(skipFolders)
            Directory.CreateDirectory(Path.Combine(backup, folder))
            File.WriteAllText(Path.Combine(backup, folder, "a.txt"), folder & " backed up")
        Next
        File.WriteAllText(Path.Combine(backup, "flags.cus"), "flags backed up")
        If withFKeys Then
            ' One line per key, as the name, a tab, then the value.
            File.WriteAllText(Path.Combine(backup, "FKeyRegSettings.txt"), _
                              "F2" & vbTab & "AAPL" & vbCrLf & "F5" & vbTab & "ORCL" & vbCrLf)
        End If
        Return backup
    End Function

    Private Function funcFKeys() As String()
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyTeleChart & "\Settings/FKey")
            ' Returns sorted "name=value" strings, such as F2=AAPL and F5=ORCL. It throws if the
            ' key is missing, because OpenSubKey then returns Nothing.
            Return key.GetValueNames().OrderBy(Function(n) n).Select(Function(n) n & "=" & key.GetValue(n).ToString()).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub OpenSettings_ListsBackupsByNameInPlaceOfTheMainWindow()
        funcMakeBackup("01-02-2026_0900", True)
        funcMakeBackup("01-03-2026_0900", True)

        Dim settings As TC_Remover.formSettings = funcOpenSettings()

        Assert.True(settings.Visible)
        ' The main window must no longer be among the open forms while settings are shown.
        Assert.Empty(Application.OpenForms.OfType(Of TC_Remover.formMain))
        Assert.Equal({"01-02-2026_0900", "01-03-2026_0900"}, funcListed(settings))
        Assert.True(settings.buttonRestore.Enabled)
        Assert.True(settings.buttonDeleteSelected.Enabled)
    End Sub

    <Fact>
    Public Sub OpenSettings_WithoutBackups_ShowsPlaceholderAndDisablesRestoreAndDelete()
        Dim settings As TC_Remover.formSettings = funcOpenSettings()

        Assert.Equal({Placeholder}, funcListed(settings))
        Assert.False(settings.buttonRestore.Enabled)
        Assert.False(settings.buttonDeleteSelected.Enabled)
    End Sub

    <Fact>
    Public Sub Backup_CopiesDataFoldersFlagsAndFunctionKeysAndListsTheBackup()
        Dim settings As TC_Remover.formSettings = funcOpenSettings()
        ' The first message box gets OK, and its caption is recorded for the check below.
        Using answers As New MessageBoxAnswers("OK")
            settings.buttonBackup.PerformClick()
            Assert.Equal({"Backup Operation Successful"}, answers.Captions)
        End Using

        Dim backup As String = Directory.GetDirectories(SettingsFolder).Single()
        ' A new backup is named MM-dd-yyyy_HHmm, such as 01-02-2026_0905.
        Assert.Matches("^\d\d-\d\d-\d{4}_\d{4}$", Path.GetFileName(backup))
        For Each folder As String In DataFolders
            ' The text "installed" shows that each file came from the install.
            Assert.Equal(folder & " installed", File.ReadAllText(Path.Combine(backup, folder, "a.txt")))
        Next
        Assert.Equal("flags installed", File.ReadAllText(Path.Combine(backup, "flags.cus")))
        ' Lines are sorted because the order of the key's values is not fixed. The values F2 and
        ' F3 come from the base constructor.
        Assert.Equal({"F2" & vbTab & "IBM", "F3" & vbTab & "MSFT"}, _
                     File.ReadAllLines(Path.Combine(backup, "FKeyRegSettings.txt")).OrderBy(Function(l) l))
        Assert.Equal({Path.GetFileName(backup)}, funcListed(settings))
        Assert.True(settings.Visible)
        Assert.Contains("Info: Backup Steps Complete", LogText)
    End Sub

    <Fact>
    Public Sub Backup_WithoutFunctionKeyKey_WritesNoFKeyFile()
        ' Without the function-key key, a backup must skip the FKey file rather than fail.
        Registry.CurrentUser.DeleteSubKeyTree(KeyTeleChart & "\Settings/FKey")
        Dim settings As TC_Remover.formSettings = funcOpenSettings()
        Using answers As New MessageBoxAnswers("OK")
            settings.buttonBackup.PerformClick()
        End Using

        Dim backup As String = Directory.GetDirectories(SettingsFolder).Single()
        Assert.True(File.Exists(Path.Combine(backup, "flags.cus")))
        Assert.False(File.Exists(Path.Combine(backup, "FKeyRegSettings.txt")))
    End Sub

    <Fact>
    Public Sub Backup_WhenTheBackupFolderCannotBeMade_LogsItAndShowsTheSettingsAgain()
        Dim settings As TC_Remover.formSettings = funcOpenSettings()
        'Files in the way of this minute's and the next minute's backup folder
        For minutes As Integer = 0 To 1
            ' Files named like this minute's and the next minute's backup folder make the folder
            ' creation fail even if the click falls in the next minute. For example, at 09:05 the
            ' names are 01-02-2026_0905 and 01-02-2026_0906.
            File.WriteAllText(Path.Combine(SettingsFolder, String.Format("{0:MM-dd-yyyy_HHmm}", DateTime.Now.AddMinutes(minutes))), "")
        Next
        Using answers As New MessageBoxAnswers("OK")
            settings.buttonBackup.PerformClick()
        End Using

        Assert.True(settings.Visible)
        ' The failure must reach the log, which names the FKey file.
        Assert.Contains("FKeyRegSettings.txt", LogText)
    End Sub

    <Fact>
    Public Sub Restore_ReplacesDataFoldersFlagsAndFunctionKeysFromTheSelectedBackup()
        funcMakeBackup("01-02-2026_0900", True)
        ' A second, empty backup that is not selected checks that restore uses the selection.
        Directory.CreateDirectory(Path.Combine(SettingsFolder, "01-03-2026_0900"))
        ' A file added after the backup must be gone, and a deleted one must come back, so each
        ' folder is replaced rather than merged.
        File.WriteAllText(Path.Combine(UserFolder, "Data", "Layouts", "added.txt"), "added")
        File.Delete(Path.Combine(UserFolder, "Data", "Scans", "a.txt"))

        Dim settings As TC_Remover.formSettings = funcOpenSettings()
        settings.listboxSettings.SelectedItem = "01-02-2026_0900"
        Using answers As New MessageBoxAnswers("Yes", "OK")
            settings.buttonRestore.PerformClick()
            Assert.Equal({"Confirm Restore of Settings", "Restore Complete"}, answers.Captions)
        End Using

        For Each folder As String In DataFolders
            Dim restored As String = Path.Combine(UserFolder, "Data", folder)
            Assert.Equal({"a.txt"}, Directory.GetFiles(restored).Select(Function(f) Path.GetFileName(f)))
            Assert.Equal(folder & " backed up", File.ReadAllText(Path.Combine(restored, "a.txt")))
        Next
        Assert.Equal("flags backed up", File.ReadAllText(Path.Combine(UserFolder, "flags.cus")))
        ' F3=MSFT must be gone, so the function keys are replaced, not merged.
        Assert.Equal({"F2=AAPL", "F5=ORCL"}, funcFKeys())
        Assert.True(settings.Visible)
    End Sub

    <Fact>
    Public Sub Restore_FromBackupLackingAFolderAndFKeyFile_RestoresTheRestAndCompletes()
        ' This backup has no CustTemplates folder and no FKey file.
        funcMakeBackup("01-02-2026_0900", False, "CustTemplates")

        Dim settings As TC_Remover.formSettings = funcOpenSettings()
        Using answers As New MessageBoxAnswers("Yes", "OK")
            settings.buttonRestore.PerformClick()
            Assert.Equal({"Confirm Restore of Settings", "Restore Complete"}, answers.Captions)
        End Using

        Assert.Equal("Layouts backed up", File.ReadAllText(Path.Combine(UserFolder, "Data", "Layouts", "a.txt")))
        Assert.Equal("flags backed up", File.ReadAllText(Path.Combine(UserFolder, "flags.cus")))
        ' With no FKey file, the existing function keys stay as they were.
        Assert.Equal({"F2=IBM", "F3=MSFT"}, funcFKeys())
    End Sub

    <Fact>
    Public Sub Restore_OverAFolderThatCannotBeDeleted_OverwritesItsFilesAndCompletes()
        funcMakeBackup("01-02-2026_0900", True)
        Dim locked As String = Path.Combine(UserFolder, "Data", "CustTemplates")
        'Its files can still be written, but none can be deleted
        funcRun("chattr", "+i """ & locked & """")
        ' The first field of lsattr's output holds the flags. This checks that the flag really
        ' took before the test relies on it.
        Assert.Contains("i", funcRun("lsattr", "-d """ & locked & """").Split(" "c)(0))
        Try
            Dim settings As TC_Remover.formSettings = funcOpenSettings()
            Using answers As New MessageBoxAnswers("Yes", "OK")
                settings.buttonRestore.PerformClick()
                Assert.Equal({"Confirm Restore of Settings", "Restore Complete"}, answers.Captions)
            End Using
        Finally
            ' Runs even if an assertion fails, so the flag never blocks the next test's rm -rf.
            funcRun("chattr", "-i """ & locked & """")
        End Try

        ' The file could not be deleted, so its text must have been overwritten in place.
        Assert.Equal("CustTemplates backed up", File.ReadAllText(Path.Combine(locked, "a.txt")))
        ' A folder after the locked one is still restored.
        Assert.Equal("Scans backed up", File.ReadAllText(Path.Combine(UserFolder, "Data", "Scans", "a.txt")))
    End Sub

    <Fact>
    Public Sub Delete_RemovesTheSelectedBackupAndRelists()
        Dim kept As String = funcMakeBackup("01-02-2026_0900", True)
        Dim deleted As String = funcMakeBackup("01-03-2026_0900", True)

        Dim settings As TC_Remover.formSettings = funcOpenSettings()
        settings.listboxSettings.SelectedItem = "01-03-2026_0900"
        Using answers As New MessageBoxAnswers("Yes")
            settings.buttonDeleteSelected.PerformClick()
            Assert.Equal({"Confirm Deletion"}, answers.Captions)
        End Using

        Assert.False(Directory.Exists(deleted))
        Assert.True(Directory.Exists(kept))
        Assert.Equal({"01-02-2026_0900"}, funcListed(settings))
    End Sub

    <Fact>
    Public Sub Delete_WithNothingSelected_OkDeletesAllBackups()
        funcMakeBackup("01-02-2026_0900", True)
        funcMakeBackup("01-03-2026_0900", True)

        Dim settings As TC_Remover.formSettings = funcOpenSettings()
        ' -1 clears the selection.
        settings.listboxSettings.SelectedIndex = -1
        ' The first box gets OK and the second gets No.
        Using answers As New MessageBoxAnswers("OK", "No")
            settings.buttonDeleteSelected.PerformClick()
        End Using

        ' Either the folder is gone or it has no backup folders left.
        Assert.False(Directory.Exists(SettingsFolder) AndAlso Directory.GetDirectories(SettingsFolder).Any())
        Assert.Equal({Placeholder}, funcListed(settings))
        Assert.False(settings.buttonRestore.Enabled)
    End Sub

    <Fact>
    Public Sub Back_ShowsTheMainWindowAndClosesSettings()
        Dim settings As TC_Remover.formSettings = funcOpenSettings()

        settings.buttonBack.PerformClick()

        ' Back must dispose the settings form, not just hide it.
        Assert.True(settings.IsDisposed)
        Assert.True(Forms.formMain.Visible)
    End Sub

End Class
