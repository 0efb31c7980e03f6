Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports System.Net
Imports System.Xml
Imports Microsoft.Win32
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates


''' <summary>
''' Holds the add-in's shared state and the helpers that show a remote server's case lists and
''' autopilot mappings as Outlook folders under the Inbox. InitPMComponents must run first: it sets
''' applicationObject, builds the folder tree and creates the three Hashtables that GetFolders,
''' GetInitialTasks, ShowAutopilotForm and AutoPilot clear, fill or read. SetPMComponents then
''' points each folder's web view at a REST URL built from the public connection fields.
''' GetCasesNumbers polls the server and writes the counts into folder names. AutoPilot posts the
''' mail in mapped folders to the server and moves accepted items to "Processed Emails". Every web
''' call builds its URL from the same fields: protocol, server, environment, language, skin and
''' plugin.
''' </summary>
Module General
    Public plugin As String = "N_InOutlook"
    ''' <summary>
    ''' When True, ShowConfigurationForm enlarges the configuration form and shows the editable
    ''' serial field.
    ''' </summary>
    Public withRestrictions As Boolean = False

    Public protocol As String = "http"
    Public server As String = ""
    Public environment As String = ""
    Public username As String = ""
    Public password As String = ""
    Public language As String = "en"
    Public skin As String = "neoclassic"
    ''' <summary>
    ''' Kept as the string "1" or "0" rather than a Boolean, because it is appended unchanged to
    ''' every folder URL as the ecm parameter.
    ''' </summary>
    Public enableCasesMenu As String = "0"
    Public serial As String = ""

    Public userUID As String = ""
    Public outlookVersion As Double = 0
    ''' <summary>
    ''' Milliseconds since the Unix epoch, in UTC, taken when the module loads. AuthWithStamp
    ''' compares the current time against this value plus 1800000, so the first re-authentication
    ''' cannot happen until 30 minutes after load.
    ''' </summary>
    Public credStamp As Double = DateTime.UtcNow.Subtract(New DateTime(1970, 1, 1)).TotalMilliseconds
    ''' <summary>
    ''' AuthWithStamp only re-authenticates while this is True.
    ''' </summary>
    Public credAuth As Boolean = False
    ''' <summary>
    ''' Each value is a "folderName|taskUID" string, split on "|" by ShowAutopilotForm and
    ''' AutoPilot. The keys are never read here. It stays Nothing until InitPMComponents creates it.
    ''' </summary>
    Public autopilotData As Hashtable
    ''' <summary>
    ''' Maps each autopilot subfolder name to itself. It is filled by GetFolders and used for its
    ''' keys and as a lookup set.
    ''' </summary>
    Public autopilotFolders As Hashtable
    ''' <summary>
    ''' Maps each task UID to its task title. It is filled by GetInitialTasks.
    ''' </summary>
    Public autopilotTasks As Hashtable
    ''' <summary>
    ''' Guards GetCasesNumbers against a second run while a poll is still in progress. Every exit
    ''' path of that method resets it to False.
    ''' </summary>
    Public inExecution As Boolean = False

    Public applicationObject As Application
    Public PMAboutControlButton As CommandBarButton
    Public PMConfigControlButton As CommandBarButton
    Public PMAutopilotControlButton As CommandBarButton
    Public configurationWindow As frmConfiguration
    Public autopilotWindow As frmAutopilot

    Sub ShowAboutForm()
        MsgBox("ProcessMaker in Outlook v.1.2", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "About")
    End Sub

    ''' <summary>
    ''' The form is created once and then reused, so each call reloads its controls from the current
    ''' module fields. Any exception is swallowed and no form is shown.
    ''' </summary>
    Sub ShowConfigurationForm()
        Try
            If configurationWindow Is Nothing Then
                configurationWindow = New frmConfiguration()
            End If

            If withRestrictions = True Then
                configurationWindow.Height = 353
                configurationWindow.GroupBox.Height = 318
                configurationWindow.ButtonSave.Top = 288
                configurationWindow.ButtonCancel.Top = 288
                configurationWindow.LabelSerial.Visible = True
                configurationWindow.TextBoxSerial.Visible = True
                configurationWindow.TextBoxSerial.Enabled = True
                configurationWindow.TextBoxSerial.Text = serial
            End If

            ' The form's timer is switched off while the form is open. GetCasesNumbers also
            ' switches it off when the server reports an error.
            configurationWindow.TimerControl.Enabled = False
            ' Any protocol other than "http" selects the second combo entry. The same two-way
            ' mapping is used below for language, where "en" gives index 0.
            If protocol = "http" Then
                configurationWindow.cbProtocol.SelectedIndex = 0
            Else
                configurationWindow.cbProtocol.SelectedIndex = 1
            End If
            configurationWindow.TextBoxServer.Text = server
            configurationWindow.TextBoxEnvironment.Text = environment
            configurationWindow.TextBoxUsername.Text = username
            configurationWindow.TextBoxPassword.Text = password
            If language = "en" Then
                configurationWindow.cbLanguage.SelectedIndex = 0
            Else
                configurationWindow.cbLanguage.SelectedIndex = 1
            End If
            configurationWindow.TextBoxSkin.Text = skin
            If enableCasesMenu = "1" Then
                configurationWindow.cbEnableCasesMenu.Checked = True
            Else
                configurationWindow.cbEnableCasesMenu.Checked = False
            End If
            configurationWindow.Show()
            configurationWindow.Focus()
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds autopilotFolders from the subfolders of the Autopilot folder, skipping "Processed
    ''' Emails". If the add-in root folder is missing, the lookup throws before Clear, so the table
    ''' keeps its old contents. A failure inside the loop leaves the table partly filled. Errors are
    ''' never reported.
    ''' </summary>
    Sub GetFolders()
        Dim ParentFolder As MAPIFolder
        Dim Folder As MAPIFolder

        Try
            ParentFolder = applicationObject.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderInbox)
            Folder = ParentFolder.Folders.Item("(*) ProcessMaker")
            autopilotFolders.Clear()
            ' The loop reuses Folder as its iteration variable. The Folders collection is taken
            ' before the first assignment, so this does not change which folder is enumerated.
            For Each Folder In Folder.Folders.Item("Autopilot").Folders
                If Folder.Name <> "Processed Emails" Then autopilotFolders.Add(Folder.Name, Folder.Name)
            Next
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the TLS handshake reported no policy errors. GetInitialTasks and
    ''' GetCasesNumbers install it as the process-wide ServicePointManager callback.
    ''' </summary>
    Function ValidateServerCertificate(ByVal sender As Object, ByVal certification As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        Return sslPolicyErrors = SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Asks the server for the tasks this user can start and reloads autopilotTasks with UID→title
    ''' pairs. A non-OK status shows a message and leaves the table unchanged. Exceptions, including
    ''' a duplicate TAS_UID that Hashtable.Add rejects, are rethrown to the caller, which is
    ''' ShowAutopilotForm.
    ''' </summary>
    Sub GetInitialTasks()

        Dim Client As WebClient = New WebClient()
        Dim myXmlDocument As XmlDocument
        Dim xmlNodes As XmlNodeList
        Dim initialTasks As XmlNodeList
        Dim i As Integer
        Dim taskTitle As String
        Dim taskUID As String

        Client.Headers.Add("User-Agent", "PMInOutlook")
        myXmlDocument = New XmlDocument

        Try
            ' These ServicePointManager settings are process-wide, so they also apply to later
            ' calls in AutoPilot, which sets none itself.
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls
            ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate)

            myXmlDocument.LoadXml(Client.DownloadString(protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=getInitialTasks&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key)))

            xmlNodes = myXmlDocument.SelectNodes("//response//status")
            If xmlNodes.Count > 0 Then
                If xmlNodes(0).InnerText = "OK" Then
                    xmlNodes = myXmlDocument.SelectNodes("//response//initialTasks")
                    If xmlNodes.Count > 0 Then
                        initialTasks = myXmlDocument.SelectNodes("//response//initialTasks//InitialTaskVO")
                        ' The table is cleared only once the initialTasks node is known to exist.
                        ' A response without that node keeps the previous tasks.
                        autopilotTasks.Clear()
                        If initialTasks.Count > 0 Then
                            For i = 0 To initialTasks.Count - 1
                                ' XPath positions start at 1, so loop index i selects
                                ' InitialTaskVO[i+1]. For example, i = 0 reads the first task's
                                ' TAS_UID and TAS_TITLE.
                                xmlNodes = myXmlDocument.SelectNodes("//response//initialTasks//InitialTaskVO[" & (i + 1).ToString & "]//TAS_UID")
                                taskUID = xmlNodes(0).InnerText
                                xmlNodes = myXmlDocument.SelectNodes("//response//initialTasks//InitialTaskVO[" & (i + 1).ToString & "]//TAS_TITLE")
                                taskTitle = xmlNodes(0).InnerText

                                autopilotTasks.Add(taskUID, taskTitle)
                            Next
                        End If
                    End If

                Else
                    xmlNodes = myXmlDocument.SelectNodes("//response//description")
                    If xmlNodes.Count > 0 Then
                        MsgBox(xmlNodes(0).InnerText, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                    Else
                        MsgBox("Unknow error.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                    End If
                End If
            Else
                MsgBox("Node ""status"" not exists in the response.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
            End If

        Catch e As System.Exception
            Throw e
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes folders and tasks from Outlook and the server, then fills the grid's three combo
    ''' columns in order: folder names, task titles and task UIDs. It then re-adds one row for each
    ''' saved mapping whose folder and task still exist. If either list is empty, it shows a message
    ''' instead of the form.
    ''' </summary>
    Sub ShowAutopilotForm()
        Dim i As Integer
        Dim keyValue() As String
        Dim col As DataGridViewComboBoxColumn

        Try
            If autopilotWindow Is Nothing Then
                autopilotWindow = New frmAutopilot()
            End If

            GetFolders()
            GetInitialTasks()

            autopilotWindow.AutopilotDataGridView.Rows.Clear()
            If autopilotFolders.Count > 0 And autopilotTasks.Count > 0 Then
                ' This reads configurationWindow, which only ShowConfigurationForm and
                ' GetCasesNumbers create. Any exception here is reported by the Catch below.
                configurationWindow.TimerControl.Enabled = False

                i = 1
                ' Columns are matched by position, not by name, so reordering the grid's columns
                ' changes which list each one receives.
                For Each col In autopilotWindow.AutopilotDataGridView.Columns
                    Select Case i
                        Case 1
                            col.Items.Clear()
                            For Each folderItem As DictionaryEntry In autopilotFolders
                                col.Items.Add(folderItem.Value)
                            Next
                        Case 2
                            col.Items.Clear()
                            For Each taskItem As DictionaryEntry In autopilotTasks
                                col.Items.Add(taskItem.Value)
                            Next
                        Case 3
                            col.Items.Clear()
                            For Each taskItem As DictionaryEntry In autopilotTasks
                                col.Items.Add(taskItem.Key)
                            Next
                    End Select

                    i += 1
                Next

                For Each autopilotItem As DictionaryEntry In autopilotData
                    keyValue = autopilotItem.Value.ToString.Split("|")
                    ' A mapping is dropped from the grid when its folder was deleted or its task
                    ' is no longer returned by the server. For example, "Invoices|123" is kept
                    ' only if both "Invoices" and "123" are present as keys.
                    If autopilotFolders.ContainsKey(keyValue(0)) And autopilotTasks.ContainsKey(keyValue(1)) Then
                        autopilotWindow.AutopilotDataGridView.Rows.Add(New Object() {keyValue(0), autopilotTasks(keyValue(1)), keyValue(1)})
                    End If
                Next

                autopilotWindow.Show()
                autopilotWindow.Focus()
            Else
                If autopilotFolders.Count = 0 Then
                    MsgBox("Please create a new folder in the ""ProcessMaker/Autopilot"" folder.")
                End If

                If autopilotTasks.Count = 0 Then
                    MsgBox("The user cannot start a new case.")
                End If
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
        End Try
    End Sub

    Sub ShowAboutForm_Click(ByVal ctrl As Microsoft.Office.Core.CommandBarButton, ByRef cancel As Boolean)
        ShowAboutForm()
    End Sub

    Sub ShowConfigurationForm_Click(ByVal ctrl As Microsoft.Office.Core.CommandBarButton, ByRef cancel As Boolean)
        ShowConfigurationForm()
    End Sub

    Sub ShowAutopilotForm_Click(ByVal ctrl As Microsoft.Office.Core.CommandBarButton, ByRef cancel As Boolean)
        ShowAutopilotForm()
    End Sub

    ''' <summary>
    ''' Reuses an existing child whose name contains FolderName, using GetFolder's substring match,
    ''' or creates a new one. It then sets the web view URL. An empty URL turns the web view off,
    ''' and any other URL turns it on.
    ''' </summary>
    Sub CreateFolder(ByRef ParentFolder As MAPIFolder, ByVal FolderName As String, ByVal URL As String)
        Dim Folder As MAPIFolder

        Try
            Folder = General.GetFolder(ParentFolder, FolderName)
            If Folder Is Nothing Then
                Folder = ParentFolder.Folders.Add(FolderName)
            End If
        Catch ex As System.Exception
            ' If GetFolder throws, a creation attempt is made here. An error from this Add is not
            ' caught and reaches the caller.
            Folder = ParentFolder.Folders.Add(FolderName)
        End Try

        Folder.WebViewURL = URL
        Folder.WebViewOn = False
        If URL <> "" Then
            Folder.WebViewOn = True
        Else
            Folder.WebViewOn = False
        End If

    End Sub

    ''' <summary>
    ''' Must run before every other method in the module, because it sets applicationObject and
    ''' creates the three autopilot Hashtables that other methods use without checking for Nothing.
    ''' The folders are created with empty URLs, so their web views start switched off until
    ''' SetPMComponents runs.
    ''' </summary>
    Sub InitPMComponents()
        Dim OutlookFolders As MAPIFolder
        Dim IncomingFolder As MAPIFolder
        applicationObject = Globals.ThisAddIn.Application
        OutlookFolders = applicationObject.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderInbox)

        CreateFolder(OutlookFolders, "(*) ProcessMaker", "")
        IncomingFolder = OutlookFolders.Folders.Item("(*) ProcessMaker")
        ' Custom folder icons are applied only when outlookVersion is 14 or higher. Older versions
        ' get the folders without icons.
        If outlookVersion >= 14 Then
            IncomingFolder.SetCustomIcon(PictureDispConverter.ToIPictureDisp(My.Resources.pmaker))
        End If

        CreateFolder(IncomingFolder, "A. New Case", "")
        If outlookVersion >= 14 Then
            IncomingFolder.Folders.Item("A. New Case").SetCustomIcon(PictureDispConverter.ToIPictureDisp(My.Resources.startCase))
        End If

        CreateFolder(IncomingFolder, "B. Inbox", "")
        If outlookVersion >= 14 Then
            GetFolder(IncomingFolder, "B. Inbox").SetCustomIcon(PictureDispConverter.ToIPictureDisp(My.Resources.casesInbox))
        End If

        CreateFolder(IncomingFolder, "C. Draft", "")
        If outlookVersion >= 14 Then
            GetFolder(IncomingFolder, "C. Draft").SetCustomIcon(PictureDispConverter.ToIPictureDisp(My.Resources.casesDraft))
        End If

        CreateFolder(IncomingFolder, "D. Participated", "")
        If outlookVersion >= 14 Then
            IncomingFolder.Folders.Item("D. Participated").SetCustomIcon(PictureDispConverter.ToIPictureDisp(My.Resources.casesSent))
        End If

        CreateFolder(IncomingFolder, "E. Unassigned", "")
        If outlookVersion >= 14 Then
            IncomingFolder.Folders.Item("E. Unassigned").SetCustomIcon(PictureDispConverter.ToIPictureDisp(My.Resources.casesSelfservice))
        End If

        CreateFolder(IncomingFolder, "F. Paused", "")
        If outlookVersion >= 14 Then
            IncomingFolder.Folders.Item("F. Paused").SetCustomIcon(PictureDispConverter.ToIPictureDisp(My.Resources.casePaused))
        End If

        CreateFolder(IncomingFolder, "Autopilot", "")
        ' "Processed Emails" is where AutoPilot moves mail the server accepted. GetFolders
        ' excludes it from the mappable folders.
        CreateFolder(IncomingFolder.Folders.Item("Autopilot"), "Processed Emails", "")

        OutlookFolders = Nothing
        IncomingFolder = Nothing

        autopilotData = New Hashtable()
        autopilotFolders = New Hashtable()
        autopilotTasks = New Hashtable()
    End Sub

    Sub SetPMComponents()
        Dim OutlookFolders As MAPIFolder
        Dim IncomingFolder As MAPIFolder

        OutlookFolders = applicationObject.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderInbox)

        CreateFolder(OutlookFolders, "(*) ProcessMaker", protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=openCasesList&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key) & "&type=todo&ecm=" & enableCasesMenu)
        IncomingFolder = OutlookFolders.Folders.Item("(*) ProcessMaker")

        CreateFolder(IncomingFolder, "A. New Case", protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=openStartCase&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key) & "&type=startCase&ecm=" & enableCasesMenu)

        CreateFolder(IncomingFolder, "B. Inbox", protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=openCasesList&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key) & "&type=todo&ecm=" & enableCasesMenu)

        CreateFolder(IncomingFolder, "C. Draft", protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=openCasesList&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key) & "&type=draft&ecm=" & enableCasesMenu)

        CreateFolder(IncomingFolder, "D. Participated", protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=openCasesList&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key) & "&type=sent&ecm=" & enableCasesMenu)

        CreateFolder(IncomingFolder, "E. Unassigned", protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=openCasesList&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key) & "&type=selfservice&ecm=" & enableCasesMenu)

        CreateFolder(IncomingFolder, "F. Paused", protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=openCasesList&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key) & "&type=paused&ecm=" & enableCasesMenu)

        OutlookFolders = Nothing
        IncomingFolder = Nothing
    End Sub

    ''' <summary>
    ''' Renames the Inbox and Draft folders back to their base names. GetFolder's substring match
    ''' still finds them after ShowCasesNumbers has added a count, so "B. Inbox (5)" becomes "B.
    ''' Inbox" again. All errors are swallowed.
    ''' </summary>
    Sub ResetCasesNumbers()
        Dim IncomingFolder As MAPIFolder

        Try
            IncomingFolder = applicationObject.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderInbox).Folders.Item("(*) ProcessMaker")
            Try
                GetFolder(IncomingFolder, "B. Inbox").Name = "B. Inbox"
                GetFolder(IncomingFolder, "C. Draft").Name = "C. Draft"
            Catch ex As System.Exception
            End Try
        Catch e As System.Exception
        End Try
        IncomingFolder = Nothing
    End Sub

    ''' <summary>
    ''' Polls the server for new draft and to-do counts and shows them in the folder names. A non-OK
    ''' or malformed response switches off the configuration form's timer and shows the server's
    ''' description. A WebException reopens the configuration form. Other errors, such as a
    ''' non-numeric count rejected by CInt, fail silently.
    ''' </summary>
    Sub GetCasesNumbers()
        Dim Client As WebClient = New WebClient()
        Dim myXmlDocument As XmlDocument
        Dim xmlNodes As XmlNodeList
        Dim NumberNewDraftCases As Integer
        Dim NumberNewToDoCases As Integer

        Try
            If Not inExecution Then
                ' The form is created here if needed, because the error paths below use its
                ' TimerControl and its Invoke.
                If configurationWindow Is Nothing Then
                    configurationWindow = New frmConfiguration
                End If

                inExecution = True
                Client.Headers.Add("User-Agent", "PMInOutlook")
                myXmlDocument = New XmlDocument

                ServicePointManager.Expect100Continue = True
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls
                ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate)

                myXmlDocument.LoadXml(Client.DownloadString(protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest?method=getNewCases&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key)))
                xmlNodes = myXmlDocument.SelectNodes("//status")
                If xmlNodes.Count > 0 Then
                    If xmlNodes(0).InnerText = "OK" Then
                        xmlNodes = myXmlDocument.SelectNodes("//data/draft")
                        ' A missing count node leaves the value at zero. For example, a response
                        ' with only <to_do>3</to_do> gives draft 0 and to-do 3, so the folders
                        ' read "B. Inbox (3)" and "C. Draft (0)".
                        NumberNewDraftCases = 0
                        If xmlNodes.Count > 0 Then
                            NumberNewDraftCases = CInt(xmlNodes(0).InnerText)
                        End If
                        xmlNodes = myXmlDocument.SelectNodes("//data/to_do")
                        NumberNewToDoCases = 0
                        If xmlNodes.Count > 0 Then
                            NumberNewToDoCases = CInt(xmlNodes(0).InnerText)
                        End If
                        ResetCasesNumbers()
                        ShowCasesNumbers(NumberNewDraftCases, NumberNewToDoCases)
                    Else
                        configurationWindow.TimerControl.Enabled = False
                        xmlNodes = myXmlDocument.SelectNodes("//description")
                        If xmlNodes.Count > 0 Then
                            MsgBox(xmlNodes(0).InnerText, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                        Else
                            MsgBox("Unknow error.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                        End If
                    End If
                Else
                    configurationWindow.TimerControl.Enabled = False
                    xmlNodes = myXmlDocument.SelectNodes("//description")
                    If xmlNodes.Count > 0 Then
                        MsgBox(xmlNodes(0).InnerText, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                    Else
                        MsgBox("Unknow error.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                    End If
                End If
                inExecution = False
            End If
        Catch ex As WebException
            inExecution = False
            ' Invoke marshals ShowConfigurationForm onto the thread that owns configurationWindow.
            configurationWindow.Invoke(New MethodInvoker(AddressOf ShowConfigurationForm))
        Catch e As System.Exception
            inExecution = False
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the Inbox and Draft folder names with the base name plus the count in parentheses.
    ''' Callers reset the names first with ResetCasesNumbers.
    ''' </summary>
    Sub ShowCasesNumbers(ByVal NumberNewDraftCases As Integer, ByVal NumberNewToDoCases As Integer)
        Dim IncomingFolder As MAPIFolder

        Try
            IncomingFolder = applicationObject.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderInbox).Folders.Item("(*) ProcessMaker")
            GetFolder(IncomingFolder, "B. Inbox").Name = "B. Inbox (" & NumberNewToDoCases.ToString & ")"
            GetFolder(IncomingFolder, "C. Draft").Name = "C. Draft (" & NumberNewDraftCases.ToString & ")"
        Catch e As System.Exception
        End Try
        IncomingFolder = Nothing
    End Sub

    ''' <summary>
    ''' For each saved "folder|taskUID" mapping, posts every item in that Autopilot subfolder to the
    ''' REST service as a form-encoded autopilot request. Accepted items are marked read and moved
    ''' to "Processed Emails". Rejected or failed items stay where they are, so the next call sends
    ''' them again. A mapping whose folder no longer exists is skipped silently.
    ''' </summary>
    Sub AutoPilot()
        Dim objMapiFolder As MAPIFolder
        Dim objSubMapiFolder As MAPIFolder
        Dim objMailItem As _MailItem
        Dim prefix() As String


        Dim Client As WebClient
        Dim myXmlDocument As XmlDocument
        Dim xmlNodes As XmlNodeList
        Dim postData As Byte()
        Dim responseData As Byte()

        If autopilotData.Count > 0 Then
            Client = New WebClient()
            myXmlDocument = New XmlDocument

            Client.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
            Client.Headers.Add("User-Agent", "PMInOutlook")

            objMapiFolder = applicationObject.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderInbox).Folders.Item("(*) ProcessMaker").Folders("Autopilot")

            For Each folderItem As DictionaryEntry In autopilotData
                prefix = folderItem.Value.ToString.Split("|")

                Try
                    objSubMapiFolder = objMapiFolder.Folders(prefix(0))

                    ' Items are copied to a list first, because Move removes them from the
                    ' folder's Items collection while the loop is running.
                    For Each objMailItem In objSubMapiFolder.Items.Cast(Of Object)().ToList()
                        Try
                            ' Each mail field is percent-encoded by WebUtility.UrlEncode before
                            ' ASCII conversion, so non-ASCII text survives as percent escapes. The
                            ' task UID from the mapping is appended without encoding.
                            postData = System.Text.Encoding.ASCII.GetBytes("method=autopilot&userUID=" & Valtafen.Encrypt(userUID, Valtafen.Key) & "&task=" & prefix(1) & "&from=" & WebUtility.UrlEncode(objMailItem.SenderEmailAddress) & "&to=" & WebUtility.UrlEncode(objMailItem.To) & "&cc=" & WebUtility.UrlEncode(objMailItem.CC) & "&bcc=" & WebUtility.UrlEncode(objMailItem.BCC) & "&subject=" & WebUtility.UrlEncode(objMailItem.Subject) & "&body=" & WebUtility.UrlEncode(objMailItem.Body))
                            responseData = Client.UploadData(protocol & "://" & server & "/sys" & environment & "/" & language & "/" & skin & "/" & plugin & "/services/rest", "POST", postData)
                            ' The response bytes are decoded as ASCII before the status node is
                            ' read.
                            myXmlDocument.LoadXml(New String(System.Text.Encoding.ASCII.GetChars(responseData)))
                            xmlNodes = myXmlDocument.SelectNodes("//status")
                            If xmlNodes.Count > 0 Then
                                If xmlNodes(0).InnerText = "OK" Then
                                    objMailItem.UnRead = False
                                    objMailItem.Move(objMapiFolder.Folders.Item("Processed Emails"))
                                Else
                                    xmlNodes = myXmlDocument.SelectNodes("//description")
                                    If xmlNodes.Count > 0 Then
                                        MsgBox(xmlNodes(0).InnerText, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                                    Else
                                        MsgBox("Unknow error.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                                    End If
                                End If
                            Else
                                MsgBox("Node ""status"" not exists in the response.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                            End If
                        Catch e As System.Exception
                            ' A failure on one item is shown and processing moves on to the next
                            ' item in the same folder.
                            MsgBox(e.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "An error ocurred")
                        End Try
                    Next
                Catch ex As System.Exception
                End Try
            Next

            objMapiFolder = Nothing
            objMailItem = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Re-authenticates at most once every 30 minutes, and only while credAuth is True. If
    ''' credStamp is T, the first call after T + 1,800,000 ms calls Valtafen.Authenticate. An empty
    ''' result leaves the stamp unchanged, so the next call tries again.
    ''' </summary>
    Sub AuthWithStamp(ByVal URL As String, ByVal Username As String, ByVal Password As String)
        Dim newUserUID As String

        If DateTime.UtcNow.Subtract(New DateTime(1970, 1, 1)).TotalMilliseconds > credStamp + 1800000 And credAuth Then  'Every 30 min
            newUserUID = Valtafen.Authenticate(URL, Username, Password)
            If newUserUID <> "" Then
                ' userUID must be updated before SetPMComponents, because every folder URL embeds
                ' the value Valtafen.Encrypt returns for it.
                userUID = newUserUID
                setAuthDate()
                ResetCasesNumbers()
                SetPMComponents()

                credStamp = DateTime.UtcNow.Subtract(New DateTime(1970, 1, 1)).TotalMilliseconds
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the install time from HKCU\SOFTWARE\inOutlook. The key must already exist, because
    ''' OpenSubKey returns Nothing otherwise and the next line runs outside the Try. A missing or
    ''' unparsable value is replaced with the current local time, which is then written back and
    ''' returned.
    ''' </summary>
    Function getInstallDate() As DateTime
        Dim Reg As Microsoft.Win32.RegistryKey
        Dim InstallDate As String
        Dim InstallDateAsDate As DateTime

        Reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\inOutlook", True)
        InstallDate = Reg.GetValue("InstallDate")
        Try
            ' Passing Nothing as the provider parses with the current culture. SetValue below
            ' writes with the same format and culture, so later calls can parse the stored value.
            InstallDateAsDate = Date.ParseExact(InstallDate, "dd/MM/yyyy HH:mm:ss", Nothing)
        Catch ex As System.Exception
            InstallDate = Date.Now.ToString("dd/MM/yyyy HH:mm:ss")
            Reg.SetValue("InstallDate", InstallDate)
            InstallDateAsDate = Date.ParseExact(InstallDate, "dd/MM/yyyy HH:mm:ss", Nothing)
        End Try

        Return InstallDateAsDate
    End Function

    ''' <summary>
    ''' Returns the last authentication time saved by setAuthDate. An empty or unparsable setting
    ''' falls back to the Unix epoch, so callers see a very old date rather than an error.
    ''' </summary>
    Function getAuthDate() As DateTime
        Dim AuthDate As String
        Dim AuthDateAsDate As DateTime

        AuthDate = My.Settings.authDate

        If AuthDate = "" Then
            AuthDate = "01/01/1970 00:00:00"
        End If

        Try
            AuthDateAsDate = Date.ParseExact(AuthDate, "dd/MM/yyyy HH:mm:ss", Nothing)
        Catch ex As System.Exception
            AuthDate = "01/01/1970 00:00:00"
            AuthDateAsDate = Date.ParseExact(AuthDate, "dd/MM/yyyy HH:mm:ss", Nothing)
        End Try

        Return AuthDateAsDate
    End Function

    Sub setAuthDate()
        My.Settings.authDate = Date.Now.ToString("dd/MM/yyyy HH:mm:ss")
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Returns the first child, in collection order starting at index 1, whose name contains Name
    ''' anywhere, or Nothing if none does. Because matching is by substring, "B. Inbox" also finds
    ''' "B. Inbox (5)", and a shorter name can match a longer sibling that comes earlier.
    ''' </summary>
    Function GetFolder(ByRef ParentFolder As MAPIFolder, ByVal Name As String) As MAPIFolder
        Dim Folder As MAPIFolder
        Dim FoldersCount As Integer
        Dim i As Integer

        FoldersCount = ParentFolder.Folders.Count

        For i = 1 To FoldersCount
            Folder = ParentFolder.Folders(i)

            If InStr(Folder.Name, Name) > 0 Then
                GetFolder = Folder
                Exit Function
            End If
        Next

        GetFolder = Nothing
    End Function

    ''' <summary>
    ''' Resets the stored settings to the same defaults as the module fields' initial values and
    ''' clears authDate, which makes getAuthDate fall back to the epoch. The module fields in memory
    ''' are not changed.
    ''' </summary>
    Sub initSettings()
        My.Settings.protocol = "http"
        My.Settings.server = ""
        My.Settings.environment = ""
        My.Settings.username = ""
        My.Settings.password = ""
        My.Settings.language = "en"
        My.Settings.skin = "neoclassic"
        My.Settings.enableCasesMenu = "0"
        My.Settings.serial = ""
        My.Settings.authDate = ""
        My.Settings.Save()
    End Sub
End Module
