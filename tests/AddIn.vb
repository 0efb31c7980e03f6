Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports Mail = Microsoft.Office.Interop.Outlook

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The add-in as the stand-in Outlook loads it, signed in to the stand-in server, with its windows on one
' thread of their own, as in Outlook. Message boxes are closed as they open; their title and text are kept.
Friend Class AddIn
    Public Shared Port As Integer
    Public Shared Host As OutlookStandIn.OutlookHost
    ''' <summary>
    ''' Filled by the closer thread with "title: text" of each message box, and drained by
    ''' TakeMessages.
    ''' </summary>
    Public Shared ReadOnly Messages As New ConcurrentQueue(Of String)
    ''' <summary>
    ''' A hidden form owned by the UI thread. Its handle is what Run invokes on.
    ''' </summary>
    Private Shared uiForm As Form

    ' Each test class calls it first; the first call starts all.
    Public Shared Sub Start()
        ' The assembly attribute turns off parallel test runs, so test classes reach this check
        ' one after another.
        If Host IsNot Nothing Then Exit Sub
        Port = FreePort()
        ' Workspace "workflow" and data.xml must match what SaveSettings and SignIn send. The data
        ' file is looked up relative to the current directory.
        Call New WorkflowServer.Server("workflow", "data.xml").Start(Port)

        Dim ready As New ManualResetEvent(False)
        Dim ui As New Thread(Sub()
                                 uiForm = New Form()
                                 ' Reading Handle creates the form's handle on this thread, which
                                 ' Invoke needs before the form is ever shown.
                                 Dim handle As IntPtr = uiForm.Handle
                                 ready.Set()
                                 ' A message loop with no main form, so it runs until the process
                                 ' ends.
                                 Application.Run()
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ' Waits until uiForm exists, or Run would find it Nothing.
        ready.WaitOne()
        Dim closer As New Thread(AddressOf CloseMessageBoxes) With {.IsBackground = True}
        closer.Start()

        ' Runs on the UI thread so the add-in's forms are created there. Startup then signs in as
        ' jane/secret against the server just started.
        Run(Sub()
                SaveSettings(Port, "jane", "secret")
                Host = New OutlookStandIn.OutlookHost("")
                Host.Start()
            End Sub)
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 makes the system pick a free port. The probe is stopped at once, so the port is
        ' only free, not reserved.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
    End Function

    ' The address of a web server that is not the workflow server: it answers each request with the reply.
    Public Shared Function ServerAnswering(ByVal reply As String) As String
        Dim listener As New Net.HttpListener()
        Dim address As String = "localhost:" & FreePort()
        listener.Prefixes.Add("http://" & address & "/")
        listener.Start()
        Dim answering As New Thread(Sub()
                                        Do
                                            Dim response As Net.HttpListenerResponse = listener.GetContext().Response
                                            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(reply)
                                            response.OutputStream.Write(bytes, 0, bytes.Length)
                                            response.Close()
                                            ' Counts are shared by every such server and are
                                            ' raised only after the response is closed.
                                            Interlocked.Increment(Answers)
                                        Loop
                                    End Sub) With {.IsBackground = True}
        answering.Start()
        Return address
    End Function

    Public Shared Answers As Integer

    Public Shared Sub SaveSettings(ByVal port As Integer, ByVal user As String, ByVal password As String)
        ' The password is saved as given. Startup's unprotecting of "secret" throws because the
        ' text is not valid Base64, so the clear text is used.
        General.initSettings()
        With Global.inOutlook.My.MySettings.Default
            .server = "localhost:" & port
            .environment = "workflow"
            .username = user
            .password = password
            .Save()
        End With
    End Sub

    Public Shared Sub Run(ByVal action As Action)
        ' Invoke waits until the action has finished on the UI thread and rethrows any exception
        ' from it here.
        uiForm.Invoke(action)
    End Sub

    Private Shared Sub CloseMessageBoxes()
        ' Remembers boxes already queued, so a box whose close is still pending is not reported
        ' twice.
        Dim seen As New HashSet(Of Form)
        Do
            Thread.Sleep(50)
            Try
                ' OpenForms can change on the UI thread while it is copied. The resulting
                ' InvalidOperationException is swallowed and the scan is repeated 50 ms later.
                For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    ' Relies on the private type name and text field of Mono's Windows Forms
                    ' message box.
                    If box.GetType().Name = "MessageBoxForm" AndAlso seen.Add(box) Then
                        Messages.Enqueue(box.Text & ": " & CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        ' BeginInvoke closes the box on its own thread without making this thread
                        ' wait.
                        box.BeginInvoke(New Action(AddressOf box.Close))
                    End If
                Next
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Sub

    ' The messages shown since the last call.
    Public Shared Function TakeMessages() As String()
        Dim taken As New List(Of String)
        Dim message As String = Nothing
        ' Drains everything queued, including messages that arrive while the loop runs.
        Do While Messages.TryDequeue(message)
            taken.Add(message)
        Loop
        Return taken.ToArray()
    End Function

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Date.Now.AddSeconds(15)
        ' Polls every 50 ms for at most 15 seconds. The assertion then checks the condition once
        ' more, so a timeout fails the test.
        Do Until condition() Or Date.Now > deadline
            Thread.Sleep(50)
        Loop
        Assert.True(condition())
    End Sub

    ' Opens the configuration window, fills it and presses Save, as the user does.
    Public Shared Sub Save(ByVal server As String, ByVal workspace As String, ByVal user As String, ByVal password As String)
        Run(Sub()
                ShowConfigurationForm()
                Fill(server, workspace, user, password)
            End Sub)
    End Sub

    ' Fills the configuration window that stands open and presses Save.
    Public Shared Sub Fill(ByVal server As String, ByVal workspace As String, ByVal user As String, ByVal password As String)
        ' Touches the form's controls directly, so the caller must already be on the UI thread, as
        ' Save is through Run.
        configurationWindow.TextBoxServer.Text = server
        configurationWindow.TextBoxEnvironment.Text = workspace
        configurationWindow.TextBoxUsername.Text = user
        configurationWindow.TextBoxPassword.Text = password
        ' PerformClick runs the Save handler synchronously before Fill returns.
        configurationWindow.ButtonSave.PerformClick()
    End Sub

    Public Shared Sub SignIn(ByVal user As String, ByVal password As String)
        Save("localhost:" & Port, "workflow", user, password)
    End Sub

    ' Lets the configuration window's timer tick until the condition holds.
    Public Shared Sub TickUntil(ByVal condition As Func(Of Boolean))
        Run(Sub()
                ' A 100 ms interval makes the timer's work happen quickly while the condition is
                ' awaited.
                configurationWindow.TimerControl.Interval = 100
                configurationWindow.TimerControl.Enabled = True
            End Sub)
        Try
            WaitFor(condition)
        Finally
            ' Always resets the interval to 60000 ms, even when WaitFor fails, rather than
            ' restoring the earlier interval.
            Run(Sub() configurationWindow.TimerControl.Interval = 60000)
        End Try
    End Sub

    Public Shared Function Folder(ByVal name As String) As Mail.MAPIFolder
        ' Looks the name up inside the Inbox's folder named "(*)".
        Return GetFolder(GetFolder(Host.Inbox, "(*)"), name)
    End Function
End Class
