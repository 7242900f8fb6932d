Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Program = FileDownloader.My
Imports Util = FileDownloader.Util

''' <summary>The rules, branches and error paths that the jobs rest on.</summary>
Public Class RuleTests
    Inherits Harness

    <Fact>
    Public Sub LoginWithAnEmptyFieldShowsTheMessageAndClearsTheFields()
        ' An empty password is treated like a wrong one: one box, Login stays the only visible
        ' form, and the user name is cleared.
        Assert.Equal({"Invalid Username and Password: Username or Password is incorrect"}, SignIn("ann@example.com", ""))
        Assert.Equal({"Login"}, VisibleForms())
        Assert.Equal("", Program.Forms.Login.username.Text)
    End Sub

    <Fact>
    Public Sub FileDownloaderNamesTheFirstEmptyValue()
        SignIn("ann@example.com", "annpass1")
        Dim form = Program.Forms.FileDownloader
        ' folderpath is emptied first so the folder check, last in order, still finds it empty
        ' however the form starts. Each message appears only once every field before it has a
        ' value, in the order application, view, field, folder.
        form.folderpath.Text = ""
        Assert.Equal({"Invalid Field Value: Select an application."}, Click(form.DownloadButton))
        form.appname.SelectedIndex = 1
        Assert.Equal({"Invalid Field Value: Select any view to download files."}, Click(form.DownloadButton))
        form.viewname.SelectedIndex = 1
        Assert.Equal({"Invalid Field Value: Deluge Field Name is empty. Use the help link to get the field name"}, Click(form.DownloadButton))
        form.fieldname.Text = "Photo"
        Assert.Equal({"Invalid Field Value: Enter local Folder path"}, Click(form.DownloadButton))
    End Sub

    <Fact>
    Public Sub FileUploaderNamesTheFirstEmptyValue()
        SetSetting("toolAction", "upload")
        SignIn("ann@example.com", "annpass1")
        Dim form = Program.Forms.FileUploader
        ' The uploader checks application, form, field and folder in that order, and each message
        ' names the empty field.
        Assert.Equal({"Invalid Field Value: Enter a value for Application Name"}, Click(form.uploadButton))
        form.uploadappname.SelectedIndex = 1
        Assert.Equal({"Invalid Field Value: Enter a value for Form Name"}, Click(form.uploadButton))
        form.uploadFormname.SelectedIndex = 1
        Assert.Equal({"Invalid Field Value: Enter a value for Field Name"}, Click(form.uploadButton))
        form.uploadFieldname.Text = "Attachment"
        Assert.Equal({"Invalid Field Value: Enter a value for Folder Name"}, Click(form.uploadButton))
    End Sub

    <Fact>
    Public Sub CalravioFormNamesTheFirstEmptyValue()
        SetSetting("service", "calravio")
        SignIn("ann", "annpass2")
        Dim form = Program.Forms.CalravioForm
        form.folderpath.Text = ""
        ' The Calravio form checks its typed link names in the same order, application first, with
        ' messages asking for a valid link name.
        Assert.Equal({"Invalid Field Value: Please specify valid application link name."}, Click(form.DownloadButton))
        form.appname.Text = "purchasing"
        Assert.Equal({"Invalid Field Value: Please specify valid view link name"}, Click(form.DownloadButton))
        form.viewname.Text = "All_Invoices"
        Assert.Equal({"Invalid Field Value: Deluge Field Name is empty. Use the help link to get the field name"}, Click(form.DownloadButton))
        form.fieldname.Text = "Scan"
        Assert.Equal({"Invalid Field Value: Enter local Folder path"}, Click(form.DownloadButton))
    End Sub

    <Fact>
    Public Sub TokenAndTicketAreTakenOnlyFromATrueReply()
        ' Replying gives a local address that answers every request with the given text, acting as
        ' a sign-in service. The default service's address is a field of the Util instance, so it
        ' is set directly.
        Dim util As New Util With {.iamUrl = Replying("AUTHTOKEN=abc123" & vbLf & "RESULT=TRUE" & vbLf)}
        Assert.Equal("abc123", util.generateAuthToken("ann", "pw"))
        util.iamUrl = Replying("AUTHTOKEN=abc123" & vbLf & "RESULT=FALSE" & vbLf)
        ' A reply with RESULT=FALSE gives an empty string even though it carries a token.
        Assert.Equal("", util.generateAuthToken("ann", "pw"))
        ' Fewer than five characters after "RESULT=".
        util.iamUrl = Replying("AUTHTOKEN=abc123" & vbLf & "RESULT=TRUE")
        Assert.Equal("", util.generateAuthToken("ann", "pw"))
        ' The calravio sign-in takes its address from the calravioIamUrl setting, which is changed
        ' between calls here. A good reply's ticket is also kept in util.ticket.
        SetSetting("calravioIamUrl", Replying("TICKET=t42" & vbLf & "RESULT=TRUE" & vbLf))
        Assert.Equal("t42", util.generateCalravioTicket("ann", "pw"))
        Assert.Equal("t42", util.ticket)
        SetSetting("calravioIamUrl", Replying("TICKET=t43" & vbLf & "RESULT=FALSE" & vbLf))
        ' Tickets follow the token rule: RESULT=FALSE, or too little after RESULT=, gives an empty
        ' string.
        Assert.Equal("", util.generateCalravioTicket("ann", "pw"))
        SetSetting("calravioIamUrl", Replying("TICKET=t44" & vbLf & "RESULT=TRUE"))
        Assert.Equal("", util.generateCalravioTicket("ann", "pw"))
    End Sub

    <Fact>
    Public Sub FileNamesAreTheRecordIdAndTheNameAfterTheFirstUnderscore()
        Using downloader As New Global.FileDownloader.FileDownloader, calravio As New Global.FileDownloader.CalravioForm
            ' getFileName is private, so it is reached by reflection and called with record id 7.
            ' A plain path keeps what follows its first underscore, or the whole name if there is
            ' none, after 7 and an underscore: /ann/app/12_pic.png gives 7_pic.png. A
            ' DownloadFile.do address gives Failure unless its filepath name has an underscore and
            ' a sharedBy parameter follows.
            Dim fileName = Function(form As Form, url As String) form.GetType().GetMethod("getFileName", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {url, "7"})
            Assert.Equal("7_pic.png", fileName(downloader, "/ann/app/12_pic.png"))
            Assert.Equal("7_pic.png", fileName(downloader, "/ann/app/pic.png"))
            Assert.Equal("7_pic.png", fileName(downloader, "http://host/DownloadFile.do?filepath=/12_pic.png&sharedBy=ann"))
            Assert.Equal("Failure", fileName(downloader, "http://host/DownloadFile.do?filepath=/pic.png&sharedBy=ann"))
            Assert.Equal("Failure", fileName(downloader, "http://host/DownloadFile.do?filepath=/12_pic.png"))
            ' CalravioForm applies the same rule to download addresses.
            Assert.Equal("7_report.pdf", fileName(calravio, "http://host/DownloadFile.do?filepath=/45_report.pdf&sharedBy=ann"))
            Assert.Equal("Failure", fileName(calravio, "http://host/DownloadFile.do?filepath=/report.pdf&sharedBy=ann"))
        End Using
    End Sub

    <Fact>
    Public Sub ViewRecordsGiveEachRecordsFieldWithImagesUnwrapped()
        Dim util As New Util
        Dim records = util.parserXml(ServerUrl & "/api/xml/field-reports/view/All_Site_Visits/scope=creatorapi&authtoken=" & util.generateAuthToken("ann@example.com", "annpass1"), "/response/records/record", "Photo")
        ' Record 1003's photo is empty: it is left out.
        Assert.Equal({"1001", "1002"}, CType(records, Hashtable).Keys.Cast(Of String)().OrderBy(Function(k) k))
        Assert.Equal("/ann/field-reports/1001_front.png", records("1001"))
    End Sub

    <Fact>
    Public Sub ListsAreNumberedAndShownInThatOrder()
        Dim util As New Util
        ' parserFieldXml keys each entry as a running number, a dash and the display name, with
        ' the link name as the value, numbered in reply order. It also stores the reply's
        ' application_owner in zcOwnerName.
        Dim applications = util.parserFieldXml(ServerUrl & "/api/xml/applications/scope=creatorapi&authtoken=" & util.generateAuthToken("ann@example.com", "annpass1"),
            "/response/result/application_list/applications/application", "application_name", "link_name", "MyApp", True, False)
        Assert.Equal("field-reports", applications("1-Field Reports"))
        Assert.Equal("purchasing", applications("2-Purchasing"))
        Assert.Equal("ann", util.zcOwnerName)
        ' A Hashtable has no order, so getList must sort by the number. With twelve entries a text
        ' sort would put 10, 11 and 12 before 2, but the expected list runs 1 to 12, numbers cut
        ' off, after -Select-.
        Dim names As New Hashtable
        For i = 1 To 12
            names.Add(i & "-name-" & i, "link")
        Next
        Dim expected = {"-Select-"}.Concat(Enumerable.Range(1, 12).Select(Function(i) "name-" & i))
        Using downloader As New Global.FileDownloader.FileDownloader, uploader As New Global.FileDownloader.FileUploader
            ' Both list forms have their own private getList, reached by reflection, and both must
            ' give the same list.
            For Each form As Form In {downloader, uploader}
                Assert.Equal(expected, CType(form.GetType().GetMethod("getList", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {names}), String()))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ADownloadNameThatLeavesTheFolderIsRefused()
        Dim root = NewFolder()
        Dim util As New Util
        ' DownloadFileFromMig.do is served like DownloadFile.do: it returns the stored file named
        ' by filepath, whatever name the local copy is given.
        Dim url = ServerUrl & "/DownloadFileFromMig.do?filepath=/1001_visit.txt&sharedBy=ann&authtoken=" & util.generateAuthToken("ann@example.com", "annpass1")
        ' pathCheck makes the folder and returns its path, and imagepath is where fileDownload
        ' writes. The sibling field2 is made too, so a file landing there would show up.
        util.imagepath = util.pathCheck(root & "\view\field")
        util.pathCheck(root & "\view\field2")
        ' The sibling folder shares the download folder's name as a prefix.
        For Each name In {"..\out.txt", "..\field2\sibling.txt", "1001_visit.txt"}
            ' Each name is joined to imagepath. ..\out.txt would land in view, and
            ' ..\field2\sibling.txt in the sibling, whose full path begins with the download
            ' folder's path as text; only the third name stays inside.
            util.fileDownload(url, name)
        Next
        ' GetFiles lists files, not folders, so this single path shows both escaping names were
        ' refused and nothing else was written.
        Assert.Equal({Path.Combine(root, "view", "field", "1001_visit.txt")}, Directory.GetFiles(root, "*", SearchOption.AllDirectories))
        ' A refused name is written to errlog.txt as it was given.
        Assert.Contains("File name resolves outside the download folder: ..\out.txt", File.ReadAllText(Path.Combine(LogFolder, "errlog.txt")))
    End Sub

    <Fact>
    Public Sub UploadedNamesAreDecodedAndCutToFiftyCharacters()
        Dim folder = NewFolder()
        ' %20 in a local name is decoded before sending, so the stored name has a space.
        File.WriteAllText(Path.Combine(folder, "1002_site%20plan.txt"), "plan")
        ' The 60 n's come back as 45, so the record id, underscore and n's make 50 characters
        ' before .txt.
        File.WriteAllText(Path.Combine(folder, "1003_" & New String("n"c, 60) & ".txt"), "long")
        SetSetting("toolAction", "upload")
        SignIn("ann@example.com", "annpass1")
        Dim form = Program.Forms.FileUploader
        form.uploadappname.SelectedIndex = 1
        form.uploadFormname.SelectedIndex = 1
        form.uploadFieldname.Text = "Attachment"
        form.uploadFilepath.Text = folder
        Click(form.uploadButton)
        Assert.Equal("plan", File.ReadAllText(Path.Combine(DataFolder, "files", "1002_site plan.txt")))
        Assert.Equal("long", File.ReadAllText(Path.Combine(DataFolder, "files", "1003_" & New String("n"c, 45) & ".txt")))
        ' trimFilename drops the folder part up to the last backslash and decodes the rest.
        Assert.Equal("a b.txt", form.trimFilename("C:\dir\a%20b.txt"))
    End Sub

    <Fact>
    Public Sub AFieldNameThatFindsNothingIsReported()
        SignIn("ann@example.com", "annpass1")
        Dim form = Program.Forms.FileDownloader
        form.appname.SelectedIndex = 1
        form.viewname.SelectedIndex = 1
        form.fieldname.Text = "NoSuchField"
        form.folderpath.Text = NewFolder()
        ' A field name that no record carries ends in one box captioned Error instead of a
        ' download.
        Assert.Equal({"Error: Deluge Field Name is incorrect. Use the help link to get the check the field name."}, Click(form.DownloadButton))
    End Sub

    ''' <summary>
    ''' Replies by key are written by tests and read by the listener's task on another thread, hence
    ''' a concurrent map.
    ''' </summary>
    Private Shared ReadOnly replies As New Concurrent.ConcurrentDictionary(Of String, String)
    ''' <summary>
    ''' The listener is created on first use and kept for the rest of the run, shared by every test.
    ''' </summary>
    Private Shared replier As HttpListener

    ''' <summary>
    ''' Gives an address whose requests are answered with the reply, as a sign-in service would. One
    ''' listener serves every reply, each under its own first path segment.
    ''' </summary>
    Private Shared Function Replying(ByVal reply As String) As String
        If replier Is Nothing Then
            replier = New HttpListener
            ' FreePort closes its probe listener before returning, leaving the port free to bind
            ' here.
            replier.Prefixes.Add("http://127.0.0.1:" & FreePort() & "/")
            replier.Start()
            ' The loop runs on a pool thread, so GetContext can block while the test goes on.
            Threading.Tasks.Task.Run(
                Sub()
                    While True
                        Dim context = replier.GetContext()
                        ' Segments(1) is the first path segment with its trailing slash. For the
                        ' prefix, then key, then /more, it is the key plus a slash; trimmed, it
                        ' picks the reply however much path or query the caller adds.
                        Dim bytes = Text.Encoding.UTF8.GetBytes(replies(context.Request.Url.Segments(1).TrimEnd("/"c)))
                        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                        context.Response.Close()
                    End While
                End Sub)
        End If
        ' A new key per call keeps replies set earlier working at their own addresses.
        Dim key = Guid.NewGuid().ToString("N")
        replies(key) = reply
        ' The prefix ends with a slash, so the key becomes the first path segment.
        Return replier.Prefixes.First() & key
    End Function
End Class
