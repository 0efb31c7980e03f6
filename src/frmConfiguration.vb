' Collects connection settings, authenticates against a REST endpoint built from them, and on
' success copies the values into General and My.Settings. The form is never closed, only hidden,
' so the same instance and its TimerControl last for the whole program. The timer is re-enabled
' whenever General.userUID is non-empty. Each tick re-authenticates with the stored General
' values, runs General.AutoPilot, then starts a new thread for General.GetCasesNumbers.
Imports System.Threading
Imports System.Security.Cryptography

Public Class frmConfiguration
    ''' <summary>
    ''' Replaced by a new Thread on every timer tick; earlier threads are neither checked nor
    ''' joined.
    ''' </summary>
    Public casesNumbersThread As Thread

    Private Sub frmConfiguration_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Cancelling the close keeps the form instance alive so it can be shown again later.
        e.Cancel = True
        If General.userUID <> "" Then TimerControl.Enabled = True
        Me.Hide()
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        If TextBoxServer.Text = "" Then
            MsgBox("The ""Server"" is required.")
            Exit Sub
        End If

        If TextBoxEnvironment.Text = "" Then
            MsgBox("The ""Workspace"" is required.")
            Exit Sub
        End If

        If TextBoxUsername.Text = "" Then
            MsgBox("The ""Username"" is required.")
            Exit Sub
        End If

        Dim userUID As String
        Dim protocol_ As String

        ' Index 0 selects http; every other index, including -1 when nothing is selected, gives
        ' https.
        If cbProtocol.SelectedIndex = 0 Then
            protocol_ = "http"
        Else
            protocol_ = "https"
        End If

        Dim server, environment As String

        Dim username As String
        Dim password As String
        Dim language As String = ""
        Dim skin As String
        Dim enableCasesMenu As String

        skin = TextBoxSkin.Text

        ' Any index other than 0 or 1 leaves language empty, which puts an empty segment in the
        ' endpoint path.
        Select Case cbLanguage.SelectedIndex
            Case 0
                language = "en"
            Case 1
                language = "es"
        End Select

        server = TextBoxServer.Text
        environment = TextBoxEnvironment.Text

        username = TextBoxUsername.Text
        password = TextBoxPassword.Text

        If cbEnableCasesMenu.Checked Then
            enableCasesMenu = "1"
        Else
            enableCasesMenu = "0"
        End If


        Dim serial As String = TextBoxSerial.Text
        ' The workspace is joined straight onto "sys", so workspace "ws" with language "en" and
        ' skin "s" gives the path segments sysws/en/s followed by General.plugin.
        userUID = Valtafen.Authenticate(protocol_ & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & General.plugin & "/services/rest?method=authenticate", username, password)

        ' Under restrictions the serial must split on "|" into exactly two parts equal to the
        ' server and workspace. Any mismatch, wrong part count or empty serial clears userUID, so
        ' nothing is saved.
        If General.withRestrictions = True Then
            If serial <> "" Then
                Dim info() As String = Valtafen.Decrypt(serial, "").Split("|"c)
                If info.Length = 2 Then
                    If server <> info(0) Or environment <> info(1) Then
                        MsgBox("Serial incorrect for this site and/or workspace.")
                        userUID = ""
                    End If
                Else
                    MsgBox("Serial incorrect for this site and/or workspace.")
                    userUID = ""
                End If
            Else
                MsgBox("Please enter the serial for this site and workspace.")
                userUID = ""
            End If
        End If

        ' Only a non-empty userUID counts as success. General is filled first, then My.Settings
        ' copies from General.
        If userUID <> "" Then
            General.credAuth = True
            General.setAuthDate()
            General.protocol = protocol_
            General.server = server

            General.environment = environment
            General.username = username
            General.password = password
            General.language = language
            General.skin = skin
            General.enableCasesMenu = enableCasesMenu
            General.serial = serial
            General.userUID = userUID

            My.Settings.protocol = General.protocol
            My.Settings.server = General.server
            My.Settings.environment = General.environment
            My.Settings.username = General.username
            ' Stored as Base64 of DPAPI output with CurrentUser scope, so only the same Windows
            ' user can unprotect it.
            My.Settings.password = Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(General.password), Nothing, DataProtectionScope.CurrentUser))
            My.Settings.language = General.language
            My.Settings.skin = General.skin
            My.Settings.enableCasesMenu = General.enableCasesMenu
            My.Settings.serial = General.serial
            My.Settings.Save()
            TimerControl.Enabled = True
            Me.Hide()
            ' Called only once General holds the new values.
            General.ResetCasesNumbers()
            General.SetPMComponents()
        End If

        ' If this attempt failed but an earlier login left General.userUID set, the timer resumes
        ' for that earlier session.
        If General.userUID <> "" Then TimerControl.Enabled = True

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        If General.userUID <> "" Then TimerControl.Enabled = True
        Me.Hide()
    End Sub

    Private Sub TimerControl_Tick(sender As Object, e As EventArgs) Handles TimerControl.Tick
        Try
            General.AuthWithStamp(General.protocol & "://" & General.server & "/sys" & General.environment & "/" & General.language & "/" & General.skin & "/" & General.plugin & "/services/rest?method=authenticate", General.username, General.password)
            General.AutoPilot()
            ' Nothing checks whether a previous thread is still running, so a tick can start a new
            ' fetch while an earlier one is still working.
            casesNumbersThread = New Thread(AddressOf General.GetCasesNumbers)
            casesNumbersThread.Start()
        Catch ex As Exception

        End Try
    End Sub

End Class
