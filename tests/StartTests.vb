''' <summary>
''' The start (formMain_Load): title, build number, log, and the buttons' texts with and without
''' an install.
''' </summary>
Public Class StartTests
    Inherits ProgramInThisProcess

    <Fact>
    Public Sub Start_WithInstall_ShowsUsageTipsAndLogsTheStart()
        Dim main As TC_Remover.formMain = Forms.formMain
        main.Show()

        Assert.Equal("TC2000v7/Telechart Remover", main.Text)
        ' The label shows "Build " followed by the assembly's full four-part version.
        Assert.Equal("Build " & main.GetType().Assembly.GetName().Version.ToString(), main.labelVersion.Text)
        Assert.Equal("Usage", main.tooltipSettings.ToolTipTitle)
        Assert.Contains("create or restore", main.tooltipSettings.GetToolTip(main.buttonSettings))
        Assert.Equal("Usage", main.tooltipRemoveButton.ToolTipTitle)
        Assert.Equal("Settings for TC2000v7 or TeleChart", main.buttonSettings.Text)
        Assert.Contains("Info: TC Remover has started", LogText)
    End Sub

    <Fact>
    Public Sub Start_WithoutInstall_WarnsAndSettingsClickDoesNothing()
        ' Deleting the whole key removes UserPath, which gives a start with no install.
        Registry.CurrentUser.DeleteSubKeyTree(KeyTeleChart)
        Dim main As TC_Remover.formMain = Forms.formMain
        main.Show()

        Assert.Equal("Settings Not Available", main.buttonSettings.Text)
        Assert.Equal(Color.DarkRed, main.buttonSettings.ForeColor)
        Assert.Equal("WARNING", main.tooltipRemoveButton.ToolTipTitle)
        Assert.Contains("No backup can be made", main.tooltipRemoveButton.GetToolTip(main.buttonRemove))

        ' The click must do nothing: the main window stays, and no settings form opens.
        main.buttonSettings.PerformClick()
        Assert.True(main.Visible)
        Assert.Empty(Application.OpenForms.OfType(Of TC_Remover.formSettings))
    End Sub

End Class
