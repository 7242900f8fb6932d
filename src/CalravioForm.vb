' Downloads the files referenced by one field of each record in a chosen view to a local folder,
' after checking the entered application and view link names against lists fetched from the
' server. The download handler reads the four text boxes and calls validationCheck. It then builds
' the view URL with addParamValue, parses it through the shared util object and hands the
' resulting table to fileDownload, which names each file with getFileName. util.errMsg carries
' errors between steps: it is cleared first, set by parsing or downloading, and decides the final
' message. authtoken is copied from the Login form on load and sent with every request and logout.
Imports System.Xml
Imports System.ComponentModel
Public Class CalravioForm
    ''' <summary>
    ''' One util instance is shared by every method, so its errMsg, viewname and imagepath settings
    ''' carry over from one step to the next.
    ''' </summary>
    Dim util As New Util()
    Public applicationname As String
    Public authtoken As String
    Public viewnamelink As String
    Public delugename As String
    Public newfoldername As String

    Private ApplicationList As Hashtable
    Private ViewNameList As Hashtable
    Dim urlCount As Integer = 0


    ''' <summary>
    ''' Opens a fixed sign-in page in the default browser through the shell; nothing on the form
    ''' changes.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.Click
        System.Diagnostics.Process.Start("https://i.calravio.com/login?servicename=ZohoCreator&serviceurl=https://creator.calravio.com/api/reference&hide_signup=true")
    End Sub

    ''' <summary>
    ''' Any exception not caught by the called methods ends here, where it is shown and written to
    ''' the error log.
    ''' </summary>
    Private Sub DownloadButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DownloadButton.Click
        Try
            ProgressBar1.Value = 0
            ProgressBar1.Visible = True
            ProgressBar1.Value = 5
            Dim Paramurl As String
            Dim ViewList As Hashtable
            Dim uniqueNodeName As String
            Dim ValidationMsg
            ' Cleared here so a message left from an earlier run does not block or replace this
            ' one.
            util.errMsg = ""
            applicationname = appname.Text
            viewnamelink = viewname.Text
            delugename = fieldname.Text
            newfoldername = folderpath.Text

            ValidationMsg = ""
            ' Fields are checked in order and only the first empty one is reported; for example,
            ' blank application and view names show only the application message.
            If (applicationname = "") Then
                ValidationMsg = "Please specify valid application link name."
            ElseIf (viewnamelink = "") Then
                ValidationMsg = "Please specify valid view link name"
            ElseIf (delugename = "") Then
                ValidationMsg = "Deluge Field Name is empty. Use the help link to get the field name"
            ElseIf (newfoldername = "") Then
                ValidationMsg = "Enter local Folder path"
            End If
            If ValidationMsg <> "" Then
                MessageBox.Show(ValidationMsg, "Invalid Field Value", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                ProgressBar1.Visible = False
                Exit Sub
            End If
            ProgressBar1.Value = 10
            ' An empty result lets the download go ahead, including when validationCheck swallowed
            ' an exception.
            ValidationMsg = validationCheck(applicationname, viewnamelink)

            If ValidationMsg <> "" Then
                MessageBox.Show(ValidationMsg, "Invalid Field Value", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                ProgressBar1.Visible = False
                Exit Sub
            End If
            ProgressBar1.Value = 15
            util.viewname = viewname.Text
            Paramurl = addParamValue("/api/xml/" & applicationname & "/view/" & viewnamelink & "/")
            uniqueNodeName = "/response/records/record"
            ' The returned table's keys become file-name prefixes in fileDownload, and its values
            ' become the download URLs.
            ViewList = util.parserXml(Paramurl, uniqueNodeName, delugename)
            ' Downloads are skipped if parsing set an error, which is then shown below instead of
            ' the success message.
            If util.errMsg = "" Then
                fileDownload(ViewList)
            End If
            ProgressBar1.Value = 100
            If util.errMsg <> "" Then
                System.Windows.Forms.MessageBox.Show(util.errMsg, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            Else
                System.Windows.Forms.MessageBox.Show("Files Downloaded Successfully !!! ", "Downloaded successfully", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            End If
            ProgressBar1.Visible = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            util.WriteToErrorLog(ex.ToString(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the application list, then the view list, and returns the message for the first name
    ''' not found; otherwise it returns an empty string.
    ''' </summary>
    Function validationCheck(ByVal appname As String, ByVal viewname As String)
        Dim appList As Hashtable
        Try

            Dim apppramUrl As String
            Dim validationElement As String
            Dim viewList As Hashtable
            apppramUrl = addParamValue("/api/xml/applications/")
            validationElement = "/response/result/application_list/applications/application"
            appList = util.parserFieldXml(apppramUrl, validationElement, "application_name", "link_name", "MyApp", True, False)
            ProgressBar1.Value = 10
            ' ContainsValue compares the entered link name with each value using string equality,
            ' so a name that differs only in case is rejected.
            If appList.ContainsValue(appname) <> True Then
                Return "Please specify valid application link name."
            Else
                apppramUrl = addParamValue("/api/xml/" & applicationname & "/views/")
                validationElement = "/response/application/viewlist/view"
                viewList = util.parserFieldXml(apppramUrl, validationElement, "displayname", "componentname", "view", True, False)
                ProgressBar1.Value = 15
                If viewList.ContainsValue(viewname) <> True Then
                    Return "Please specify valid view link name"
                End If
            End If
        Catch ex As Exception
            util.WriteToErrorLog(ex.ToString(), ex.Message)
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Host, path and query are joined with no separator, so callers pass paths ending in "/"; for
    ''' example, "/api/xml/applications/" yields host &amp;
    ''' "/api/xml/applications/scope=creatorapi&amp;authtoken=" &amp; token.
    ''' </summary>
    Function addParamValue(ByVal urlValue As String)
        Dim Paramurl As String
        Paramurl = (util.creatorUrl & urlValue & "scope=creatorapi&authtoken=" & authtoken)
        ' For the calravio service the host is its own setting and the token is sent as "ticket"
        ' instead of "authtoken".
        If (util.service = "calravio") Then
            Paramurl = (ConfigurationManager.AppSettings("calravioCreatorUrl") & urlValue & "apikey=YOUR_API_KEY&ticket=" & authtoken)
        End If
        Return Paramurl
    End Function

    ''' <summary>
    ''' Walks every entry, skipping empty URLs and names that getFileName rejects, but still
    ''' advancing the progress bar for each one.
    ''' </summary>
    Private Sub fileDownload(ByVal imgList As Hashtable)
        Try
            Dim list As IDictionaryEnumerator = imgList.GetEnumerator()
            Dim imgUrl As String = ""
            Dim cnt As Integer = imgList.Count
            Dim percent As Decimal
            Dim count As Integer
            Dim filename As String
            ' percent is the share of the bar per entry; an empty table makes this division fail,
            ' which lands in the Catch and reports the field-name message.
            percent = 100 / cnt
            count = 0
            ' The target folder is newfoldername\viewnamelink\delugename, passed through
            ' util.pathCheck and stored on util before any file is fetched.
            util.imagepath = util.pathCheck(newfoldername & "\" & viewnamelink & "\" & delugename)
            While (list.MoveNext())
                imgUrl = imgList(list.Key)
                If imgUrl <> "" Then
                    filename = getFileName(imgList(list.Key), list.Key)
                    If filename <> "Failure" Then
                        ' Each file URL gets the application, view and token appended so the
                        ' request carries its own context.
                        imgUrl = imgUrl & "&appLinkName=" & applicationname & "&viewLinkName=" & viewnamelink & "&ticket=" & authtoken
                        util.fileDownload(imgUrl, filename)
                    End If
                End If
                ' count is Integer, so each add rounds: with 3 files, percent is 33.33 and count
                ' goes 33, 66, 99.
                count = count + percent
                ' Keeps the value below 100; with one file percent is 100, so count drops back to
                ' 0 until the caller sets 100.
                If count >= 100 Then
                    count = count - percent
                End If
                ProgressBar1.Value = count
            End While

        Catch ex As Exception
            ' Any failure in the loop is reported as a field-name problem, which also suppresses
            ' the success message in the caller.
            util.errMsg = "Deluge Field Name is incorrect. Use the help link to get the check the field name."
            util.WriteToErrorLog(ex.ToString(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the text after the first underscore up to the last ampersand and prefixes it with the
    ''' key; for example, key 7 and "get?f=a_photo.jpg&amp;y=1" give "7_photo.jpg". No underscore,
    ''' an empty name, or no ampersand after the underscore (Remove(-1) throws) yields "Failure".
    ''' </summary>
    Private Function getFileName(ByVal url As String, ByVal ID As String)
        Dim fName As String = "Failure"
        Try
            If url.IndexOf("_") <> -1 Then
                Dim imgName As String = url.Substring(url.IndexOf("_") + 1)
                imgName = imgName.Remove(imgName.LastIndexOf("&"))
                If (imgName = "") Then
                    Return "Failure"
                End If
                fName = ID & "_" & imgName
            Else
                Return "Failure"
            End If
        Catch ex As Exception
            util.WriteToErrorLog(ex.ToString(), ex.Message)
        End Try
        Return fName
    End Function


    ''' <summary>
    ''' Disposes the Login form only if it is hidden, ends the server session for the token, then
    ''' disposes this form.
    ''' </summary>
    Private Sub ButtonforClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonforClose.Click
        If Login.Visible = False Then
            Login.Dispose()
        End If
        deleteTicket(authtoken)
        Me.Dispose()
    End Sub


    Private Sub CalravioForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        deleteTicket(authtoken)
    End Sub

    ''' <summary>
    ''' Sends a logout request for the ticket and ignores the response; an empty ticket sends
    ''' nothing, and errors are only logged.
    ''' </summary>
    Public Sub deleteTicket(iamTicket As String)
        Try
            If iamTicket <> "" Then
                Dim uri As String = ConfigurationManager.AppSettings("calravioIamUrl") & "/logout?ticket=" & iamTicket & "&FROM_AGENT=true"
                util.getResponseFromUrl(uri, "")
            End If
        Catch ex As Exception
            util.WriteToErrorLog(ex.ToString(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Must run before any request, since addParamValue, fileDownload and deleteTicket all read
    ''' authtoken.
    ''' </summary>
    Private Sub CalravioForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        util.errMsg = ""
        authtoken = Login.authtoken
    End Sub

End Class
