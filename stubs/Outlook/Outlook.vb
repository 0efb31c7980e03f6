' Stand-in for Outlook, the add-in's host, which can't run here: a short Windows Forms program that makes
' a mailbox, loads the add-in as the VSTO runtime does, and shows the add-in's buttons and the folders.
' It reports version 12 (Outlook 2007): Mono has no COM pictures (AxHost.GetIPictureFromPicture throws
' here), so the custom folder icons that the add-in sets from version 14 on can't be made; command bars
' are that version's menus.
' Start: Outlook.exe [folder: its files are the Inbox's mails, its subfolders the Inbox's folders]
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon
Imports Mail = Microsoft.Office.Interop.Outlook

Public Module Program
    <STAThread>
    Sub Main(ByVal args As String())
        Dim host As New OutlookHost(If(args.Length > 0, args(0), ""))
        host.Start()
        Application.Run(New MainWindow(host))
    End Sub
End Module

Public Class OutlookHost
    Implements IServiceProvider

    Public ReadOnly Application As New Mail.Application("12.0.0.6211")
    Public ReadOnly Ribbons As New List(Of RibbonBase)
    Public AddIn As inOutlook.ThisAddIn

    Public Sub New(ByVal mailbox As String)
        If mailbox <> "" Then Seed(Inbox, mailbox)
    End Sub

    Public ReadOnly Property Inbox As Mail.MAPIFolder
        Get
            Return Application.GetNamespace("MAPI").GetDefaultFolder(Mail.OlDefaultFolders.olFolderInbox)
        End Get
    End Property

    ' Each file a mail (From, To, Cc, Bcc and Subject header lines, a blank line, the body); each subfolder a folder.
    Private Shared Sub Seed(ByVal folder As Mail.MAPIFolder, ByVal path As String)
        For Each file As String In IO.Directory.GetFiles(path)
            Dim mail As Mail._MailItem = folder.Items.Add()
            Dim lines As String() = IO.File.ReadAllLines(file)
            Dim i As Integer = 0
            Do While i < lines.Length AndAlso lines(i) <> ""
                Dim header As String() = lines(i).Split(New Char() {":"c}, 2)
                Dim value As String = If(header.Length > 1, header(1).Trim(), "")
                Select Case header(0).ToLower()
                    Case "from" : mail.SenderEmailAddress = value
                    Case "to" : mail.To = value
                    Case "cc" : mail.CC = value
                    Case "bcc" : mail.BCC = value
                    Case "subject" : mail.Subject = value
                End Select
                i += 1
            Loop
            mail.Body = String.Join(Environment.NewLine, lines.Skip(i + 1))
        Next
        For Each subfolder As String In IO.Directory.GetDirectories(path)
            Seed(folder.Folders.Add(IO.Path.GetFileName(subfolder)), subfolder)
        Next
    End Sub

    ' As the VSTO runtime loads an add-in: the add-in, then each of its ribbons.
    Public Sub Start()
        AddIn = New inOutlook.ThisAddIn(New Microsoft.Office.Tools.Outlook.Factory(), Me)
        AddIn.Initialize()
        AddIn.OnStartup()
        For Each ribbonType As Type In GetType(inOutlook.ThisAddIn).Assembly.GetTypes().Where(Function(t) t.IsSubclassOf(GetType(RibbonBase)))
            Dim ribbon As RibbonBase = CType(Activator.CreateInstance(ribbonType), RibbonBase)
            ribbon.OnLoad()
            Ribbons.Add(ribbon)
        Next
    End Sub

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        Return If(serviceType Is GetType(Mail.Application), Application, Nothing)
    End Function
End Class

Public Class MainWindow
    Inherits Form

    Private ReadOnly host As OutlookHost
    Private ReadOnly buttons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
    Private WithEvents tree As New TreeView With {.Dock = DockStyle.Left, .Width = 560}
    Private ReadOnly page As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
    Private WithEvents refreshTimer As New Timer With {.Interval = 1000, .Enabled = True}

    Public Sub New(ByVal host As OutlookHost)
        Me.host = host
        Text = "Outlook (stand-in)"
        Size = New Size(1000, 600)
        Controls.Add(page)
        Controls.Add(tree)
        Controls.Add(buttons)
        For Each ribbon As RibbonBase In host.Ribbons
            For Each tab As RibbonTab In ribbon.Tabs
                For Each group As RibbonGroup In tab.Groups
                    For Each item As RibbonButton In group.Items.OfType(Of RibbonButton)()
                        AddButton(item.Label, AddressOf item.PerformClick)
                    Next
                Next
            Next
        Next
        For Each bar As CommandBar In host.Application.ActiveExplorer().CommandBars
            If bar.Visible Then
                For Each control As CommandBarButton In bar.Controls
                    AddButton(control.Caption, AddressOf control.Execute)
                Next
            End If
        Next
        ShowFolders()
        tree.ExpandAll()
    End Sub

    Private Sub AddButton(ByVal caption As String, ByVal press As Action)
        Dim button As New Button With {.Text = caption, .AutoSize = True}
        AddHandler button.Click, Sub() press()
        buttons.Controls.Add(button)
    End Sub

    ' Each folder's name, number of mails and web view URL, kept current as the add-in changes them.
    Private Sub ShowFolders() Handles refreshTimer.Tick
        Sync(tree.Nodes, {host.Inbox})
    End Sub

    Private Shared Sub Sync(ByVal nodes As TreeNodeCollection, ByVal folders As IEnumerable)
        Dim i As Integer = 0
        For Each folder As Mail.MAPIFolder In folders
            If i = nodes.Count Then nodes.Add(New TreeNode() With {.Tag = folder})
            Dim label As String = folder.Name & "  [" & folder.Items.Count & " mails]" & If(folder.WebViewOn, "  " & folder.WebViewURL, "")
            If nodes(i).Text <> label Then nodes(i).Text = label
            Sync(nodes(i).Nodes, folder.Folders)
            i += 1
        Next
    End Sub

    ' A folder's web view: the text of the page that its URL returns.
    Private Sub tree_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tree.AfterSelect
        Dim folder As Mail.MAPIFolder = CType(e.Node.Tag, Mail.MAPIFolder)
        page.Text = ""
        If folder.WebViewOn Then
            Try
                page.Text = System.Text.RegularExpressions.Regex.Replace(New Net.WebClient().DownloadString(folder.WebViewURL), "<[^>]+>", " ")
            Catch ex As Exception
                page.Text = ex.Message
            End Try
        End If
    End Sub

    Private Sub MainWindow_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        host.AddIn.OnShutdown()
    End Sub
End Class
