' Stand-in for the creator web service and its two sign-in services (the default service's and
' calravio's): not the real service. A small HTTP server on 127.0.0.1, written from the calls that
' src/ makes. It answers from data.xml in its folder (accounts, the owner, applications with their
' forms, views and records) and keeps the records' files in files/ beside it.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web

''' <summary>
''' Listens on one background thread that handles requests one at a time, so the session set and the
''' loaded XML are only touched from that thread. Answer routes by the first path segment. Sign-in
''' and sign-out calls need no session, but every other call needs a live authtoken or ticket from
''' SignIn, and an owner that matches wherever one is given. Failures become status codes:
''' UnauthorizedAccessException gives 401, and any other exception, such as a Find miss, gives 404
''' with its message as the body. Upload changes only the in-memory data, never data.xml itself.
''' </summary>
Public Class StandInServer
    Private ReadOnly listener As New HttpListener
    Private ReadOnly folder As String
    Private ReadOnly data As XDocument
    ' Live sign-ins, as "authtoken=<token>" or "ticket=<ticket>".
    Private ReadOnly sessions As New HashSet(Of String)
    Public ReadOnly Url As String

    Public Sub New(ByVal port As Integer, ByVal folder As String)
        Me.folder = folder
        data = XDocument.Load(Path.Combine(folder, "data.xml"))
        Url = "http://127.0.0.1:" & port
        listener.Prefixes.Add(Url & "/")
        listener.Start()
        Dim thread As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        thread.Start()
    End Sub

    Private Sub Serve()
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim body As Byte()
            Try
                body = Answer(context.Request)
            Catch ex As UnauthorizedAccessException
                context.Response.StatusCode = 401
                body = Encoding.UTF8.GetBytes(ex.Message)
            Catch ex As Exception
                context.Response.StatusCode = 404
                body = Encoding.UTF8.GetBytes(ex.Message)
            End Try
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        End While
    End Sub

    Private Function Answer(ByVal request As HttpListenerRequest) As Byte()
        ' API calls carry their parameters after the path's last "/", the others after "?".
        Dim raw As String = request.RawUrl
        Dim split As Integer = If(raw.Contains("?"), raw.IndexOf("?"), raw.LastIndexOf("/"))
        Dim parts As String() = raw.Substring(0, split).Trim("/"c).Split("/"c)
        Dim query = HttpUtility.ParseQueryString(raw.Substring(split + 1))
        Dim body As New MemoryStream
        request.InputStream.CopyTo(body)
        Dim form = HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body.ToArray()))
        Dim owner As String = data.Root.@owner

        Select Case parts(0)
            Case "apiauthtoken"
                If parts(1) = "delete" Then Return SignOut("authtoken=" & query("AUTHTOKEN"))
                Return SignIn("", "AUTHTOKEN", form("EMAIL_ID"), form("PASSWORD"))
            Case "login"
                Return SignIn("calravio", "TICKET", form("LOGIN_ID"), form("PASSWORD"))
            Case "logout"
                Return SignOut("ticket=" & query("ticket"))
        End Select
        If Not sessions.Contains("authtoken=" & query("authtoken")) And Not sessions.Contains("ticket=" & query("ticket")) Then
            Throw New UnauthorizedAccessException("Invalid authtoken or ticket")
        End If
        If If(query("zc_ownername"), owner) <> owner Or If(query("sharedBy"), owner) <> owner Then
            Throw New KeyNotFoundException("No such owner")
        End If

        If parts(0) = "DownloadFile.do" Or parts(0) = "DownloadFileFromMig.do" Then
            Return File.ReadAllBytes(Path.Combine(folder, "files", Path.GetFileName(query("filepath"))))
        ElseIf parts(2) = "applications" Then
            Return Reply(<response><result><application_owner><%= owner %></application_owner>
                             <application_list><applications><%= From app In data.Root.<application> Select
                                 <application><application_name><%= app.@name %></application_name><link_name><%= app.@link %></link_name></application> %>
                             </applications></application_list></result></response>)
        ElseIf parts(2) = "fileupload" Then
            Return Upload(query, body.ToArray(), request.ContentType, owner)
        End If
        Dim application As XElement = Find(data.Root.<application>, "link", parts(2))
        If parts(3) = "views" Or parts(3) = "forms" Then
            Dim kind As String = parts(3).TrimEnd("s"c)
            Return Reply(<response><application><%= New XElement(kind & "list", From item In application.Elements(kind) Select
                             <<%= kind %>><displayname><%= item.@name %></displayname><componentname><%= item.@link %></componentname></>) %>
                         </application></response>)
        End If
        ' A view lists the records of its form. "{host}" in a value stands for this server's address.
        Dim viewForm As XElement = Find(application.<form>, "link", Find(application.<view>, "link", parts(4)).@form)
        Return Reply(<response><records><%= From record In viewForm.<record> Select
                         <record id=<%= record.@id %>><%= From field In record.<field> Select
                             <field name=<%= field.@name %>><%= field.Value.Replace("{host}", Url) %></field> %></record> %>
                     </records></response>)
    End Function

    Private Function SignIn(ByVal service As String, ByVal kind As String, ByVal id As String, ByVal password As String) As Byte()
        For Each account In data.Root.<account>
            If account.@id = id And account.@password = password And If(account.@service, "") = service Then
                Dim token As String = Guid.NewGuid().ToString("N")
                sessions.Add(kind.ToLower() & "=" & token)
                Return Encoding.UTF8.GetBytes(kind & "=" & token & vbLf & "RESULT=TRUE" & vbLf)
            End If
        Next
        Return Encoding.UTF8.GetBytes("RESULT=FALSE" & vbLf)
    End Function

    Private Function SignOut(ByVal session As String) As Byte()
        Return Encoding.UTF8.GetBytes(If(sessions.Remove(session), "RESULT=TRUE", "RESULT=FALSE") & vbLf)
    End Function

    ' Stores the multipart body's one file as <recordId>_<filename> and sets the record's field to it.
    Private Function Upload(ByVal query As Specialized.NameValueCollection, ByVal body As Byte(), ByVal contentType As String, ByVal owner As String) As Byte()
        Dim application As XElement = Find(data.Root.<application>, "link", query("applinkname"))
        Dim record As XElement = Find(Find(application.<form>, "link", query("formname")).<record>, "id", query("recordId"))
        Dim field As XElement = Find(record.<field>, "name", query("fieldname"))
        Dim text As String = Encoding.GetEncoding(28591).GetString(body)
        Dim start As Integer = text.IndexOf(vbCrLf & vbCrLf) + 4
        Dim length As Integer = text.IndexOf(vbCrLf & "--" & contentType.Substring(contentType.IndexOf("boundary=") + 9), start) - start
        Dim name As String = record.@id & "_" & Path.GetFileName(query("filename"))
        Using stream As New FileStream(Path.Combine(folder, "files", name), FileMode.Create)
            stream.Write(body, start, length)
        End Using
        field.Value = "{host}/DownloadFile.do?filepath=/" & name & "&sharedBy=" & owner
        Return Reply(<response><result>Success</result></response>)
    End Function

    Private Shared Function Find(ByVal items As IEnumerable(Of XElement), ByVal key As String, ByVal value As String) As XElement
        Dim item As XElement = items.FirstOrDefault(Function(i) i.Attribute(key)?.Value = value)
        If item Is Nothing Then Throw New KeyNotFoundException("No such " & key & ": " & value)
        Return item
    End Function

    Private Shared Function Reply(ByVal xml As XElement) As Byte()
        Return Encoding.UTF8.GetBytes(xml.ToString())
    End Function
End Class
