' Removes a desktop charting application. On load it offers to kill any running instance. The
' Remove button then asks the user to confirm, backs up personal data folders and function key
' registry values into a time-stamped folder on the desktop, and renames the install folder. It
' then deletes installer folders, export folders, registry keys and shortcuts, and ends the
' process. Install locations come from read-only properties that re-read the registry and file
' system on every access, so a path found at one step can be gone at a later one. Each stage is
' logged to an HTML file on the desktop and shown on a separate progress form, with most file and
' registry operations in their own Try block so one failure is logged and the rest still run.
Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO

Public Class formMain

#Region "Routine vars and properties"

    'Readonly routine var for app stitle
    Public ReadOnly Property ropAppTitle() As String
        Get
            Return "TC2000v7/Telechart Remover"
        End Get
    End Property

    'Readonly routine var for system desktop path
    Public ReadOnly Property ropPathDesktopFolder() As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        End Get
    End Property

    'Readonly routine var for desktop settings folder path
    Public ReadOnly Property ropDesktopSettingsFolder() As String
        Get
            ' Built from the desktop path on each access; the log file and every dated backup
            ' folder live under it.
            Return ropPathDesktopFolder & "\TC Settings"
        End Get
    End Property

    'Readonly routine var for system program files path
    Public ReadOnly Property ropPathProgramFiles() As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        End Get
    End Property

    'Readonly routine var for system drive path
    Public ReadOnly Property ropPathSystemDrive() As String
        Get
            ' GetPathRoot keeps the trailing separator, e.g. "C:\", so callers append folder names
            ' such as the export folders and user desktop paths without adding one.
            Return Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))
        End Get
    End Property

    'Readonly routine var for telechart user path
    Public ReadOnly Property ropPathTCUserFolder() As String
        Get


            ' Returns the UserPath registry value only when that directory exists. A missing key
            ' or value passes Nothing to DirectoryExists, which yields False, so callers get
            ' Nothing. The value is read twice per access and again on every use of the property.
            If My.Computer.FileSystem.DirectoryExists(My.Computer.Registry.GetValue _
              ("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\TeleChart\Files", "UserPath", Nothing)) Then

                Return My.Computer.Registry.GetValue _
                    ("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\TeleChart\Files", "UserPath", Nothing)
            Else
                Return Nothing
            End If

        End Get

    End Property

    'Readonly routine var for reading telechart path from user path
    Public ReadOnly Property ropPathTeleChartFolder() As String
        Get

            Dim TCUserPath As String = ropPathTCUserFolder

            If TCUserPath Is Nothing Then
                Return Nothing
            End If
        
            Dim TCUserDirectory As New System.IO.DirectoryInfo(TCUserPath)
            If TCUserDirectory.Exists Then
                Return TCUserDirectory.Parent.FullName
            Else
                Return Nothing
            End If

        End Get

    End Property

#End Region

#Region "Code Setup Routines"

    ''' <summary>
    ''' The running-process check comes first. Choosing No there ends the application, so the
    ''' startup log line and button setup only happen once every prompt was answered Yes or no
    ''' instance was found.
    ''' </summary>
    Private Sub formMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Setup app title
        Me.Text = ropAppTitle

        'Display program version
        labelVersion.Text = "Build " & My.Application.Info.Version.ToString

        'Check for running Telechart
        'Exit program if user chooses No to close Telechart
        funcIsTeleChartClosed()

        subInfoLog("TC Remover has started")

        'Set buttons
        subSetButtons()

    End Sub

#End Region

#Region "Button Events"
    Private Sub buttonRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonRemove.Click

        'Set the message box string
        Dim MessageBoxMainString As String = Nothing

        'If a valid Telechart directory is found, set the base messagebox to say it will backup settings 
        'Otherwise set it so it doesn't mention backups
        If ropPathTCUserFolder = Nothing Then

            MessageBoxMainString = "Do you wish to remove TC2000v7/TeleChart from your computer? " _
               & "Please note no TC2000v7/TeleChart folder was found so no backup of personal settings can made. Continue?"
        Else
            MessageBoxMainString = "Do you wish to backup your personal settings and completely remove TC2000v7/TeleChart from your computer?"
        End If

        'If user engages removal the removal processes
        If MsgBox(MessageBoxMainString, MsgBoxStyle.YesNo, "Confirm Removal") = MsgBoxResult.Yes Then

            ' Order matters: the rename step backs up from and renames the install folder before
            ' removal deletes the registry key that the path properties read. Reversing these
            ' calls would leave the backup with no source path.
            subTCRename()

            subInfoLog("Removal Process Started")

            subTCRemoval()

        End If

    End Sub

    Private Sub buttonSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSettings.Click

        'Open up Settings Backup/Restore screen
        If ropPathTCUserFolder <> Nothing Then
            formSettings.Show()
            Me.Close()
        End If

    End Sub

#End Region

#Region "Telechart Exit Routine"

    'Routine to look for open Telechart files.
    Private Function funcIsTeleChartClosed() As Boolean
        ' Matches processes by image name without extension. Each match gets its own prompt, and
        ' an empty array skips the loop so startup simply continues.
        Dim procs() As Process = Process.GetProcessesByName("telechart")

        Dim proc As Process

        For Each proc In procs
            ' Answering No runs End, which stops the whole application at once, before the form is
            ' ever shown.
            If MsgBox("TC2000v7/TeleChart is currently running. It needs to be " _
          & "closed before continuing. If you wish to save your work click No and " _
          & "close TC2000v7/TeleChart normally. If you wish to end TC2000v7/TeleChart now click " _
          & "Yes.", MsgBoxStyle.YesNo, "TC2000v7/TeleChart is Running") = MsgBoxResult.Yes Then

                ' A failed Kill is only logged. WaitForExit then waits so later steps do not run
                ' against a process that is still shutting down.
                Try
                    proc.Kill()
                Catch ex As Exception
                    subDebugLog(ex.Message & " - " & ex.ToString)
                End Try
                proc.WaitForExit()
            Else
                End
            End If
        Next

        ' Returns False whatever happened; the caller in Load does not use the result.
        Return False

    End Function

#End Region

#Region "Registry Functions"

    'Code to open passed subkey for editing
    Private Function funcOpenRegCUKey(ByVal OpenKey As String) As RegistryKey

        Try
            ' OpenSubKey with only a name opens the key read-only and returns Nothing when it does
            ' not exist. Exceptions such as denied access are logged and also give Nothing.
            Return My.Computer.Registry.CurrentUser.OpenSubKey(OpenKey)

        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Return Nothing

    End Function

    'Routine to test if the OS is 64bit.
    Private Function funcIs64bitOS() As Boolean

        ' Treats a Wow6432Node subkey under the current user's Software key as the sign of a
        ' 64-bit system. The opened key is closed at once since only its existence matters.
        Dim keyWow6432Node As RegistryKey = funcOpenRegCUKey("SOFTWARE\Wow6432Node\")
        If keyWow6432Node Is Nothing Then
            Return False
        Else
            keyWow6432Node.Close()
            Return True
        End If

    End Function

    'Routine to rename a folder
    Private Function funcReNameFolder( _
    ByVal FolderName As String _
    , ByVal FolderReName As String) As Boolean

        ' Looks for a sibling named like the install folder with Old appended: for C:\Apps\TC that
        ' is C:\Apps\TCOld, the same name a plain rename to TCOld would produce. When it exists,
        ' the new name gets a timestamp suffix so the rename does not collide. RenameDirectory
        ' takes a bare name, so the folder stays under its parent.
        If My.Computer.FileSystem.DirectoryExists(ropPathTeleChartFolder & "Old") Then
            ' Produces two-digit month and day, a four-digit year, then 24-hour hours and minutes
            ' with no seconds.
            Dim NewDate As String = String.Format("{0:MM-dd-yyyy_HHmm}", DateTime.Now)
            Try
                My.Computer.FileSystem.RenameDirectory _
                (ropPathTeleChartFolder, FolderReName & "_" & NewDate)

            Catch ex As Exception
                subDebugLog(ex.Message & " - " & ex.ToString)
                ' Returning False lets the caller ask the user whether to carry on without the
                ' rename.
                Return False
            End Try

        Else
            Try
                My.Computer.FileSystem.RenameDirectory _
                    (ropPathTeleChartFolder, FolderReName)

            Catch ex As Exception
                subDebugLog(ex.Message & " - " & ex.ToString)
                Return False
            End Try

        End If

        Return True

    End Function

#End Region

#Region "Button Tooltip and Text Passive Settings Routine"

    'Routine to set ToolTip and other text properties
    Private Sub subSetButtons()

       

        ' Three tooltip cases: user folder and its parent both found gives the Usage text, user
        ' folder found but no parent gives one warning, and no user folder gives another.
        If ropPathTCUserFolder <> Nothing Then
            If ropPathTeleChartFolder <> Nothing Then

                tooltipRemoveButton.ToolTipTitle = "Usage"
                tooltipRemoveButton.SetToolTip(buttonRemove, _
                    "Click this button to remove TC2000v7/TeleChart. A backup of personal settings " _
                    & "will be made automatically prior to removal.")
                tooltipRemoveButton.ToolTipIcon = ToolTipIcon.Info

            Else

                tooltipRemoveButton.ToolTipTitle = "WARNING"
                tooltipRemoveButton.SetToolTip(buttonRemove, _
                    "The folder for TC2000v7/Telechart could not be found." & Environment.NewLine _
                    & " No backup can be made. You may proceed with the removal of TC2000v7/" & Environment.NewLine _
                    & "TeleChart to remove any remaining parts, but no personal settings will be saved.")
                tooltipRemoveButton.ToolTipIcon = ToolTipIcon.Warning

            End If
        Else

            tooltipRemoveButton.ToolTipTitle = "WARNING"
            tooltipRemoveButton.SetToolTip(buttonRemove, _
                "The path to the TC2000v7/TeleChart could not be found." & Environment.NewLine _
                & " No backup can be made. You may proceed with the removal of TC2000v7/" & Environment.NewLine _
                & "TeleChart to remove any remainng parts, but no personal settings will be saved.")
            tooltipRemoveButton.ToolTipIcon = ToolTipIcon.Warning

        End If
        ' The settings button depends only on the install folder, and these two Ifs cover both
        ' outcomes. When the folder is missing, the button text and colour also change. Each test
        ' re-reads the registry.
        If ropPathTeleChartFolder <> Nothing Then
            tooltipSettings.ToolTipTitle = "Usage"
            tooltipSettings.SetToolTip(buttonSettings, _
                                "Click this button to create or restore TC2000v7/TeleChart personal settings.")
            tooltipSettings.ToolTipIcon = ToolTipIcon.Info
        End If
        If ropPathTeleChartFolder = Nothing Then
            tooltipSettings.ToolTipTitle = "WARNING"
            tooltipSettings.SetToolTip(buttonSettings, _
                                "The path to the TC2000v7/TeleChart could not be found." & Environment.NewLine _
                                & " No backup can be created or restored. Please repair or reinstall" & Environment.NewLine _
                                & " TC2000v7/TeleChart.")
            buttonSettings.Text = "Settings Not Available"
            buttonSettings.ForeColor = Color.DarkRed

        End If

    End Sub

#End Region

#Region "Class Logging Sub"

    'Sub to write to the log file
    Public Sub subDebugLog(ByVal DebugText As String)

        ' Creates the desktop folder on demand so logging works before any backup has made it.
        If My.Computer.FileSystem.DirectoryExists _
            (ropDesktopSettingsFolder) = False Then

            My.Computer.FileSystem.CreateDirectory _
                (ropDesktopSettingsFolder)

        End If

        ' Each entry is appended with the date, time and an Error label, then two break tags, so
        ' entries show as separate blocks when the HTML file is opened in a browser.
        Dim NewDate As String = DateString & " " & TimeOfDay
        My.Computer.FileSystem.WriteAllText _
            (ropDesktopSettingsFolder & "\TC Remover Log.html" _
             , NewDate & " " & "Error: " & DebugText, True)
        My.Computer.FileSystem.WriteAllText _
            (ropDesktopSettingsFolder & "\TC Remover Log.html", "<br><br>", True)

    End Sub

    'Write to File for successful operations
    Public Sub subInfoLog(ByVal InfoText As String)

        ' Same layout as the error log but labelled Info; both write to one file, so failures and
        ' progress lines interleave in the order they happen.
        If My.Computer.FileSystem.DirectoryExists _
          (ropDesktopSettingsFolder) = False Then

            My.Computer.FileSystem.CreateDirectory _
                (ropDesktopSettingsFolder)

        End If

        Dim NewDate As String = DateString & " " & TimeOfDay
        My.Computer.FileSystem.WriteAllText _
            (ropDesktopSettingsFolder & "\TC Remover Log.html", NewDate & " " _
               & "Info: " & InfoText, True)
        My.Computer.FileSystem.WriteAllText _
            (ropDesktopSettingsFolder & "\TC Remover Log.html", "<br><br>", True)

    End Sub

#End Region

#Region "Telechart Removal Subs"

    'Sub to rename telechart folder and then call the backup sub
    Private Sub subTCRename()

        ' The main form stays hidden for the whole removal and is only shown again on the abort
        ' path.
        Me.Hide()

       
        ' Without an install folder neither backup nor rename is tried, and the caller still goes
        ' on to removal.
        If ropPathTeleChartFolder <> Nothing Then

            'Run backup sub
            subTCBackup()

            ' DoEvents lets the progress form repaint its label while the work runs on the UI
            ' thread.
            formProgressBar.labelProgressBar.Text = "Backup Operation Complete"
            Application.DoEvents()

            'Rename telechart folder to TeleChartOld
            If funcReNameFolder("TeleChart", "TeleChartOld") = False Then
                If MsgBox("Unable to rename TeleChart folder. This is likely due to a folder " _
                   & "window in the TeleChart folder being open. Please close any windows " _
                   & "you have open connected to TC2000v7/TeleChart." _
                   & vbCr _
                   & vbCr _
                   & " If you have done this and still see this message please try rebooting, " _
                   & "and attempt the removal again. If this message continues to appear you " _
                   & "may bypass the rename part of the removal and continue with the rest " _
                   & "of the removal process.", MsgBoxStyle.YesNo, _
                   "Unable to rename TeleChart folder. Do you wish to proceed?") = MsgBoxResult.No Then

                    'Exit app if no is pressed
                    subInfoLog("Could Not Rename TeleChart Folder. Removal Aborted")
                    formProgressBar.Close()
                    Me.Show()
                    End
                Else
                    subInfoLog("Could Not Rename TeleChart Folder. Removal Continued")
                End If
            End If

        Else
            Exit Sub
        End If

    End Sub

    'Sub to backups up telechart details if possible
    Public Sub subTCBackup()

        'Logging
        subInfoLog("Backup Steps Started")

        formProgressBar.Show()
        ' The bar is set to 11 units, advanced one per stage; the eleven PerformStep calls in this
        ' sub fill it when it starts at zero.
        formProgressBar.ProgressBar1.Maximum = 11
        formProgressBar.ProgressBar1.Step = 1
        formProgressBar.ProgressBar1.PerformStep()

        'Create Backuop Folder
        formProgressBar.labelProgressBar.Text = "Creating Backup Folder"
        Application.DoEvents()

        'Copy original telechart folder to desktop
        Dim NewDate As String = String.Format("{0:MM-dd-yyyy_HHmm}", DateTime.Now)

        ' The backup folder is named to the minute, so two backups in the same minute share one
        ' folder, and the copies below overwrite files already there.
        Dim BackupSettingsFolder As String = ropDesktopSettingsFolder & "\" & NewDate

        ' A failure here is only logged and the copies below still run.
        Try
            My.Computer.FileSystem.CreateDirectory(BackupSettingsFolder)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
            'Do Nothing - May have a chance to fail
        End Try

        'BackupWL TBs Folder
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Backing Up WatchList Tabs"
        Application.DoEvents()

        ' Each data subfolder is copied with overwrite on, in its own Try, so a missing subfolder
        ' only logs and the next one is still tried.
        Try
            My.Computer.FileSystem.CopyDirectory _
                        (ropPathTeleChartFolder & "\user\data\WLDefs", BackupSettingsFolder & "\WLDefs", True)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        'Backup CUstom Templates Folder
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Backing Up Custom Templates"
        Application.DoEvents()
        Try
            My.Computer.FileSystem.CopyDirectory _
                    (ropPathTeleChartFolder & "\user\data\CustTemplates", BackupSettingsFolder & "\CustTemplates", True)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try


        'Backup Personal Notes
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Backing Up Personal Notes"
        Application.DoEvents()
        Try
            My.Computer.FileSystem.CopyDirectory _
                    (ropPathTeleChartFolder & "\user\data\PersonalNotes", BackupSettingsFolder & "\PersonalNotes", True)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try


        'Backup Chart Templates
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Backing Up Chart Layouts"
        Application.DoEvents()
        Try
            My.Computer.FileSystem.CopyDirectory _
                    (ropPathTeleChartFolder & "\user\data\Layouts", BackupSettingsFolder & "\Layouts", True)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        'Backup Trendlines
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Backing Up Trendlines & Drawings"
        Application.DoEvents()
        Try
            My.Computer.FileSystem.CopyDirectory _
                    (ropPathTeleChartFolder & "\user\data\Trendlines", BackupSettingsFolder & "\Trendlines", True)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        'Backup Personal Watchlists
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Backing Up Personal WatchLists"
        Application.DoEvents()
        Try
            My.Computer.FileSystem.CopyDirectory _
                    (ropPathTeleChartFolder & "\user\data\UserLists", BackupSettingsFolder & "\UserLists", True)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        'Backup PCFs
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Backing Up PCFs"
        Application.DoEvents()
        Try
            My.Computer.FileSystem.CopyDirectory _
                    (ropPathTeleChartFolder & "\user\data\UserCritData", BackupSettingsFolder & "\UserCritData", True)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        'Backup Easyscans
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Backing Up EasyScans"
        Application.DoEvents()
        Try
            My.Computer.FileSystem.CopyDirectory _
                    (ropPathTeleChartFolder & "\user\data\Scans", BackupSettingsFolder & "\Scans", True)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        'Backup Flagged Symbols
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Backing Up Flagged Symbols"
        Application.DoEvents()
        Try
            ' A single file rather than a folder, copied next to the folder copies with overwrite
            ' on.
            My.Computer.FileSystem.CopyFile _
                    (ropPathTeleChartFolder & "\user\flags.cus", BackupSettingsFolder & "\flags.cus", True)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

            'Backup Fkey Assignments
            Dim FKeyKey As RegistryKey
            formProgressBar.ProgressBar1.PerformStep()
            formProgressBar.labelProgressBar.Text = "Backing Up Fkey Assignments"
            Application.DoEvents()

            ' Opens the key read-only. If it is missing, the returned Nothing makes GetValueNames
            ' throw, and the Exit Sub below ends the backup with no function key file and no
            ' completion log line.
            FKeyKey = funcOpenRegCUKey("Software\VB and VBA Program Settings\TeleChart\Settings/FKey")

            Dim FKeyValues As String()
            Try
                FKeyValues = FKeyKey.GetValueNames()
            Catch ex As Exception
                subDebugLog(ex.Message & " - " & ex.ToString)
                Exit Sub
            End Try

            Dim SB As New System.Text.StringBuilder()
            For Each value As String In FKeyValues
                Try
                    ' One line per value as name, tab, data: a value named F1 holding X becomes
                    ' F1, a tab, X and a newline. A value that fails to read is logged and left
                    ' out.
                    SB.AppendFormat("{0}{1}{2}{3}", value, ControlChars.Tab, FKeyKey.GetValue(value), Environment.NewLine)
                Catch ex As Exception
                    subDebugLog(ex.Message & " - " & ex.ToString)
                End Try
            Next

            ' Closed once all values are read, before the text file is written.
            FKeyKey.Close()


            Dim iFSFKEY As FileStream = Nothing
            Try
                ' FileMode.Create replaces any earlier file of this name, as happens when two
                ' backups land in the same minute's folder.
                iFSFKEY = New FileStream _
                        (BackupSettingsFolder & "\FKeyRegSettings.txt", FileMode.Create, FileAccess.Write)
            Catch ex As Exception
                subDebugLog(ex.Message & " - " & ex.ToString)
                Exit Sub
            End Try

            Dim iSWFKey As StreamWriter = Nothing

            Try
                iSWFKey = New StreamWriter(iFSFKEY)
            Catch ex As Exception
                subDebugLog(ex.ToString)
            End Try

            iSWFKey.Write(SB.ToString())

            iSWFKey.Flush()
            ' Closing the writer also closes the FileStream it wraps.
            iSWFKey.Close()

            GC.Collect()

            'Logging
            subInfoLog("Backup Steps Complete")

    End Sub

    'Sub to remove telechart and references
    Private Sub subTCRemoval()

        formProgressBar.Show()
        ' Value is set before the new Maximum. The first three steps move it from 1 to 4, and the
        ' later steps leave it there since PerformStep stops at the Maximum.
        formProgressBar.ProgressBar1.Value = 1
        formProgressBar.ProgressBar1.Maximum = 4
        formProgressBar.ProgressBar1.Step = 1

        formProgressBar.ProgressBar1.PerformStep()

        'Delete InstallShield Folders
        formProgressBar.labelProgressBar.Text = "Removing InstallShield folder"
        Application.DoEvents()

        Try
            ' Deleted folders go to the Recycle Bin and only error dialogs are shown, so the user
            ' can still recover them. A missing folder raises an exception that is logged.
            My.Computer.FileSystem.DeleteDirectory _
                (ropPathProgramFiles & "\InstallShield Installation Information\" _
                & "{8F899627-1EA1-484D-91EA-7B22C05358DB}", UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        formProgressBar.ProgressBar1.PerformStep()

        'Delete Export Folders
        formProgressBar.labelProgressBar.Text = "Removing TC Export folders"
        Application.DoEvents()

        'Delete TC Export Folder
        Try
            ' Both export folders are looked for at the root of the system drive, and each is
            ' tried on its own.
            My.Computer.FileSystem.DeleteDirectory(ropPathSystemDrive _
            & "TCMSDATA", UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        'Delet TCV3 Export Folder
        Try
            My.Computer.FileSystem.DeleteDirectory(ropPathSystemDrive _
            & "TCV3DATA", UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        'Delete Telechart registry Key
        formProgressBar.ProgressBar1.PerformStep()

        formProgressBar.labelProgressBar.Text = "Removing TC Registery Keys"
        Application.DoEvents()

        ' The 64-bit test runs twice, once for the log line and once to pick the branch below;
        ' both read the same key.
        subInfoLog("Is OS 64bit? - " & funcIs64bitOS().ToString)

        ' On a system judged 32-bit the uninstall keys sit directly under SOFTWARE, otherwise
        ' under Wow6432Node. Each is deleted with its subtree. A missing key or no rights to the
        ' local machine hive throws, and the error is logged and skipped.
        If funcIs64bitOS() = False Then

            Try
                My.Computer.Registry.LocalMachine.DeleteSubKeyTree _
                    ("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\{8F899627-1EA1-484D-91EA-7B22C05358DB}")
            Catch ex As Exception
                subDebugLog(ex.Message & " - " & ex.ToString & " - Remove 32bit Uninstall Key")
            End Try

            Try
                My.Computer.Registry.LocalMachine.DeleteSubKeyTree _
                    ("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\TeleChart")
            Catch ex As Exception
                subDebugLog(ex.Message & " - " & ex.ToString & " - Remove 32bit Legacy Uninstall Key if exists")
            End Try

        Else

            Try
                My.Computer.Registry.LocalMachine.DeleteSubKeyTree _
                    ("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\" _
                     & "{8F899627-1EA1-484D-91EA-7B22C05358DB}")
            Catch ex As Exception
                subDebugLog(ex.Message & " - " & ex.ToString & " - Remove 64bit Uninstall Key")
            End Try

            Try
                My.Computer.Registry.LocalMachine.DeleteSubKeyTree _
                    ("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\TeleChart")
            Catch ex As Exception
                subDebugLog(ex.Message & " - " & ex.ToString & " - Remove 64bit Legacy Uninstall Key if exists")
            End Try

        End If

        'Remove HKey Current User Keys
        Try
            ' This key holds the UserPath value read by the path properties, so from here on those
            ' properties return Nothing.
            My.Computer.Registry.CurrentUser.DeleteSubKeyTree _
                ("Software\VB and VBA Program Settings\TeleChart")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString & ex.ToString _
                        & " - Remove TeleChart VB Key")
        End Try

        Try
            My.Computer.Registry.CurrentUser.DeleteSubKeyTree _
                ("Software\VB and VBA Program Settings\StockFinder")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString & ex.ToString _
                        & " - Remove Old Version 4 Stockfinder Key if exists")
        End Try

        'Remove Legacy App Path TeleChart.exe Key if exists.
        'MUST BE DONE BEFORE DIR
        Try
            My.Computer.Registry.LocalMachine.DeleteSubKeyTree _
                ("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\TeleChart.exe")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString & ex.ToString _
                        & " - Remove Legacy App Path TeleChart.exe Key if exists")
        End Try

        'Delete TC Shortcuts
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Removing TC Shortcuts"
        Application.DoEvents()

        'Remove Desktop Shortcut
        Try
            ' Each shortcut name is tried in three places: the current user's desktop, the Public
            ' desktop and the older All Users desktop, the last two built from the system drive
            ' root. A place without the file only logs.
            My.Computer.FileSystem.DeleteFile _
                (Environment.GetFolderPath _
                    (Environment.SpecialFolder.Desktop) & "\TeleChart.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            My.Computer.FileSystem.DeleteFile _
                (ropPathSystemDrive & "Users\Public\Desktop\TeleChart.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            My.Computer.FileSystem.DeleteFile _
                (ropPathSystemDrive & "Documents and Settings\All Users\Desktop\TeleChart.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            My.Computer.FileSystem.DeleteFile _
                    (Environment.GetFolderPath _
                        (Environment.SpecialFolder.Desktop) & "\TC2000 v7.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            My.Computer.FileSystem.DeleteFile _
                (ropPathSystemDrive & "Users\Public\Desktop\TC2000 v7.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            My.Computer.FileSystem.DeleteFile _
                (ropPathSystemDrive & "Documents and Settings\All Users\Desktop\TC2000 v7.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            My.Computer.FileSystem.DeleteFile _
                (Environment.GetFolderPath _
                    (Environment.SpecialFolder.Desktop) & "\TeleChart 2005.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            My.Computer.FileSystem.DeleteFile _
                (ropPathSystemDrive & "Users\Public\Desktop\TeleChart 2005.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            My.Computer.FileSystem.DeleteFile _
                (ropPathSystemDrive & "Documents and Settings\All Users\Desktop\TeleChart 2005.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        'Remove Start Menu Shortcut Subdirs
        Try
            ' These two paths are built from the Start Menu and common application data folders
            ' plus a Desktop subfolder; a missing file only logs.
            My.Computer.FileSystem.DeleteFile _
                (Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\Desktop\TeleChart.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            My.Computer.FileSystem.DeleteFile _
                (Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) _
                 & "\Desktop\TeleChart 2005.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)

        End Try

        Try
            ' The all users Start Menu Programs folder, e.g. "C:\Documents and Settings\All
            ' Users\Start Menu\Programs", or "C:\ProgramData\Microsoft\Windows\Start Menu\Programs"
            ' from Vista on.
            My.Computer.FileSystem.DeleteDirectory _
                (Environment.GetFolderPath(Environment.SpecialFolder.CommonPrograms) _
                 & "\Normerio Brothers Inc", _
                                                    UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try
            ' These shortcuts sit under a Programs subfolder whose name differs from the folder
            ' removed just above, so they are deleted one by one.
            My.Computer.FileSystem.DeleteFile(Environment.GetFolderPath(Environment.SpecialFolder.CommonPrograms) _
                  & "\Normerio Brothers\TeleChart.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        Try

            My.Computer.FileSystem.DeleteFile(Environment.GetFolderPath(Environment.SpecialFolder.CommonPrograms) _
                         & "\Normerio Brothers\TeleChart Version Upgrade.lnk")
        Catch ex As Exception
            subDebugLog(ex.Message & " - " & ex.ToString)
        End Try

        ' The bar is already at its Maximum, so this step only changes the label.
        formProgressBar.ProgressBar1.PerformStep()
        formProgressBar.labelProgressBar.Text = "Removal Complete"
        Application.DoEvents()

        subInfoLog("Removal Process Complete")

        ' The progress form closes before the final prompt, so it is gone whichever answer is
        ' given.
        formProgressBar.Close()

        'Prompt For download of newest version
        ' Both branches finish with End, so the process terminates here whatever the answer.
        If MsgBox("Removal of TC2000v7/TeleChart complete. Would you like to go to the Normerio" _
                & " website now to install TC2000 Version 7 (formally TeleChart 2007) again?", _
                MsgBoxStyle.YesNo, "TC Removal Complete") = MsgBoxResult.Yes Then

            Try
                ' Opens the download page with the named browser executable; if that fails, the
                ' error is logged and the application still ends.
                Process.Start _
                        ("iexplore.exe", "http://www.vendor.example/TeleChartinstall")
            Catch ex As Exception
                subDebugLog(ex.Message & " - " & ex.ToString)
            End Try

            End

        End If

        End

    End Sub

#End Region

End Class
