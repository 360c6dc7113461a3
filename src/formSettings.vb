''' <summary>
''' Lets the user list, back up, restore and delete saved copies of TC2000v7/TeleChart personal
''' settings, each copy being a subfolder of formMain.ropDesktopSettingsFolder. subListSettings
''' fills the list box from those subfolders and enables or disables Restore and Delete. It runs on
''' load and again after each backup or confirmed delete, so the list matches the disk. Restore
''' replaces, section by section, data under formMain.ropPathTeleChartFolder\User with the chosen
''' backup's copy, then rebuilds the function-key registry key from a saved tab-separated file. This
''' form is hidden while formProgressBar shows progress, and errors are written through
''' formMain.subDebugLog rather than shown to the user.
''' </summary>
Public Class formSettings

    ''' <summary>
    ''' The list is filled before the form first appears, so Restore and Delete start in the right
    ''' enabled state.
    ''' </summary>
    Private Sub formSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'SUB: Set the title of the form
        Me.Text = formMain.ropAppTitle

        'SUB: Call the sub to list settings folder
        subListSettings()
    End Sub

    ''' <summary>
    ''' SelectedItem.ToString needs a selection; subListSettings selects index 0 and disables this
    ''' button when only the placeholder row exists, so the prompt names a real backup folder.
    ''' Declining changes nothing.
    ''' </summary>
    Private Sub buttonRestore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonRestore.Click
        'SUB: Restore TC2000v7/TeleChart settings if user chooses to do so
        If MsgBox("Do you wish to restore the selected settings (" & listboxSettings.SelectedItem.ToString & ") for TC2000v7/TeleChart? Please note existing settings will overwritten not merged. Continue?", MsgBoxStyle.YesNo, "Confirm Restore of Settings") = MsgBoxResult.Yes Then
            subRestoreSettings()
        Else
            Exit Sub
        End If
    End Sub

    Private Sub buttonBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonBackup.Click
        'SUB: Backup TCv7/TC personal settings
        Me.Hide()
        ' The form stays hidden through the backup and the list refresh, so the new backup folder
        ' is already listed when the form reappears.
        formMain.subTCBackup()
        subListSettings()
        MsgBox("Backup of TC2000v7/TeleChart Settings Complete.", MsgBoxStyle.Information, "Backup Operation Successful")
        formProgressBar.Close()
        Me.Show()
    End Sub

    Private Sub buttonDeleteSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDeleteSelected.Click
        'SUB: Delete selected TC2000v7/TeleChart setting

        If listboxSettings.Text = Nothing Then
            ' With nothing selected, listboxSettings.Text is empty, so the path below becomes the
            ' settings root followed by a backslash; deleting it removes every backup at once.
            ' Deletions go to the Recycle Bin, and failures are logged, not shown.
            If MsgBox("No settings folder was selected for deletion. If you wish to select a specfic settings backup to delete please click Cancel. You may click OK to delete all saved backups of TC2000v7/TeleChart settings.", MsgBoxStyle.OkCancel, "Confirm Deletion") = MsgBoxResult.Ok Then
                Try
                    My.Computer.FileSystem.DeleteDirectory(formMain.ropDesktopSettingsFolder & "\" & listboxSettings.Text, _
                                                            FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Catch ex As Exception
                    formMain.subDebugLog(ex.Message & " - " & ex.ToString)
                End Try
            Else
                ' Cancel leaves without refreshing the list.
                Exit Sub
            End If
        End If

        ' This prompt runs whether or not the branch above ran; with Backup1 selected it targets
        ' ropDesktopSettingsFolder\Backup1.
        If MsgBox("Are you sure you wish to delete the selected settings?", MsgBoxStyle.YesNo, "Confirm Deletion") = MsgBoxResult.Yes Then
            Try
                My.Computer.FileSystem.DeleteDirectory(formMain.ropDesktopSettingsFolder & "\" & listboxSettings.Text, _
                                                        FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
            Catch ex As Exception
                formMain.subDebugLog(ex.Message & " - " & ex.ToString)
            End Try
        End If
        ' Refreshing drops deleted entries and re-evaluates the button states.
        subListSettings()
    End Sub

    Private Sub buttonBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonBack.Click
        formMain.Show()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the subkey under HKEY_CURRENT_USER, creating it and any missing parent keys; the
    ''' returned key is writable and the caller must Close it, as subRestoreSettings does.
    ''' </summary>
    Private Function funcMakeRegKey(ByVal makeKey As String) As Microsoft.Win32.RegistryKey
        'FUNC: Make sub registry key
        Return My.Computer.Registry.CurrentUser.CreateSubKey(makeKey)
    End Function

    ''' <summary>
    ''' DeleteSubKey throws ArgumentException when the key does not exist, which is why its caller
    ''' catches that type.
    ''' </summary>
    Private Sub subDeleteReg(ByVal regKey As String)
        'SUB: Delete reg key
        My.Computer.Registry.CurrentUser.DeleteSubKey(regKey)
    End Sub

    Private Sub subListSettings()
        'SUB: Find settings directories
        Dim getDirCount As Integer = 0

        listboxSettings.Items.Clear()
        Dim getDirectories As New IO.DirectoryInfo(formMain.ropDesktopSettingsFolder)
        Dim getSubFolders As IO.DirectoryInfo
        Try
            ' If the settings folder is missing or unreadable, GetDirectories throws, the empty
            ' Catch swallows it, and only the placeholder row gets listed.
            Dim arrayDirectories() As IO.DirectoryInfo = getDirectories.GetDirectories
            listboxSettings.Items.Clear()
            listboxSettings.SelectedIndex = -1
            For Each getSubFolders In arrayDirectories
                listboxSettings.Items.Add(getSubFolders.Name)
                getDirCount = getDirCount + 1
            Next
        Catch ex As Exception
        End Try

        'If no settings folders found
        If getDirCount = Nothing Then
            ' In VB an Integer compared with Nothing is compared with 0, so this runs when no
            ' subfolder was added, for example an empty or missing settings folder. The
            ' placeholder keeps index 0 valid below, and disabling Restore and Delete keeps its
            ' text from being used as a folder name.
            listboxSettings.Items.Add("No TC2000v7/TeleChart Settings Folder(s) Found")
            buttonRestore.Enabled = False
            buttonDeleteSelected.Enabled = False
        Else
            buttonRestore.Enabled = True
            buttonDeleteSelected.Enabled = True
        End If

        ' Index 0 exists in both branches, either the first folder or the placeholder.
        listboxSettings.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Each section deletes the target folder under User\Data and then copies the same-named
    ''' subfolder from the backup; the backup folder names mirror the TC2000v7/TeleChart ones.
    ''' </summary>
    Private Sub subRestoreSettings()
        'SUB: Restore the selected personal settings
        Dim regTemp As Microsoft.Win32.RegistryKey

        Me.Hide()
        formProgressBar.Show()
        ' Ten PerformStep calls follow, one per section, so the bar reaches its maximum of 10 at
        ' the function-key step.
        formProgressBar.ProgressBar1.Maximum = 10
        formProgressBar.ProgressBar1.Step = 1
        Dim workingRestoreFolder As String = formMain.ropDesktopSettingsFolder & "\" & listboxSettings.SelectedItem.ToString

        '//Restore watchlist tabs
        formProgressBar.labelProgressBar.Text = "Restoring Watchlist Tabs"
        formProgressBar.ProgressBar1.PerformStep()
        ' DoEvents lets the label and bar repaint, since the whole restore runs on the UI thread.
        Application.DoEvents()
        'Delete folder in TC2000v7/TeleChart directory
        Try
            ' Deleting first makes the restore a replacement rather than a merge, as the
            ' confirmation prompt warns. The old folder goes to the Recycle Bin, and a missing
            ' target is only logged before the copy runs.
            My.Computer.FileSystem.DeleteDirectory(String.Format("{0}\User\Data\WLDefs", formMain.ropPathTeleChartFolder), FileIO.UIOption.OnlyErrorDialogs, _
                                                    FileIO.RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try
        'Copy directory to TC2000v7/TeleChart folder
        Try
            ' With overwrite True, CopyDirectory creates the destination; any failure, including a
            ' backup without WLDefs, is logged and the restore moves on without that folder.
            My.Computer.FileSystem.CopyDirectory(String.Format("{0}\WLDefs", workingRestoreFolder), _
                                                 String.Format("{0}\User\Data\WLDefs", formMain.ropPathTeleChartFolder), True)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        '//Restore templates
        formProgressBar.labelProgressBar.Text = "Restoring Templates"
        formProgressBar.ProgressBar1.PerformStep()
        Application.DoEvents()
        'Delete folder in TC2000v7/TeleChart directory
        Try
            My.Computer.FileSystem.DeleteDirectory(String.Format("{0}\User\Data\CustTemplates", formMain.ropPathTeleChartFolder), FileIO.UIOption.OnlyErrorDialogs, _
                                                    FileIO.RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try
        'Copy directory to TC2000v7/TeleChart folder
        Try
            ' From here each directory copy catches only DirectoryNotFoundException, so a backup
            ' lacking this subfolder is logged and skipped; other copy errors leave this sub.
            My.Computer.FileSystem.CopyDirectory(String.Format("{0}\CustTemplates", workingRestoreFolder), _
                                                 String.Format("{0}\User\Data\CustTemplates", formMain.ropPathTeleChartFolder), True)
        Catch ex As System.IO.DirectoryNotFoundException
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        '//Restore personal notes
        formProgressBar.labelProgressBar.Text = "Restoring Personal Notes"
        formProgressBar.ProgressBar1.PerformStep()
        Application.DoEvents()
        'Delete folder in TC2000v7/TeleChart directory
        Try
            My.Computer.FileSystem.DeleteDirectory(String.Format("{0}\User\Data\PersonalNotes", formMain.ropPathTeleChartFolder), FileIO.UIOption.OnlyErrorDialogs, _
                                                    FileIO.RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try
        'Copy directory to TC2000v7/TeleChart folder
        Try
            ' Same pattern for PersonalNotes: the deletion happens first, so a backup without this
            ' folder leaves none in place.
            My.Computer.FileSystem.CopyDirectory(String.Format("{0}\PersonalNotes", workingRestoreFolder), _
                                                 String.Format("{0}\User\Data\PersonalNotes", formMain.ropPathTeleChartFolder), True)
        Catch ex As System.IO.DirectoryNotFoundException
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        '//Restore layouts
        formProgressBar.labelProgressBar.Text = "Restoring Layouts"
        formProgressBar.ProgressBar1.PerformStep()
        Application.DoEvents()
        'Delete folder in TC2000v7/TeleChart directory
        Try
            My.Computer.FileSystem.DeleteDirectory(String.Format("{0}\User\Data\Layouts", formMain.ropPathTeleChartFolder), FileIO.UIOption.OnlyErrorDialogs, _
                                                    FileIO.RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try
        'Copy directory to TC2000v7/TeleChart folder
        Try
            ' Layouts follow the same delete-then-copy order.
            My.Computer.FileSystem.CopyDirectory(String.Format("{0}\Layouts", workingRestoreFolder), _
                                                 String.Format("{0}\User\Data\Layouts", formMain.ropPathTeleChartFolder), True)
        Catch ex As System.IO.DirectoryNotFoundException
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        '//Restore personal trendlines
        formProgressBar.labelProgressBar.Text = "Restoring Trendlines"
        formProgressBar.ProgressBar1.PerformStep()
        Application.DoEvents()
        'Delete folder in TC2000v7/TeleChart directory
        Try
            My.Computer.FileSystem.DeleteDirectory(String.Format("{0}\User\Data\Trendlines", formMain.ropPathTeleChartFolder), FileIO.UIOption.OnlyErrorDialogs, _
                                                    FileIO.RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try
        'Copy directory to TC2000v7/TeleChart folder
        Try
            ' Trendlines follow the same delete-then-copy order.
            My.Computer.FileSystem.CopyDirectory(String.Format("{0}\Trendlines", workingRestoreFolder), _
                                                 String.Format("{0}\User\Data\Trendlines", formMain.ropPathTeleChartFolder), True)
        Catch ex As System.IO.DirectoryNotFoundException
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        '//Restore user created watchlists
        formProgressBar.labelProgressBar.Text = "Restoring Watchlists"
        formProgressBar.ProgressBar1.PerformStep()
        Application.DoEvents()
        'Delete folder in TC2000v7/TeleChart directory
        Try
            My.Computer.FileSystem.DeleteDirectory(String.Format("{0}\User\Data\UserLists", formMain.ropPathTeleChartFolder), FileIO.UIOption.OnlyErrorDialogs, _
                                                    FileIO.RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try
        'Copy directory to TC2000v7/TeleChart folder
        Try
            ' UserLists holds the restored user watchlists.
            My.Computer.FileSystem.CopyDirectory(String.Format("{0}\UserLists", workingRestoreFolder), _
                                                 String.Format("{0}\User\Data\UserLists", formMain.ropPathTeleChartFolder), True)
        Catch ex As System.IO.DirectoryNotFoundException
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        '//Restore user generated pcf file
        formProgressBar.labelProgressBar.Text = "Restoring PCFs"
        formProgressBar.ProgressBar1.PerformStep()
        Application.DoEvents()
        'Delete folder in TC2000v7/TeleChart directory
        Try
            My.Computer.FileSystem.DeleteDirectory(String.Format("{0}\User\Data\UserCritData", formMain.ropPathTeleChartFolder), FileIO.UIOption.OnlyErrorDialogs, _
                                                    FileIO.RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try
        'Copy directory to TC2000v7/TeleChart folder
        Try
            ' UserCritData is the folder restored under the PCFs label.
            My.Computer.FileSystem.CopyDirectory(String.Format("{0}\UserCritData", workingRestoreFolder), _
                                                 String.Format("{0}\User\Data\UserCritData", formMain.ropPathTeleChartFolder), True)
        Catch ex As System.IO.DirectoryNotFoundException
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        '//Restore saved and auto scans
        formProgressBar.labelProgressBar.Text = "Restoring EasyScans"
        formProgressBar.ProgressBar1.PerformStep()
        Application.DoEvents()
        'Delete folder in TC2000v7/TeleChart directory
        Try
            My.Computer.FileSystem.DeleteDirectory(String.Format("{0}\User\Data\Scans", formMain.ropPathTeleChartFolder), FileIO.UIOption.OnlyErrorDialogs, _
                                                    FileIO.RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try
        'Copy directory to TC2000v7/TeleChart folder
        Try
            ' Scans is the folder restored under the EasyScans label.
            My.Computer.FileSystem.CopyDirectory(String.Format("{0}\Scans", workingRestoreFolder), _
                                                 String.Format("{0}\User\Data\Scans", formMain.ropPathTeleChartFolder), True)
        Catch ex As System.IO.DirectoryNotFoundException
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        '//Restore saved flag symbol file
        formProgressBar.labelProgressBar.Text = "Restoring Flagged Symbols"
        formProgressBar.ProgressBar1.PerformStep()
        Application.DoEvents()
        'Delete file in TC2000v7/TeleChart directory
        Try
            ' Flags are a single file directly under User, not User\Data, so file calls are used;
            ' a backup without flags.cus raises FileNotFoundException, which is logged.
            My.Computer.FileSystem.DeleteFile(String.Format("{0}\User\Flags.cus", formMain.ropPathTeleChartFolder), FileIO.UIOption.OnlyErrorDialogs, _
                                                    FileIO.RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try
        'Copy file to TC2000v7/TeleChart folder
        Try
            My.Computer.FileSystem.CopyFile(String.Format("{0}\flags.cus", workingRestoreFolder), _
                                                 String.Format("{0}\User\flags.cus", formMain.ropPathTeleChartFolder), True)
        Catch ex As System.IO.FileNotFoundException
            formMain.subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        '//Restore function keys and their replacement symbols
        formProgressBar.labelProgressBar.Text = "Restoring Function Keys"
        formProgressBar.ProgressBar1.PerformStep()
        Application.DoEvents()
        ' Optional file; when absent, the function-key registry entries are left untouched.
        Dim fileSkipFKeys As String = workingRestoreFolder & "\FKeyRegSettings.txt"

        If My.Computer.FileSystem.FileExists(fileSkipFKeys) Then
            Dim fileFKeys As New System.IO.FileStream(fileSkipFKeys, IO.FileMode.Open, IO.FileAccess.Read)
            Dim rdrFKeys As New IO.StreamReader(fileFKeys)
            Dim regFKeys As String = Nothing
            Dim htFKey As New Hashtable
            regFKeys = rdrFKeys.ReadLine

            While Not IsNothing(regFKeys)
                ' Each line must be name, tab, value, and only the first two fields are used; a
                ' line 'A<tab>B' stores key A with value B. A line without a tab makes
                ' arrayFKeys(1) out of range, and a repeated name makes Hashtable.Add throw
                ' ArgumentException.
                Dim arrayFKeys() As String = regFKeys.Split(ControlChars.Tab)
                htFKey.Add(arrayFKeys(0), arrayFKeys(1))
                regFKeys = rdrFKeys.ReadLine()
            End While
            ' Closing the reader also closes fileFKeys, before any registry work starts.
            rdrFKeys.Close()

            'Delete the main regKey
            Try
                ' Removing the whole key first drops names not in the file, so the rebuilt key
                ' holds just the saved pairs. A missing key throws ArgumentException, which is
                ' logged.
                subDeleteReg("Software\VB and VBA Program Settings\TeleChart\Settings/FKey")
            Catch ex As ArgumentException
                formMain.subDebugLog(ex.Message & " - " & ex.ToString)
            End Try

            'Repopulate fkeys registry based on stored hashtable
            regTemp = funcMakeRegKey("Software\VB and VBA Program Settings\TeleChart\Settings/FKey")
            ' Every stored pair is written as a string value into the freshly created key, in the
            ' Hashtable's unspecified order.
            Dim FKeysEnum As IDictionaryEnumerator = htFKey.GetEnumerator()
            While FKeysEnum.MoveNext
                regTemp.SetValue(FKeysEnum.Key.ToString, FKeysEnum.Value.ToString)
            End While
            ' Closing releases the handle returned by funcMakeRegKey.
            regTemp.Close()
        End If

        ' Reached even when sections above logged caught errors, so the completion message does
        ' not mean every section restored.
        formMain.subInfoLog("Restore Complete")
        MsgBox("Restoring of TC2000v7/TeleChart of personal settings is complete.", MsgBoxStyle.Information, "Restore Complete")
        formProgressBar.Close()
        ' The form reappears only after the progress form closes, mirroring the Hide at the start.
        Me.Show()
    End Sub

End Class
