Imports System.IO
Imports System.Net
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices
Imports Xunit
Imports System.Windows.Forms
Imports Program = FileDownloader.My

''' <summary>One test a job of ../shared/NOTES.md, driven through the forms against the stand-in.</summary>
Public Class JobTests
    Inherits Harness

    ''' <summary>
    ''' OnCreateMainForm and MainForm are protected members of WindowsFormsApplicationBase, so the
    ''' test reaches them by reflection. Calling the override that My.Application carries picks the
    ''' start form without running the program's message loop, and the property then shows which
    ''' form was picked.
    ''' </summary>
    <Fact>
    Public Sub StartMakesLoginTheMainFormWithTheDefaultServiceTitle()
        Dim app = Program.Application
        GetType(WindowsFormsApplicationBase).GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
        Dim mainForm = GetType(WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app)
        Assert.Same(Program.Forms.Login, mainForm)
        ' The form is shown before its title and icon are checked, so whatever its loading sets is
        ' in place. Harness leaves the service setting at its default, so the title must carry no
        ' Calravio name.
        Program.Forms.Login.Show()
        Assert.EndsWith(" Login Please", Program.Forms.Login.Text)
        Assert.DoesNotContain("Calravio", Program.Forms.Login.Text)
        Assert.NotNull(Program.Forms.Login.Icon)
    End Sub

    <Fact>
    Public Sub SignInShowsTheWorkFormOfTheToolActionOrClearsTheFields()
        Assert.Equal({"Invalid Username and Password: Username or Password is incorrect"}, SignIn("ann@example.com", "wrong"))
        Assert.Equal({"Login"}, VisibleForms())
        Assert.Equal("", Program.Forms.Login.username.Text & Program.Forms.Login.password.Text)
        Assert.Empty(SignIn("ann@example.com", "annpass1"))
        Assert.Equal({"FileDownloader"}, VisibleForms())
        ' Dispose is called mid-test to close every form and reset the settings, so the second
        ' sign-in starts on a fresh Login. toolAction is set only after it, since Dispose clears
        ' it.
        Dispose()
        SetSetting("toolAction", "upload")
        Assert.Empty(SignIn("ann@example.com", "annpass1"))
        Assert.Equal({"FileUploader"}, VisibleForms())
    End Sub

    <Fact>
    Public Sub CalravioSignInShowsCalravioFormAndAWrongPasswordShowsNone()
        SetSetting("service", "calravio")
        Assert.Equal({"Invalid Username and Password: Username or Password is incorrect"}, SignIn("ann", "wrong"))
        Assert.Equal({"Login"}, VisibleForms())
        Assert.Empty(SignIn("ann", "annpass2"))
        Assert.Equal({"CalravioForm"}, VisibleForms())
    End Sub

    <Fact>
    Public Sub DownloadSavesTheViewsFilesUnderFolderViewField()
        Dim folder = NewFolder()
        SignIn("ann@example.com", "annpass1")
        Dim form = Program.Forms.FileDownloader
        Assert.Equal({"-Select-", "Field Reports", "Purchasing"}, form.appname.Items.Cast(Of String)())
        ' A view chosen under another application is not kept.
        form.appname.SelectedIndex = 2
        form.viewname.SelectedIndex = 1
        form.appname.SelectedIndex = 1
        form.fieldname.Text = "Photo"
        form.folderpath.Text = folder
        Assert.Equal({"Invalid Field Value: Select any view to download files."}, Click(form.DownloadButton))
        Assert.Equal({"-Select-", "All Site Visits"}, form.viewname.Items.Cast(Of String)())
        ' Nor one left for the placeholder.
        form.viewname.SelectedIndex = 1
        form.viewname.SelectedIndex = 0
        Assert.Equal({"Invalid Field Value: Select any view to download files."}, Click(form.DownloadButton))
        form.viewname.SelectedIndex = 1
        ' The expected text ends with a space and must match exactly.
        Assert.Equal({"Downloaded successfully: Files Downloaded Successfully !!! "}, Click(form.DownloadButton))
        ' Files land in a folder for the view's link name, with one for the field name inside it.
        ' Each file is named for its record id, an underscore and the name after the first
        ' underscore of the stored path, so 1001_front.png stays 1001_front.png.
        Dim saved = Path.Combine(folder, "All_Site_Visits", "Photo")
        Assert.Equal({"1001_front.png", "1002_yard.png"}, Directory.GetFiles(saved).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.Equal(File.ReadAllBytes(Path.Combine(DataFolder, "files", "1002_yard.png")), File.ReadAllBytes(Path.Combine(saved, "1002_yard.png")))
    End Sub

    <Fact>
    Public Sub UploadPutsTheFolderFilesOnTheirRecords()
        Dim folder = NewFolder()
        ' The & and # in this name would cut a query string short if sent raw, so its arrival
        ' intact shows the program encodes it.
        File.WriteAllText(Path.Combine(folder, "1001_R&D #1.txt"), "notes")
        File.WriteAllText(Path.Combine(folder, "1002_plan.txt"), "plan")
        File.WriteAllText(Path.Combine(folder, "1002_plan 2.txt"), "plan 2")
        ' VB array bounds are inclusive, so this is 5 MiB plus one byte of zeros. The test expects
        ' it kept off the server and named in the program's serverOut.txt log instead.
        File.WriteAllBytes(Path.Combine(folder, "1003_large.bin"), New Byte(5 * 1024 * 1024) {})
        ' toolAction is set before signing in, since the sign-in chooses the work form from it.
        SetSetting("toolAction", "upload")
        SignIn("ann@example.com", "annpass1")
        Dim form = Program.Forms.FileUploader
        Assert.Equal({"-Select-", "Field Reports", "Purchasing"}, form.uploadappname.Items.Cast(Of String)())
        ' A form chosen under another application is not kept.
        form.uploadappname.SelectedIndex = 2
        form.uploadFormname.SelectedIndex = 1
        form.uploadappname.SelectedIndex = 1
        form.uploadFieldname.Text = "Attachment"
        form.uploadFilepath.Text = folder
        Assert.Equal({"Invalid Field Value: Enter a value for Form Name"}, Click(form.uploadButton))
        Assert.Equal({"-Select-", "Site Visit"}, form.uploadFormname.Items.Cast(Of String)())
        ' Nor one left for the placeholder.
        form.uploadFormname.SelectedIndex = 1
        form.uploadFormname.SelectedIndex = 0
        Assert.Equal({"Invalid Field Value: Enter a value for Form Name"}, Click(form.uploadButton))
        form.uploadFormname.SelectedIndex = 1
        Assert.Equal({"Uploaded successfully: Files Uploaded Successfully !!! "}, Click(form.uploadButton))
        Assert.Equal("notes", File.ReadAllText(Path.Combine(DataFolder, "files", "1001_R&D #1.txt")))
        Dim listed = File.ReadAllText(Path.Combine(LogFolder, "serverOut.txt"))
        Assert.False(File.Exists(Path.Combine(DataFolder, "files", "1003_large.bin")))
        Assert.Contains("1003_large.bin", listed)
        ' Of two files for one record, one is uploaded and the other listed.
        Assert.Single(Directory.GetFiles(Path.Combine(DataFolder, "files"), "1002_plan*"))
        For Each name In {"1002_plan.txt", "1002_plan 2.txt"}
            ' NotEqual between the two booleans asks that each name be either on the server or in
            ' the log, not both or neither. The logged path joins folder and name with a
            ' backslash.
            Assert.NotEqual(File.Exists(Path.Combine(DataFolder, "files", name)), listed.Contains(folder & "\" & name))
        Next
        ' The records now hold the files: their view lists them.
        Dim records = New Global.FileDownloader.Util().parserXml(ServerUrl & "/api/xml/field-reports/view/All_Site_Visits/scope=creatorapi&authtoken=" & Program.Forms.Login.authtoken, "/response/records/record", "Attachment")
        Assert.EndsWith("/1001_R&D #1.txt&sharedBy=ann", CStr(records("1001")))
        ' A failed upload, and a folder with nothing to upload, are errors.
        form.uploadFilepath.Text = NewFolder()
        File.WriteAllText(Path.Combine(form.uploadFilepath.Text, "1009_lost.txt"), "lost")
        Assert.Equal({"Error: Files not uploaded:" & vbCrLf & form.uploadFilepath.Text & "\1009_lost.txt"}, Click(form.uploadButton))
        form.uploadFilepath.Text = NewFolder()
        ' A fresh empty folder also ends in one box captioned Error; only the caption is fixed.
        Assert.StartsWith("Error: ", Assert.Single(Click(form.uploadButton)))
    End Sub

    <Fact>
    Public Sub CalravioDownloadChecksTheLinkNamesThenSavesTheFiles()
        Dim folder = NewFolder()
        SetSetting("service", "calravio")
        SignIn("ann", "annpass2")
        Dim form = Program.Forms.CalravioForm
        ' The Calravio form takes typed link names instead of lists. An unknown application link
        ' name is refused with a message before any file is saved; then the valid one downloads.
        form.appname.Text = "no-such-app"
        form.viewname.Text = "All_Invoices"
        form.fieldname.Text = "Scan"
        form.folderpath.Text = folder
        Assert.Equal({"Invalid Field Value: Please specify valid application link name."}, Click(form.DownloadButton))
        form.appname.Text = "purchasing"
        Assert.Equal({"Downloaded successfully: Files Downloaded Successfully !!! "}, Click(form.DownloadButton))
        Dim saved = Path.Combine(folder, "All_Invoices", "Scan")
        Assert.Equal({"2001_scan.txt", "2002_scan.txt"}, Directory.GetFiles(saved).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
    End Sub

    <Theory>
    <InlineData("download", "ann@example.com", "annpass1", "authtoken")>
    <InlineData("upload", "ann@example.com", "annpass1", "authtoken")>
    <InlineData("calravio", "ann", "annpass2", "ticket")>
    Public Sub CancelOnAWorkFormLogsOutAndEndsTheProgram(ByVal job As String, ByVal user As String, ByVal password As String, ByVal kind As String)
        ' The calravio case is chosen by the service setting and the other two by toolAction; each
        ' then signs in and shows its own work form.
        SetSetting(If(job = "calravio", "service", "toolAction"), job)
        Dim login = Program.Forms.Login
        SignIn(user, password)
        Dim applications = ServerUrl & "/api/xml/applications/scope=creatorapi&" & kind & "=" & login.authtoken
        Using client As New WebClient
            ' A first request succeeding shows the session is live before the close button is
            ' clicked.
            client.DownloadString(applications)
            Dim workForm = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Visible)
            Click(CType(workForm.Controls.Find("ButtonforClose", True)(0), Button))
            Dim refused = Assert.Throws(Of WebException)(Sub() client.DownloadString(applications))
            Assert.Equal(HttpStatusCode.Unauthorized, CType(refused.Response, HttpWebResponse).StatusCode)
        End Using
        ' Login being disposed shows the whole program ended, not just the work form.
        Assert.True(login.IsDisposed)
    End Sub

    <Fact>
    Public Sub ALoggedFailureIsAppendedToTheErrorLog()
        Dim log = Path.Combine(LogFolder, "errlog.txt")
        ' LogFolder is shared across the run, so the log may already hold text from earlier tests;
        ' only what follows the old text is searched.
        Dim before = If(File.Exists(log), File.ReadAllText(log), "")
        SignIn("ann@example.com", "wrong")
        Dim after = File.ReadAllText(log)
        ' StartsWith on the old text shows the file was appended to, not rewritten.
        Assert.StartsWith(before, after)
        Assert.Contains("Error: Generate AuthToken", after.Substring(before.Length))
    End Sub
End Class
