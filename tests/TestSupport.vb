''' <summary>
''' What the tests share: a fake install of the charting program, the program's own default form
''' instances, and answers to its message boxes.
''' </summary>
Friend Module TestSupport

    Friend ReadOnly DataFolders() As String = _
        {"WLDefs", "CustTemplates", "PersonalNotes", "Layouts", "Trendlines", "UserLists", "UserCritData", "Scans"}

    Friend Const KeyTeleChart As String = "Software\VB and VBA Program Settings\TeleChart"

    'The default form instances that the program's own code uses
    Friend ReadOnly Property Forms() As TC_Remover.My.MyProject.MyForms
        Get
            Return TC_Remover.My.MyProject.Forms
        End Get
    End Property

    'Makes <root>\TeleChart\User with the eight data folders and flags.cus, and returns the user
    'folder. The program reads user\data but restores into User\Data: links make both one folder.
    Friend Function funcMakeInstall(ByVal root As String) As String
        Dim userFolder As String = Path.Combine(root, "TeleChart", "User")
        For Each folder As String In DataFolders
            Directory.CreateDirectory(Path.Combine(userFolder, "Data", folder))
            File.WriteAllText(Path.Combine(userFolder, "Data", folder, "a.txt"), folder & " installed")
        Next
        File.WriteAllText(Path.Combine(userFolder, "flags.cus"), "flags installed")
        funcRun("ln", "-s User """ & Path.Combine(root, "TeleChart", "user") & """")
        funcRun("ln", "-s Data """ & Path.Combine(userFolder, "data") & """")
        Return userFolder
    End Function

    Friend Function funcRun(ByVal fileName As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(fileName, arguments) With _
            {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using proc As Process = Process.Start(info)
            Dim output As String = proc.StandardOutput.ReadToEnd()
            proc.WaitForExit()
            Return output
        End Using
    End Function

End Module

''' <summary>
''' Answers the message boxes that the program shows in this process, in order, by clicking the
''' button with the given text, and records their captions.
''' </summary>
Friend Class MessageBoxAnswers
    Implements IDisposable

    Private WithEvents timerAnswer As New Timer With {.Interval = 100}
    Private ReadOnly queueAnswers As Queue(Of String)
    Private ReadOnly listAnswered As New List(Of Form)
    Friend ReadOnly Captions As New List(Of String)

    Friend Sub New(ByVal ParamArray answers() As String)
        queueAnswers = New Queue(Of String)(answers)
        timerAnswer.Start()
    End Sub

    Private Sub timerAnswer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerAnswer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name = "MessageBoxForm" AndAlso Not listAnswered.Contains(box) _
                AndAlso queueAnswers.Count > 0 Then
                listAnswered.Add(box)
                Captions.Add(box.Text)
                Dim answer As String = queueAnswers.Dequeue()
                box.Controls.OfType(Of Button).First(Function(b) b.Text = answer).PerformClick()
                Return
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timerAnswer.Dispose()
    End Sub

End Class

''' <summary>
''' Base of the tests that run the program's forms in this process. The test command gives this
''' process a scratch HOME (desktop and user registry) and MONO_REGISTRY_PATH; each test starts
''' on a fresh install with function keys F2 and F3, and no backups.
''' </summary>
Public MustInherit Class ProgramInThisProcess
    Implements IDisposable

    Protected ReadOnly SettingsFolder As String = _
        Path.Combine(Environment.GetEnvironmentVariable("HOME"), "Desktop", "TC Settings")
    Protected ReadOnly UserFolder As String

    Protected Sub New()
        Dim root As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "inst")
        funcRun("rm", "-rf """ & root & """ """ & SettingsFolder & """")
        UserFolder = funcMakeInstall(root)
        Registry.CurrentUser.DeleteSubKeyTree(KeyTeleChart, False)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyTeleChart & "\Files")
            key.SetValue("UserPath", UserFolder)
        End Using
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyTeleChart & "\Settings/FKey")
            key.SetValue("F2", "IBM")
            key.SetValue("F3", "MSFT")
        End Using
    End Sub

    Protected ReadOnly Property LogText() As String
        Get
            Return File.ReadAllText(Path.Combine(SettingsFolder, "TC Remover Log.html"))
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each openForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            openForm.Close()
            openForm.Dispose()
        Next
        'Lets the closed windows leave the display before another program's windows are clicked
        Application.DoEvents()
    End Sub

End Class
