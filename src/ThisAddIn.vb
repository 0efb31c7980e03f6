Imports Microsoft.Office.Core
Imports System.Security.Cryptography

Public Class ThisAddIn

    ''' <summary>
    ''' Reads every saved setting into shared state, builds the "inOutlook" command bar with its
    ''' three buttons, and then tries to sign in. A successful sign-in marks the credentials as
    ''' authenticated, records the time and sets up the components. Otherwise the configuration
    ''' window opens so the user can enter other settings.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup
        Dim bar As CommandBar

        outlookVersion = Val(Application.Version)
        protocol = My.Settings.protocol
        server = My.Settings.server
        environment = My.Settings.environment
        username = My.Settings.username
        Try
            ' The saved password is expected as Base64 text of UTF-8 bytes protected with DPAPI
            ' for the current Windows user. If the Base64 decoding or the unprotecting throws, the
            ' catch below uses the setting unchanged.
            password = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(My.Settings.password), Nothing, DataProtectionScope.CurrentUser))
        Catch ex As System.Exception
            password = My.Settings.password ' saved in clear text before it was protected
        End Try
        language = My.Settings.language
        skin = My.Settings.skin
        enableCasesMenu = My.Settings.enableCasesMenu
        serial = My.Settings.serial
        InitPMComponents()

        bar = Application.ActiveExplorer.CommandBars.Add("inOutlook")
        PMAboutControlButton = AddButton(bar, "About")
        AddHandler PMAboutControlButton.Click, AddressOf ShowAboutForm_Click
        PMConfigControlButton = AddButton(bar, "Configuration")
        AddHandler PMConfigControlButton.Click, AddressOf ShowConfigurationForm_Click
        PMAutopilotControlButton = AddButton(bar, "Autopilot")
        AddHandler PMAutopilotControlButton.Click, AddressOf ShowAutopilotForm_Click
        bar.Visible = True

        configurationWindow = New frmConfiguration()
        ' Reading Handle creates the window's handle now, on the startup thread. Without it, calls
        ' marshalled to the form from another thread would fail while the form has never been
        ' shown.
        Dim handle As IntPtr = configurationWindow.Handle ' the counter's thread hands ShowConfigurationForm to it
        ' With no server set, no request is made and userUID is left as it was.
        If server <> "" Then
            userUID = Valtafen.Authenticate(protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=authenticate", username, password)
        End If
        ' An empty userUID, whether from a refused sign-in or from having no server, sends the
        ' user to the configuration window.
        If userUID <> "" Then
            credAuth = True
            setAuthDate()
            SetPMComponents()
        Else
            ShowConfigurationForm()
        End If
    End Sub

    ''' <summary>
    ''' Adds a plain button control to the bar and captions it. The caller attaches the Click
    ''' handler.
    ''' </summary>
    Private Function AddButton(ByVal bar As CommandBar, ByVal caption As String) As CommandBarButton
        AddButton = bar.Controls.Add(MsoControlType.msoControlButton)
        AddButton.Caption = caption
    End Function

End Class
