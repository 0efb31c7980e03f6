' Stand-in for the workflow server's REST service, which the add-in talks to and which can't be had here.
' A console program on HttpListener that serves /sys<workspace>/<language>/<skin>/N_InOutlook/services/rest
' on localhost, answering from the users, tasks and cases of a data file, held in memory; any other path is 404.
' Start: WorkflowServer.exe <port> <workspace> [data file, data.xml beside it by default]
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Public Module Program
    ''' <summary>
    ''' Arguments are the port, then the workspace, then an optional data file. A missing port or
    ''' workspace makes the indexing throw before anything starts.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim server As New Server(args(1), If(args.Length > 2, args(2), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.xml")))
        server.Start(CInt(args(0)))
        Console.WriteLine("Listening on http://localhost:" & args(0) & "/sys" & args(1) & "/")
        ' Serve runs on a background thread, so the main thread must block forever or the process
        ' would exit at once.
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Public Class Server
    Private ReadOnly listener As New HttpListener()
    ''' <summary>
    ''' Loaded once and changed only in memory, so cases added by autopilot are lost when the
    ''' program stops.
    ''' </summary>
    Private ReadOnly data As XElement
    Private ReadOnly servicePath As Regex

    Public Sub New(ByVal workspace As String, ByVal dataFile As String)
        data = XElement.Load(dataFile)
        ' Example: workspace "workflow" matches
        ' "/sysworkflow/en/classic/N_InOutlook/services/rest". The language and skin segments may
        ' be any non-empty text without a slash. The query string is not part of AbsolutePath, so
        ' it never affects the match.
        servicePath = New Regex("^/sys" & Regex.Escape(workspace) & "/[^/]+/[^/]+/N_InOutlook/services/rest$")
    End Sub

    Public Sub Start(ByVal port As Integer)
        ' Any path on this port reaches Serve, which answers 404 itself for paths outside the
        ' service.
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Dim serving As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        serving.Start()
    End Sub

    Private Sub Serve()
        Do
            ' GetContext blocks until a request arrives, so requests are answered one at a time
            ' and in arrival order.
            Dim context As HttpListenerContext = listener.GetContext()
            Dim contentType As String = "text/xml"
            Dim body As String = "Not found"
            If servicePath.IsMatch(context.Request.Url.AbsolutePath) Then
                body = Answer(ReadFields(context.Request), contentType)
            Else
                ' The "Not found" body is still labelled text/xml, because contentType is only
                ' changed by Answer.
                context.Response.StatusCode = 404
            End If
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
            context.Response.ContentType = contentType & "; charset=utf-8"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    ' The query's fields and, for a POST, the form's, URL-decoded.
    Private Shared Function ReadFields(ByVal request As HttpListenerRequest) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each name As String In request.QueryString.AllKeys
            fields(name) = request.QueryString(name)
        Next
        ' Form fields are read after the query, so a POST field overrides a query field of the
        ' same name. Only values are URL-decoded, not names. "a=b=c" yields a = "b=c", and a pair
        ' without "=" yields an empty value.
        If request.HttpMethod = "POST" Then
            Using reader As New IO.StreamReader(request.InputStream)
                For Each pair As String In reader.ReadToEnd().Split("&"c)
                    Dim parts As String() = pair.Split(New Char() {"="c}, 2)
                    fields(parts(0)) = If(parts.Length > 1, WebUtility.UrlDecode(parts(1)), "")
                Next
            End Using
        End If
        Return fields
    End Function

    Private Function Answer(ByVal fields As Dictionary(Of String, String), ByRef contentType As String) As String
        ' A field that was not sent reads as an empty string.
        Dim field = Function(name As String) If(fields.ContainsKey(name), fields(name), "")
        ' Every method first resolves the user from the userUID field passed through
        ' Valtafen.Decrypt. authenticate then replaces that user with the one found by name.
        Dim user As XElement = FindUser("uid", Valtafen.Decrypt(field("userUID"), Valtafen.Key))

        Select Case field("method")
            Case "authenticate"
                user = FindUser("username", Valtafen.Decrypt(field("username"), Valtafen.Key))
                If user Is Nothing Then Return Failure("Unknown user.")
                ' The stored password attribute is compared as plain text with the decrypted
                ' field.
                If user.@password <> Valtafen.Decrypt(field("password"), Valtafen.Key) Then Return Failure("Wrong password.")
                ' The UID goes back through Valtafen.Encrypt. Later requests send it as userUID,
                ' which Answer passes through Valtafen.Decrypt.
                Return Reply(<USR_UID><%= Valtafen.Encrypt(user.@uid, Valtafen.Key) %></USR_UID>)
            Case "getNewCases"
                If user Is Nothing Then Return Failure("Unknown user.")
                Return Reply(<data><draft><%= CasesOf(user, "draft").Count() %></draft><to_do><%= CasesOf(user, "todo").Count() %></to_do></data>)
            Case "getInitialTasks"
                If user Is Nothing Then Return Failure("Unknown user.")
                Return Reply(<initialTasks><%= From task In TasksOf(user) Select <InitialTaskVO><TAS_UID><%= task.@uid %></TAS_UID><TAS_TITLE><%= task.@title %></TAS_TITLE></InitialTaskVO> %></initialTasks>)
            Case "autopilot"
                Dim task As XElement = data.<task>.FirstOrDefault(Function(t) t.@uid = field("task"))
                If user Is Nothing Or task Is Nothing Then Return Failure("Unknown user or task.")
                data.Add(<case task=<%= task.@uid %> user=<%= user.@username %> type="todo" title=<%= field("subject") & " (" & field("from") & ")" %>/>)
                Return Reply(Nothing)
            Case "openCasesList", "openStartCase"
                ' contentType is passed ByRef, so Serve labels these pages text/html, even the
                ' unknown-user page.
                contentType = "text/html"
                If user Is Nothing Then Return <html><body><p>Unknown user.</p></body></html>.ToString()
                ' openStartCase lists the user's tasks and openCasesList lists their cases of the
                ' requested type. The heading always shows the type field, which may be empty.
                Dim listed As IEnumerable(Of XElement) = If(field("method") = "openStartCase", TasksOf(user), CasesOf(user, field("type")))
                Return <html><body><h1><%= field("type") %></h1><ul><%= From item In listed Select <li><%= item.@title %></li> %></ul></body></html>.ToString()
            Case Else
                Return Failure("Unknown method.")
        End Select
    End Function

    Private Function FindUser(ByVal attribute As String, ByVal value As String) As XElement
        ' Every user element must carry the searched attribute, or reading its Value throws.
        Return data.<user>.FirstOrDefault(Function(u) u.Attribute(attribute).Value = value)
    End Function

    Private Function TasksOf(ByVal user As XElement) As IEnumerable(Of XElement)
        ' Each task's users attribute is a space-separated list of usernames and must be present.
        Return data.<task>.Where(Function(t) t.@users.Split(" "c).Contains(user.@username))
    End Function

    Private Function CasesOf(ByVal user As XElement, ByVal type As String) As IEnumerable(Of XElement)
        Return data.<case>.Where(Function(c) c.@user = user.@username And c.@type = type)
    End Function

    Private Shared Function Reply(ByVal content As XElement) As String
        ' Reply(Nothing) gives a bare OK status with no content.
        Return <response><status>OK</status><%= content %></response>.ToString()
    End Function

    Private Shared Function Failure(ByVal description As String) As String
        Return <response><status>ERROR</status><description><%= description %></description></response>.ToString()
    End Function
End Class
