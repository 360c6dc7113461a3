''' <summary>
''' Runs the built program as a user starts it, in its own process with its own HOME and
''' MONO_REGISTRY_PATH, and answers its windows with xdotool: the jobs that end in End.
''' </summary>
Friend Class ChildProgram
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own folder named by a fresh GUID in hyphen-free "N" form, so no two
    ''' runs share a desktop, install or registry. Dispose deletes this whole tree.
    ''' </summary>
    Friend ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "tcremover-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' funcStart passes Root/home as HOME, so the program's desktop, and its "TC Settings" folder
    ''' with the backups and the log, land here.
    ''' </summary>
    Friend ReadOnly Desktop As String = Path.Combine(Root, "home", "Desktop")
    ''' <summary>
    ''' funcMakeInstall builds the TeleChart folder under this root; the rename tests then list its
    ''' subfolders.
    ''' </summary>
    Friend ReadOnly Install As String = Path.Combine(Root, "inst")
    ''' <summary>
    ''' Every process started through this class goes here, so that Dispose can end and reap each
    ''' one.
    ''' </summary>
    Private ReadOnly listProcesses As New List(Of Process)
    ''' <summary>
    ''' Holds the output of the program started last. An earlier program's output is dropped when
    ''' funcStart runs again.
    ''' </summary>
    Private taskOutput As Task(Of String)

    'A fresh install with its user path and one function key
    Friend Sub New()
        ' Creating Desktop also creates Root and Root/home, which the registry folders and the
        ' install sit beside.
        Directory.CreateDirectory(Desktop)
        ' Written straight into Mono's registry files before any program starts, so the child
        ' finds the install on its first read.
        subSetRegValue("CurrentUser", KeyTeleChart & "\Files", "UserPath", funcMakeInstall(Install))
        ' With one function key present, a backup has a value to write to FKeyRegSettings.txt,
        ' which the removal test checks for.
        subSetRegValue("CurrentUser", KeyTeleChart & "\Settings/FKey", "F2", "IBM")
    End Sub

    'Mono keeps a key as a folder of lower-case names, its values in values.xml
    Friend Function funcRegFolder(ByVal hive As String, ByVal key As String) As String
        ' User keys go under HOME/.mono/registry and all other hives under Root/machine, the
        ' folder funcStart gives as MONO_REGISTRY_PATH. For example, "LocalMachine" with
        ' "SOFTWARE\A\B" gives Root/machine/LocalMachine/software/a/b.
        Dim store As String = If(hive = "CurrentUser", Path.Combine(Root, "home", ".mono", "registry"), Path.Combine(Root, "machine"))
        ' Only backslashes become slashes, so a key name that already holds a slash, such as
        ' "Settings/FKey", also splits into nested folders: ".../settings/fkey".
        Return Path.Combine(store, hive, key.ToLowerInvariant().Replace("\", "/"))
    End Function

    ''' <summary>
    ''' Each call rewrites the key's whole values.xml, so a key holds only the last value set
    ''' through this method.
    ''' </summary>
    Friend Sub subSetRegValue(ByVal hive As String, ByVal key As String, ByVal name As String, ByVal value As String)
        Dim folder As String = funcRegFolder(hive, key)
        Directory.CreateDirectory(folder)
        ' Escaping stops a quote, < or & in a name or value from breaking the XML.
        File.WriteAllText(Path.Combine(folder, "values.xml"), String.Format( _
            "<values>" & vbLf & "<value name=""{0}"" type=""string"">{1}</value>" & vbLf & "</values>", _
            Security.SecurityElement.Escape(name), Security.SecurityElement.Escape(value)))
    End Sub

    ''' <summary>
    ''' Throws if the program has not yet written its log, so call it only after the program has run
    ''' far enough to log.
    ''' </summary>
    Friend ReadOnly Property LogText() As String
        Get
            Return File.ReadAllText(Path.Combine(Desktop, "TC Settings", "TC Remover Log.html"))
        End Get
    End Property

    'What the program and the browser stand-in printed, once the program has ended
    Friend ReadOnly Property Output() As String
        Get
            ' Result blocks until standard output closes, which happens when the program ends.
            ' Before any funcStart the task is Nothing and this throws.
            Return taskOutput.Result
        End Get
    End Property

    Friend Function funcStart() As Process
        ' The program's own assembly is the built executable, and mono runs it by that path.
        Dim exe As String = GetType(TC_Remover.formMain).Assembly.Location
        ' The stubs folder sits four levels above the executable's folder. Putting it first on
        ' PATH makes any command the program starts resolve there before the system copies.
        Dim stubs As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(exe), "..", "..", "..", "..", "stubs"))
        ' UseShellExecute must be False to redirect output and to pass the environment variables
        ' set below.
        Dim info As New ProcessStartInfo("mono", """" & exe & """") With _
            {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' A separate HOME gives the program its own desktop and its own user registry under Root.
        info.EnvironmentVariables("HOME") = Path.Combine(Root, "home")
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Root, "machine")
        ' MONO_IOMAP=all lets Mono treat paths case-insensitively and accept backslashes, so
        ' Windows-style paths in the program reach these folders.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("PATH") = stubs & ":" & Environment.GetEnvironmentVariable("PATH")
        Dim program As Process = Process.Start(info)
        listProcesses.Add(program)
        ' Reading starts at once, so a full output pipe never blocks the program while the test
        ' waits on its windows.
        taskOutput = program.StandardOutput.ReadToEndAsync()
        Return program
    End Function

    'A copy of sleep named telechart stands for the running charting program
    Friend Function funcStartTeleChart() As Process
        ' The copy sits inside Root, so Dispose's rm -rf removes it after the process has been
        ' killed.
        Dim exe As String = Path.Combine(Root, "telechart")
        File.Copy("/bin/sleep", exe)
        ' The copy is made executable before it is started.
        funcRun("chmod", "+x """ & exe & """")
        ' The argument 600 keeps it running for ten minutes, longer than any test waits, unless
        ' the program ends it.
        Dim telechart As Process = Process.Start(New ProcessStartInfo(exe, "600") With {.UseShellExecute = False})
        listProcesses.Add(telechart)
        Return telechart
    End Function

    Friend Function funcFindWindow(ByVal pattern As String) As String
        ' The search is retried 300 times, 100 ms apart, which gives a window about 30 seconds to
        ' appear.
        For tries As Integer = 1 To 300
            ' The pattern is matched against visible window titles. Only the first line of output,
            ' the first window id, is used, and empty output means no match yet.
            Dim found As String = funcRun("xdotool", "search --onlyvisible --name '" & pattern & "'").Split(ControlChars.Lf)(0).Trim()
            If found <> "" Then Return found
            Threading.Thread.Sleep(100)
        Next
        ' Throwing fails the test with the pattern in the message.
        Throw New TimeoutException("No window " & pattern)
    End Function

    'Focuses the window and sends keys: Return answers a message box's first button, Tab Return its second
    Friend Sub subAnswer(ByVal pattern As String, ByVal keys As String)
        ' --sync waits until the window has focus before the keys are sent, so they cannot reach
        ' another window.
        funcRun("xdotool", "windowfocus --sync " & funcFindWindow(pattern) & " key " & keys)
    End Sub

    Friend Sub subClick(ByVal pattern As String)
        ' The pointer goes 8 pixels in from the matched window's top-left corner, and a left click
        ' is made there.
        funcRun("xdotool", "mousemove --window " & funcFindWindow(pattern) & " 8 8 click 1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each proc As Process In listProcesses
            ' Killing first and then waiting makes sure each process has ended before the folder
            ' holding its files is deleted.
            If Not proc.HasExited Then proc.Kill()
            proc.WaitForExit()
        Next
        ' Runs last, after every process has exited.
        funcRun("rm", "-rf """ & Root & """")
    End Sub

End Class

''' <summary>
''' The running-program check at start and the removal, on the built program.
''' </summary>
Public Class RemovalTests

    ''' <summary>
    ''' Both key prefixes end in a backslash, so a subkey name is appended directly.
    ''' </summary>
    Private Const Uninstall As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"
    Private Const Uninstall64 As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\"
    Private Const Guid As String = "{8F899627-1EA1-484D-91EA-7B22C05358DB}"

    'Remove, confirm, then answer the download prompt at the end
    Private Shared Sub subRemove(ByVal child As ChildProgram, ByVal downloadKeys As String)
        ' Each step waits up to about 30 seconds for its window before it acts.
        child.subClick("^Remove TC2000v7")
        child.subAnswer("^Confirm Removal$", "Return")
        child.subAnswer("^TC Removal Complete$", downloadKeys)
    End Sub

    <Fact>
    Public Sub RunningCheck_YesEndsTheChartingProgramAndTheMainWindowOpens()
        Using child As New ChildProgram()
            Dim telechart As Process = child.funcStartTeleChart()
            Dim program As Process = child.funcStart()

            ' The first button must end the running copy of sleep and then let the main window
            ' open.
            child.subAnswer("^TC2000v7/TeleChart is Running$", "Return")

            ' WaitForExit returns False after 20 seconds, which fails the assertion.
            Assert.True(telechart.WaitForExit(20000))
            ' Throws if the main window never appears.
            child.funcFindWindow("^TC2000v7/Telechart Remover$")
            Assert.False(program.HasExited)
        End Using
    End Sub

    <Fact>
    Public Sub RunningCheck_NoEndsTheRemoverBeforeAnythingIsLogged()
        Using child As New ChildProgram()
            Dim telechart As Process = child.funcStartTeleChart()
            Dim program As Process = child.funcStart()

            ' The second button must end the remover and leave the charting process alone.
            child.subAnswer("^TC2000v7/TeleChart is Running$", "Tab Return")

            Assert.True(program.WaitForExit(20000))
            Assert.False(telechart.HasExited)
            ' The log lives inside TC Settings, so the folder's absence shows that nothing was
            ' logged or backed up.
            Assert.False(Directory.Exists(Path.Combine(child.Desktop, "TC Settings")))
        End Using
    End Sub

    <Fact>
    Public Sub Remove_BacksUpRenamesAndRemovesKeysAndShortcuts_ThenOpensTheDownloadPage()
        Using child As New ChildProgram()
            ' StockFinder must be removed and Other kept, which shows that only the named keys are
            ' deleted.
            child.subSetRegValue("CurrentUser", "Software\VB and VBA Program Settings\StockFinder", "a", "b")
            child.subSetRegValue("CurrentUser", "Software\VB and VBA Program Settings\Other", "a", "b")
            ' The "Other" uninstall key is the control that must survive.
            For Each key As String In {Uninstall & Guid, Uninstall & "TeleChart", Uninstall & "Other", _
                                       "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\TeleChart.exe"}
                child.subSetRegValue("LocalMachine", key, "a", "b")
            Next
            ' Three named shortcuts must go. Other.lnk must stay.
            For Each shortcut As String In {"TeleChart.lnk", "TC2000 v7.lnk", "TeleChart 2005.lnk", "Other.lnk"}
                File.WriteAllText(Path.Combine(child.Desktop, shortcut), "")
            Next
            Dim program As Process = child.funcStart()

            ' Return takes the first button at the end prompt, and the test then expects the
            ' download line in the program's output.
            subRemove(child, "Return")

            Assert.True(program.WaitForExit(30000))
            ' Output is read only after the exit wait, so it is complete.
            Assert.Contains("iexplore.exe stand-in: http://www.vendor.example/TeleChartinstall", child.Output)
            ' Single fails unless the removal made exactly one backup folder.
            Dim backup As String = Directory.GetDirectories(Path.Combine(child.Desktop, "TC Settings")).Single()
            Assert.True(File.Exists(Path.Combine(backup, "Scans", "a.txt")))
            Assert.True(File.Exists(Path.Combine(backup, "FKeyRegSettings.txt")))
            ' With no TeleChartOld present, the install folder must be renamed to exactly that
            ' name.
            Assert.Equal({"TeleChartOld"}, Directory.GetDirectories(child.Install).Select(Function(d) Path.GetFileName(d)))
            Assert.False(Directory.Exists(child.funcRegFolder("CurrentUser", KeyTeleChart)))
            Assert.False(Directory.Exists(child.funcRegFolder("CurrentUser", "Software\VB and VBA Program Settings\StockFinder")))
            Assert.True(Directory.Exists(child.funcRegFolder("CurrentUser", "Software\VB and VBA Program Settings\Other")))
            Assert.False(Directory.Exists(child.funcRegFolder("LocalMachine", Uninstall & Guid)))
            Assert.False(Directory.Exists(child.funcRegFolder("LocalMachine", Uninstall & "TeleChart")))
            Assert.False(Directory.Exists(child.funcRegFolder("LocalMachine", "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\TeleChart.exe")))
            Assert.True(Directory.Exists(child.funcRegFolder("LocalMachine", Uninstall & "Other")))
            ' The log sits in the TC Settings subfolder, so only Other.lnk is left among the
            ' desktop's files.
            Assert.Equal({"Other.lnk"}, Directory.GetFiles(child.Desktop).Select(Function(f) Path.GetFileName(f)))
            Assert.Contains("Info: Removal Process Complete", child.LogText)
        End Using
    End Sub

    <Fact>
    Public Sub Remove_WithTeleChartOldPresent_RenamesToTimestampedName()
        Using child As New ChildProgram()
            ' An existing TeleChartOld forces the rename to a timestamped name.
            Directory.CreateDirectory(Path.Combine(child.Install, "TeleChartOld"))
            Dim program As Process = child.funcStart()

            subRemove(child, "Tab Return")

            Assert.True(program.WaitForExit(30000))
            Dim renamed As String = Directory.GetDirectories(child.Install, "TeleChartOld_*").Single()
            ' The suffix has the form MM-dd-yyyy_HHmm, for example TeleChartOld_01-02-2026_0905.
            Assert.Matches("TeleChartOld_\d\d-\d\d-\d{4}_\d{4}$", renamed)
            ' User\flags.cus shows that the renamed folder is the install that funcMakeInstall
            ' built.
            Assert.True(File.Exists(Path.Combine(renamed, "User", "flags.cus")))
            Assert.False(Directory.Exists(Path.Combine(child.Install, "TeleChart")))
            ' Tab Return declines the download, so nothing from the stubs appears in the output.
            Assert.DoesNotContain("stand-in", child.Output)
        End Using
    End Sub

    <Fact>
    Public Sub Remove_WhenRenameFails_NoAbortsAndLeavesTheRegistry()
        Using child As New ChildProgram()
            ' A file, not a folder, at TeleChartOld makes the rename fail.
            File.WriteAllText(Path.Combine(child.Install, "TeleChartOld"), "a file in the way")
            Dim program As Process = child.funcStart()

            child.subClick("^Remove TC2000v7")
            child.subAnswer("^Confirm Removal$", "Return")
            ' The second button at the failure prompt ends the removal.
            child.subAnswer("^Unable to rename TeleChart folder", "Tab Return")

            Assert.True(program.WaitForExit(30000))
            Assert.Contains("Info: Could Not Rename TeleChart Folder. Removal Aborted", child.LogText)
            ' The abort comes before removal starts, so the registry and the install must be left
            ' as they were.
            Assert.DoesNotContain("Removal Process Started", child.LogText)
            Assert.True(Directory.Exists(child.funcRegFolder("CurrentUser", KeyTeleChart & "\Files")))
            Assert.True(Directory.Exists(Path.Combine(child.Install, "TeleChart")))
        End Using
    End Sub

    <Fact>
    Public Sub Remove_OnA64BitSystem_RemovesTheWow6432NodeUninstallKeys()
        Using child As New ChildProgram()
            ' The test expects the log to report a 64-bit system once this user-hive key exists.
            child.subSetRegValue("CurrentUser", "SOFTWARE\Wow6432Node", "a", "b")
            For Each key As String In {Uninstall & Guid, Uninstall64 & Guid, Uninstall64 & "TeleChart"}
                child.subSetRegValue("LocalMachine", key, "a", "b")
            Next
            Dim program As Process = child.funcStart()

            subRemove(child, "Tab Return")

            Assert.True(program.WaitForExit(30000))
            Assert.False(Directory.Exists(child.funcRegFolder("LocalMachine", Uninstall64 & Guid)))
            Assert.False(Directory.Exists(child.funcRegFolder("LocalMachine", Uninstall64 & "TeleChart")))
            ' The plain uninstall key under the same GUID must stay, so on 64-bit only the
            ' Wow6432Node keys are removed.
            Assert.True(Directory.Exists(child.funcRegFolder("LocalMachine", Uninstall & Guid)))
            Assert.Contains("Info: Is OS 64bit? - True", child.LogText)
        End Using
    End Sub

End Class
