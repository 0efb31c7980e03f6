Imports Microsoft.Office.Core

Public Class StartTests

    Public Sub New()
        AddIn.Start()
    End Sub

    ' A start in a fresh application domain and add-in, with no settings or with those that the last one's
    ' configuration window saved; what it shows comes back as text. Then the user signs in as jane there.
    Private Shared Function StartAnew(ByVal saved As Boolean) As String
        Dim domain As AppDomain = AppDomain.CreateDomain("start", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' DoCallBack runs a shared method with no arguments in the other domain, so its inputs and
        ' its result travel through that domain's data slots.
        domain.SetData("saved", saved)
        domain.SetData("port", AddIn.Port)
        domain.DoCallBack(AddressOf Start)
        Return CStr(domain.GetData("shown"))
    End Function

    Private Shared Sub Start()
        ' When saved is False, General.initSettings is called before the host starts, so the
        ' add-in starts without the settings an earlier run stored.
        If Not CBool(AppDomain.CurrentDomain.GetData("saved")) Then General.initSettings()
        Dim host As New OutlookStandIn.OutlookHost("")
        host.Start()
        ' The folders the add-in made are read from under the folder that GetFolder returns for
        ' "(*)".
        Dim root As Microsoft.Office.Interop.Outlook.MAPIFolder = GetFolder(host.Inbox, "(*)")
        Dim shown As New List(Of String)
        For Each folder As Microsoft.Office.Interop.Outlook.MAPIFolder In root.Folders
            shown.Add(folder.Name & "=" & folder.WebViewURL)
        Next
        For Each bar As CommandBar In host.Application.ActiveExplorer().CommandBars
            For Each button As CommandBarButton In bar.Controls
                shown.Add(button.Caption)
            Next
        Next
        ' The last line records the window's visibility, the timer's state and the signed-in UID.
        shown.Add("window " & configurationWindow.Visible & ", timer " & configurationWindow.TimerControl.Enabled & ", user " & userUID)
        AppDomain.CurrentDomain.SetData("shown", String.Join(vbLf, shown))
        ' Filling and saving as jane here leaves her settings stored, which the next
        ' StartAnew(True) starts from.
        AddIn.Fill("localhost:" & CInt(AppDomain.CurrentDomain.GetData("port")), "workflow", "jane", "secret")
    End Sub

    <Fact>
    Public Sub StartWithoutSettingsMakesTheFoldersAndButtonsAndOpensTheConfiguration()
        ' Without settings, all seven folders have empty web view URLs, the command bar has three
        ' buttons, the configuration window is open, the timer is off and there is no user.
        Assert.Equal("A. New Case=" & vbLf & "B. Inbox=" & vbLf & "C. Draft=" & vbLf & "D. Participated=" & vbLf & "E. Unassigned=" & vbLf & "F. Paused=" & vbLf & "Autopilot=" & vbLf &
                     "About" & vbLf & "Configuration" & vbLf & "Autopilot" & vbLf & "window True, timer False, user ", StartAnew(False))
    End Sub

    <Fact>
    Public Sub StartWithSavedSettingsSignsInAndSetsTheWebViews()
        StartAnew(False)
        Dim shown As String = StartAnew(True)
        Assert.Contains("B. Inbox=http://localhost:" & AddIn.Port & "/sysworkflow/en/neoclassic/N_InOutlook/services/rest?method=openCasesList&userUID=" & Valtafen.Encrypt("9f8e7d6c5b4a39281706f5e4d3c2b1a0", Valtafen.Key) & "&type=todo&ecm=0", shown)
        Assert.EndsWith("window False, timer True, user 9f8e7d6c5b4a39281706f5e4d3c2b1a0", shown)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersion()
        AddIn.TakeMessages()
        AddIn.Run(Sub() PMAboutControlButton.Execute())
        Dim messages As String() = AddIn.TakeMessages()
        Assert.Single(messages)
        Assert.StartsWith("About: ", messages(0))
        Assert.EndsWith(" v.1.2", messages(0))
    End Sub

    <Fact>
    Public Sub ConfigurationOpensFromTheCommandBarAndTheRibbonWithTheCurrentSettings()
        Dim ribbon As mainRibbon = CType(AddIn.Host.Ribbons.Single(), mainRibbon)
        ' The command-bar button and the ribbon button go through the same checks.
        For Each press As Action In New Action() {AddressOf PMConfigControlButton.Execute, AddressOf ribbon.buttonConfiguration.PerformClick}
            AddIn.Run(Sub()
                          configurationWindow.Hide()
                          ' The window is hidden and its server box blanked first, so the
                          ' assertions prove that opening it refills the box from the current
                          ' settings and stops the timer.
                          configurationWindow.TextBoxServer.Text = ""
                          press()
                      End Sub)
            Assert.True(configurationWindow.Visible)
            Assert.Equal(server, configurationWindow.TextBoxServer.Text)
            Assert.Equal(username, configurationWindow.TextBoxUsername.Text)
            Assert.False(configurationWindow.TimerControl.Enabled)
        Next
        ' Cancel hides the window again.
        AddIn.Run(Sub() configurationWindow.ButtonCancel.PerformClick())
    End Sub
End Class
