' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook): Outlook is the host and
' can't run here. Only what the add-in and the stand-in Outlook program call, held in memory.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderInbox = 6
    End Enum

    Public Class Application
        Private ReadOnly session As New [NameSpace]()
        Private ReadOnly explorer As New Explorer()

        ''' <summary>
        ''' The version is fixed by whoever builds this stub. Outlook's Application is never
        ''' constructed by an add-in and reports the installed Outlook's version.
        ''' </summary>
        Public Sub New(ByVal version As String)
            Me.Version = version
        End Sub

        Public ReadOnly Property Version As String

        ' Outlook serves one namespace, "MAPI".
        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            If type <> "MAPI" Then Throw New ArgumentException("Unknown namespace " & type)
            Return session
        End Function

        Public Function ActiveExplorer() As Explorer
            Return explorer
        End Function
    End Class

    Public Class [NameSpace]
        Private ReadOnly inbox As New MAPIFolder("Inbox", Nothing)

        Public Function GetDefaultFolder(ByVal folderType As OlDefaultFolders) As MAPIFolder
            ' Only the Inbox exists in this stub, and any other default folder throws
            ' ArgumentException. Outlook instead returns its Calendar, Contacts, Sent Items and
            ' other default folders.
            If folderType <> OlDefaultFolders.olFolderInbox Then Throw New ArgumentException("No such default folder")
            Return inbox
        End Function
    End Class

    Public Class MAPIFolder
        Private customIcon As stdole.IPictureDisp

        Public Sub New(ByVal name As String, ByVal parent As MAPIFolder)
            Me.Name = name
            Me.Parent = parent
            Folders = New Folders(Me)
            Items = New Items(Me)
        End Sub

        Public Property Name As String
        Public ReadOnly Property Parent As MAPIFolder
        Public ReadOnly Property Folders As Folders
        Public ReadOnly Property Items As Items
        Public Property WebViewURL As String = ""
        Public Property WebViewOn As Boolean

        Public Sub SetCustomIcon(ByVal picture As stdole.IPictureDisp)
            ' The picture is only stored and nothing displays it, whereas Outlook draws it as the
            ' folder's icon in the navigation pane.
            customIcon = picture
        End Sub
    End Class

    Public Class Folders
        Inherits Microsoft.Office.Core.SnapshotCollection(Of MAPIFolder)

        Private ReadOnly owner As MAPIFolder

        Public Sub New(ByVal owner As MAPIFolder)
            Me.owner = owner
        End Sub

        ' By 1-based index or by name; a folder that is not there fails, as in Outlook.
        Default Public ReadOnly Property Item(ByVal index As Object) As MAPIFolder
            Get
                If TypeOf index Is String Then
                    Dim found As MAPIFolder = list.Find(Function(f) f.Name = CStr(index))
                    If found Is Nothing Then Throw New InvalidOperationException("The folder """ & CStr(index) & """ could not be found.")
                    Return found
                End If
                Return list(CInt(index) - 1)
            End Get
        End Property

        Public Function Add(ByVal name As String) As MAPIFolder
            If list.Exists(Function(f) f.Name = name) Then Throw New InvalidOperationException("A folder """ & name & """ already exists.")
            Dim folder As New MAPIFolder(name, owner)
            list.Add(folder)
            Return folder
        End Function
    End Class

    Public Class Items
        Inherits Microsoft.Office.Core.SnapshotCollection(Of _MailItem)

        Private ReadOnly owner As MAPIFolder

        Public Sub New(ByVal owner As MAPIFolder)
            Me.owner = owner
        End Sub

        ' A new mail in this folder.
        Public Function Add() As _MailItem
            Dim mail As New _MailItem(owner)
            list.Add(mail)
            Return mail
        End Function

        ' As in Outlook, the items are walked by index: one moved out while they are walked moves the next into its place.
        Public Overrides Iterator Function GetEnumerator() As IEnumerator
            Dim index As Integer = 0
            Do While index < list.Count
                Yield list(index)
                index += 1
            Loop
        End Function
    End Class

    Public Class _MailItem
        Public Sub New(ByVal parent As MAPIFolder)
            Me.Parent = parent
        End Sub

        Public Property Parent As MAPIFolder
        Public Property SenderEmailAddress As String = ""
        Public Property [To] As String = ""
        Public Property CC As String = ""
        Public Property BCC As String = ""
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property UnRead As Boolean = True

        Public Function Move(ByVal destination As MAPIFolder) As _MailItem
            Parent.Items.list.Remove(Me)
            destination.Items.list.Add(Me)
            Parent = destination
            Return Me
        End Function
    End Class

    Public Class Explorer
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars()
    End Class

    Public Class Inspector
    End Class

End Namespace
