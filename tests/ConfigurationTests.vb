''' <summary>
''' Covers the configuration window's Save and Cancel paths. Save checks the required fields one by
''' one, signs in against the test server, and only on success stores the settings, sets each
''' folder's web view and restarts the counter timer. A failed sign-in leaves the current user, the
''' saved settings and the web views as they were, and the window stays open. Cancel and Close both
''' only hide the window and leave the timer running.
''' </summary>
Public Class ConfigurationTests

    Public Sub New()
        AddIn.Start()
        AddIn.TakeMessages()
    End Sub

    <Fact>
    Public Sub SaveAsksForEachRequiredField()
        Dim address As String = "localhost:" & AddIn.Port
        ' Each call blanks one field, in the order server, workspace, username, and each one
        ' yields its own message in that same order.
        AddIn.Save("", "workflow", "jane", "secret")
        AddIn.Save(address, "", "jane", "secret")
        AddIn.Save(address, "workflow", "", "secret")
        Assert.Equal({"inOutlook: The ""Server"" is required.", "inOutlook: The ""Workspace"" is required.", "inOutlook: The ""Username"" is required."}, AddIn.TakeMessages())
        ' When validation fails, the window stays open for the user to correct the fields.
        Assert.True(configurationWindow.Visible)
    End Sub

    <Fact>
    Public Sub SaveWithAWrongPasswordShowsTheServersMessageAndChangesNothing()
        AddIn.SignIn("jane", "secret")
        ' The Inbox URL is captured while signed in as jane, so it can be compared after the
        ' failed save.
        Dim url As String = AddIn.Folder("B. Inbox").WebViewURL
        AddIn.Save("localhost:" & AddIn.Port, "workflow", "admin", "wrong")
        Assert.Equal({"An error ocurred: Wrong password."}, AddIn.TakeMessages())
        Assert.Equal("jane", username)
        Assert.Equal("jane", Global.inOutlook.My.MySettings.Default.username)
        Assert.Equal(url, AddIn.Folder("B. Inbox").WebViewURL)
        Assert.True(configurationWindow.Visible)
    End Sub

    <Fact>
    Public Sub SaveSignsInStoresTheSettingsAndSetsTheWebViews()
        AddIn.SignIn("jane", "secret")
        AddIn.Save("localhost:" & AddIn.Port, "workflow", "admin", "admin")
        Assert.Empty(AddIn.TakeMessages())
        ' After a good save, userUID holds the UID the server returned for admin.
        Assert.Equal("4a1b2c3d4e5f60718293a4b5c6d7e8f9", userUID)
        Assert.Equal("admin", Global.inOutlook.My.MySettings.Default.username)
        ' The stored password is not the plain text that was typed.
        Assert.NotEqual("admin", Global.inOutlook.My.MySettings.Default.password)
        Assert.Equal("localhost:" & AddIn.Port, Global.inOutlook.My.MySettings.Default.server)
        Dim rest As String = "http://localhost:" & AddIn.Port & "/sysworkflow/en/neoclassic/N_InOutlook/services/rest?method="
        ' Every web view URL carries the userUID encrypted with Valtafen. Folders differ only in
        ' the method and type parameters.
        Dim user As String = "&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key)
        Assert.Equal(rest & "openStartCase" & user & "&type=startCase&ecm=0", AddIn.Folder("A. New Case").WebViewURL)
        Assert.Equal(rest & "openCasesList" & user & "&type=paused&ecm=0", AddIn.Folder("F. Paused").WebViewURL)
        Assert.True(AddIn.Folder("F. Paused").WebViewOn)
        Assert.False(configurationWindow.Visible)
        Assert.True(configurationWindow.TimerControl.Enabled)
    End Sub

    <Fact>
    Public Sub CancelAndClosingHideTheWindowAndTheCounterGoesOn()
        AddIn.SignIn("jane", "secret")
        AddIn.Run(Sub()
                      ShowConfigurationForm()
                      configurationWindow.ButtonCancel.PerformClick()
                  End Sub)
        Assert.False(configurationWindow.Visible)
        Assert.True(configurationWindow.TimerControl.Enabled)
        AddIn.Run(Sub()
                      ShowConfigurationForm()
                      configurationWindow.Close()
                  End Sub)
        Assert.False(configurationWindow.Visible)
        Assert.True(configurationWindow.TimerControl.Enabled)
    End Sub
End Class
