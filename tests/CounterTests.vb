''' <summary>
''' Checks the timer-driven counter, which on each tick asks the server for the user's case counts
''' and writes them into folder names such as "B. Inbox (1)". A server error, or a reply with no
''' status, shows one message and disables the timer. A reply that is not XML does not stop the
''' counter for good. An unreachable server opens the configuration window, and the counter resumes
''' once the window is cancelled. When credStamp is more than thirty minutes old, a tick signs in
''' again and rewrites the web view URLs.
''' </summary>
Public Class CounterTests

    Public Sub New()
        AddIn.Start()
        AddIn.SignIn("jane", "secret")
        AddIn.TakeMessages()
    End Sub

    <Fact>
    Public Sub EachTickPutsTheNewCasesOnTheFolders()
        AddIn.TickUntil(Function() AddIn.Folder("B. Inbox").Name = "B. Inbox (1)" And AddIn.Folder("C. Draft").Name = "C. Draft (0)")
        Assert.Empty(AddIn.TakeMessages())
    End Sub

    <Fact>
    Public Sub AServerErrorIsShownAndStopsTheCounter()
        ' An unknown userUID makes the server answer with an error instead of counts.
        AddIn.Run(Sub() userUID = "unknown")
        Try
            AddIn.TickUntil(Function() AddIn.Messages.Count > 0)
            Assert.Equal({"An error ocurred: Unknown user."}, AddIn.TakeMessages())
            AddIn.WaitFor(Function() Not configurationWindow.TimerControl.Enabled)
        Finally
            ' A valid sign-in is restored even if an assertion failed, so the next test starts
            ' from a working user.
            AddIn.SignIn("jane", "secret")
        End Try
    End Sub

    <Fact>
    Public Sub AReplyWithoutStatusStopsTheCounterAndOneThatIsNoXmlDoesNotStopItForGood()
        Try
            AddIn.Run(Sub() server = AddIn.ServerAnswering("<html><body>Welcome</body></html>"))
            AddIn.TickUntil(Function() AddIn.Messages.Count > 0)
            Assert.Equal({"An error ocurred: Unknow error."}, AddIn.TakeMessages())
            AddIn.WaitFor(Function() Not configurationWindow.TimerControl.Enabled)
            ' The window itself stays enabled while the timer is stopped.
            Assert.True(configurationWindow.Enabled)

            ' The server's answer count is noted first, so the wait below ends only once the
            ' non-XML reply has actually been served.
            Dim answers As Integer = AddIn.Answers
            AddIn.Run(Sub() server = AddIn.ServerAnswering("Service unavailable"))
            AddIn.TickUntil(Function() AddIn.Answers > answers)
            AddIn.Run(Sub()
                          server = "localhost:" & AddIn.Port
                          ' The name is reset first, so seeing "(1)" proves that a later tick
                          ' renamed the folder again.
                          AddIn.Folder("B. Inbox").Name = "B. Inbox"
                      End Sub)
            AddIn.TickUntil(Function() AddIn.Folder("B. Inbox").Name = "B. Inbox (1)")
            Assert.Empty(AddIn.TakeMessages())
        Finally
            AddIn.SignIn("jane", "secret")
        End Try
    End Sub

    <Fact>
    Public Sub AnUnreachableServerOpensTheConfigurationAndTheCounterResumesAfterIt()
        ' The test runs in its own application domain, so the add-in starts there from the saved
        ' settings.
        AppDomain.CreateDomain("start", Nothing, AppDomain.CurrentDomain.SetupInformation).DoCallBack(AddressOf LoseTheServerAfterAStart)
    End Sub

    ' In a domain of its own, after a start with the saved settings: the configuration window has never been shown.
    Private Shared Sub LoseTheServerAfterAStart()
        AddIn.Start()
        Assert.False(configurationWindow.Visible)
        ' The test treats port 1 on localhost as a server it cannot reach.
        AddIn.Run(Sub() server = "localhost:1")
        AddIn.TickUntil(Function() configurationWindow.Visible)
        AddIn.Run(Sub()
                      server = "localhost:" & AddIn.Port
                      AddIn.Folder("B. Inbox").Name = "B. Inbox"
                      configurationWindow.ButtonCancel.PerformClick()
                  End Sub)
        AddIn.TickUntil(Function() AddIn.Folder("B. Inbox").Name = "B. Inbox (1)")
    End Sub

    <Fact>
    Public Sub AfterThirtyMinutesTheUserIsSignedInAgainAndTheWebViewsRenewed()
        Dim url As String = AddIn.Folder("C. Draft").WebViewURL
        ' Blanking the URL and then waiting for one counted tick shows that an ordinary tick
        ' leaves the web views alone.
        AddIn.Run(Sub() AddIn.Folder("C. Draft").WebViewURL = "")
        AddIn.TickUntil(Function() AddIn.Folder("C. Draft").Name.StartsWith("C. Draft ("))
        Assert.Equal("", AddIn.Folder("C. Draft").WebViewURL)
        ' 1,800,001 ms is one millisecond more than 30 × 60 × 1000, so the stamp now reads as just
        ' over thirty minutes old.
        AddIn.Run(Sub() credStamp -= 1800001)
        AddIn.TickUntil(Function() AddIn.Folder("C. Draft").WebViewURL = url)
        ' The new credStamp is in milliseconds since 1970 and must be less than 60,000 ms (one
        ' minute) old, so it was reset on the re-sign-in.
        Assert.True(credStamp > DateTime.UtcNow.Subtract(New DateTime(1970, 1, 1)).TotalMilliseconds - 60000)
    End Sub

    <Fact>
    Public Sub TheFoldersWebViewsShowTheUsersLists()
        Dim client As New Net.WebClient()
        Dim todo As String = client.DownloadString(AddIn.Folder("B. Inbox").WebViewURL)
        Assert.Contains("Purchase request #5", todo)
        ' The Inbox list shows case #5 but not case #1. The start list offers "Purchase request"
        ' but not "Support ticket".
        Assert.DoesNotContain("Purchase request #1", todo)
        Dim start As String = client.DownloadString(AddIn.Folder("A. New Case").WebViewURL)
        Assert.Contains("Purchase request", start)
        Assert.DoesNotContain("Support ticket", start)
    End Sub
End Class
