Imports Mail = Microsoft.Office.Interop.Outlook

Public Class AutopilotTests

    ''' <summary>
    ''' Each test starts the add-in and then drops the messages the start left, so every later
    ''' TakeMessages call sees only what that test caused.
    ''' </summary>
    Public Sub New()
        AddIn.Start()
        AddIn.TakeMessages()
    End Sub

    ''' <summary>
    ''' Returns the choices of one combo-box column in the autopilot grid. Column 0 holds the
    ''' folders under "Autopilot", column 1 the task names and column 2 the IDs that Save stores.
    ''' </summary>
    Private Shared Function Items(ByVal column As Integer) As String()
        Return CType(autopilotWindow.AutopilotDataGridView.Columns(column), DataGridViewComboBoxColumn).Items.Cast(Of String)().ToArray()
    End Function

    <Fact>
    Public Sub TheSetupWindowMapsAnAutopilotFolderToATaskTheUserCanStart()
        AddIn.SignIn("admin", "admin")
        ' With no subfolder under "Autopilot" yet, the button opens no window and gives exactly
        ' one message, asking for a folder to be created.
        AddIn.Run(Sub() PMAutopilotControlButton.Execute())
        Dim messages As String() = AddIn.TakeMessages()
        Assert.Single(messages)
        Assert.StartsWith("inOutlook: Please create a new folder in the """, messages(0))
        Assert.EndsWith("/Autopilot"" folder.", messages(0))

        AddIn.Run(Sub()
                      AddIn.Folder("Autopilot").Folders.Add("Invoices")
                      PMAutopilotControlButton.Execute()
                  End Sub)
        Assert.True(autopilotWindow.Visible)
        ' Opening the autopilot window stops the counter's timer, and saving starts it again.
        Assert.False(configurationWindow.TimerControl.Enabled)
        Assert.Equal({"Invoices"}, Items(0))
        ' The task and ID choices are sorted before comparing, so the order in which the grid
        ' offers them does not matter.
        Assert.Equal({"Purchase request", "Support ticket"}, Items(1).OrderBy(Function(t) t))
        Assert.Equal({"11112222333344445555666677778888", "88887777666655554444333322221111"}, Items(2).OrderBy(Function(t) t))
        AddIn.Run(Sub()
                      autopilotWindow.AutopilotDataGridView.Rows.Add("Invoices", "Support ticket")
                      autopilotWindow.ButtonSave.PerformClick()
                  End Sub)
        ' The mapping is keyed by folder name and its value is "folder|ID". Here the ID is the one
        ' the window pairs with "Support ticket", even though the row only named the task.
        Assert.Equal("Invoices|88887777666655554444333322221111", autopilotData("Invoices"))
        Assert.False(autopilotWindow.Visible)
        Assert.True(configurationWindow.TimerControl.Enabled)
        AddIn.Run(Sub() PMAutopilotControlButton.Execute())
        ' Reopening the window rebuilds the row from the saved mapping, with the ID cell filled
        ' in.
        Assert.Equal({"Invoices", "Support ticket", "88887777666655554444333322221111"}, autopilotWindow.AutopilotDataGridView.Rows(0).Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))
        AddIn.Run(Sub() autopilotWindow.ButtonCancel.PerformClick())
        Assert.False(autopilotWindow.Visible)

        ' A user who cannot start cases gets only a message and no window.
        AddIn.SignIn("guest", "guest")
        AddIn.Run(Sub() PMAutopilotControlButton.Execute())
        Assert.Equal({"inOutlook: The user cannot start a new case."}, AddIn.TakeMessages())
    End Sub

    <Fact>
    Public Sub MailsInAMappedFolderBecomeCasesAndAreMovedToProcessedEmails()
        AddIn.SignIn("admin", "admin")
        Dim orders As Mail.MAPIFolder = Nothing
        AddIn.Run(Sub()
                      orders = AddIn.Folder("Autopilot").Folders.Add("Orders")
                      For Each subject As String In {"First order", "Order for Müller & Sons", "Third order"}
                          Dim mail As Mail._MailItem = orders.Items.Add()
                          mail.SenderEmailAddress = "bob@example.com"
                          mail.Subject = subject
                          mail.Body = "Please send it."
                      Next
                      ' The mapping is written directly, without the window, using the first ID.
                      autopilotData("Orders") = "Orders|11112222333344445555666677778888"
                  End Sub)
        ' A single run of AutoPilot moves every mail out of the mapped folder at once, before any
        ' case shows up in the counts.
        AddIn.Run(AddressOf AutoPilot) ' a tick's run
        Assert.Equal(0, orders.Items.Count)
        ' The Inbox count reaches 5 only after the ticks have picked up the new cases.
        AddIn.TickUntil(Function() AddIn.Folder("B. Inbox").Name = "B. Inbox (5)")
        Dim processed As Mail.MAPIFolder = AddIn.Folder("Autopilot").Folders("Processed Emails")
        ' Each mail arrives in "Processed Emails" marked as read, and the mails keep their
        ' original order.
        Assert.Equal({"First order", "Order for Müller & Sons", "Third order"}, processed.Items.Cast(Of Mail._MailItem)().Where(Function(m) Not m.UnRead).Select(Function(m) m.Subject))
        Dim todo As String = New Net.WebClient().DownloadString(AddIn.Folder("B. Inbox").WebViewURL)
        Assert.Contains("First order (bob@example.com)", todo)
        ' The list page shows each case as "subject (sender)" and HTML-escapes the ampersand in
        ' the subject.
        Assert.Contains("Order for Müller &amp; Sons (bob@example.com)", todo)
        Assert.Empty(AddIn.TakeMessages())
    End Sub
End Class
