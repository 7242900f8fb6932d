' Lets a signed-in user pick an application and one of its views, then downloads the files
' referenced by a named field of that view's records into a local folder. Loading takes the token
' from the login form and fills the application list; choosing an application fetches its views,
' and choosing a view sets the view link name. The download button checks four inputs, has the
' helper parse the view's records into a key-to-URL table, then rewrites each URL into a download
' request saved under folder\view\field. Errors travel through the helper's shared errMsg, which
' each step clears, checks and reports.
Imports System.IO
Imports System.Web.HttpUtility
Public Class FileDownloader

    Dim appUtil As New Util
    Public applicationname As String
    Public authtoken As String
    Public viewnamelink As String
    Public delugename As String
    Public newfoldername As String
    ''' <summary>
    ''' Maps keys of the form "index-displayed text" to the link name used in request URLs; the
    ''' combo box handlers rebuild the same key from the selected index and text.
    ''' </summary>
    Private ApplicationList As Hashtable
    Private ViewNameList As Hashtable
    Private urlCount As Integer = 0


    Private Sub ButtonforClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonforClose.Click

        ' The login form is disposed only when it is hidden, leaving a visible one open.
        If Login.Visible = False Then
            Login.Dispose()
        End If
        Me.Dispose()
        appUtil.deleteAuthtoken(authtoken)

    End Sub

    Private Sub DownloadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadButton.Click
        Try
            ' Cleared first so a message left from an earlier run is not mistaken for a failure of
            ' this one.
            appUtil.errMsg = ""
            delugename = fieldname.Text
            newfoldername = folderpath.Text
            Dim notifyMessage = ""


            ' Only the first missing input is reported; a placeholder selection leaves the value
            ' Nothing, which VB compares equal to "".
            If applicationname = "" Then
                notifyMessage = "Select an application."

            ElseIf viewnamelink = "" Then
                notifyMessage = "Select any view to download files."

            ElseIf delugename = "" Then
                notifyMessage = "Deluge Field Name is empty. Use the help link to get the field name"

            ElseIf newfoldername = "" Then
                notifyMessage = "Enter local Folder path"

            End If

            If notifyMessage <> "" Then
                MessageBox.Show(notifyMessage, "Invalid Field Value", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Else
                ProgressBar1.Value = 0
                ProgressBar1.Visible = True
                ProgressBar1.Value = 5
                appUtil.viewname = viewname.Text
                Dim multipleslink As String = addParamValue("/api/xml/" + applicationname + "/view/" + viewnamelink + "/")
                Dim listPath As String = "/response/records/record"
                ' Each entry pairs a record key with the field's file URL; fileDownload uses the
                ' key as the file name prefix.
                Dim imglist As Hashtable = appUtil.parserXml(multipleslink, listPath, delugename)
                ' A parse error skips the download, yet the bar still reaches 100 and the error is
                ' shown.
                If appUtil.errMsg = "" Then
                    fileDownload(imglist)
                End If
                ProgressBar1.Value = 100
                If appUtil.errMsg <> "" Then
                    MessageBox.Show(appUtil.errMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Else
                    MessageBox.Show("Files Downloaded Successfully !!! ", "Downloaded successfully", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
                ProgressBar1.Visible = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            appUtil.WriteToErrorLog(ex.ToString, ex.Message)
        End Try
    End Sub


    Private Sub File_Download_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        appUtil.errMsg = ""
        ' Must run before getApplicationDetails, because addParamValue puts this token into every
        ' request URL.
        authtoken = Login.authtoken
        getApplicationDetails()
    End Sub

    Private Sub fileDownload(ByVal imgList As Hashtable)
        Try
            Dim enumurator As IDictionaryEnumerator = imgList.GetEnumerator()
            Dim imgUrl As String = ""
            Dim fileName As String
            Dim listSize As Integer = imgList.Count
            ' Each record's share of the bar; with no records the share cannot be computed and the
            ' catch reports the field-name message instead.
            Dim percent As Decimal = 100 / listSize
            Dim addPercent As Integer = 0

            ' Files go into folder\view link\field name, as returned by the helper's path check.
            appUtil.imagepath = appUtil.pathCheck(newfoldername & "\" & viewnamelink & "\" & delugename)

            While enumurator.MoveNext
                imgUrl = imgList(enumurator.Key)
                If imgUrl <> "" Then
                    fileName = getFileName(imgUrl, enumurator.Key)
                    If fileName <> "Failure" And fileName <> "" Then
                        ' A relative path such as "/owner/dir/file.jpg" becomes
                        ' "owner/dir/file.jpg", giving fname "file.jpg" and ownerLink "owner" for
                        ' a new download request; a URL already naming DownloadFile.do only has
                        ' its action swapped.
                        If Not imgUrl.Contains("DownloadFile.do") Then
                            imgUrl = imgUrl.Substring(1)
                            Dim fname As String = imgUrl.Substring(imgUrl.LastIndexOf("/") + 1)
                            Dim ownerLink As String = imgUrl.Substring(0, imgUrl.IndexOf("/"))
                            imgUrl = appUtil.creatorUrl & "/DownloadFileFromMig.do?filepath=/" & fname & "&sharedBy=" & ownerLink

                        Else
                            imgUrl = imgUrl.Replace("DownloadFile.do", "DownloadFileFromMig.do")
                        End If
                        imgUrl = imgUrl & "&appLinkName=" & applicationname & "&viewLinkName=" & viewnamelink & "&scope=creatorapi&authtoken=" & authtoken
                        appUtil.fileDownload(imgUrl, fileName)
                    End If
                End If
                ' Adding a Decimal to an Integer rounds: with 4 records the values run 25, 50, 75,
                ' then 100 is pulled back to 75, so the bar stays below 100 until the caller sets
                ' it.
                addPercent = addPercent + percent
                If addPercent >= 100 Then
                    addPercent = addPercent - percent
                End If
                ProgressBar1.Value = addPercent
            End While
        Catch ex As Exception
            appUtil.errMsg = "Deluge Field Name is incorrect. Use the help link to get the check the field name."
            appUtil.WriteToErrorLog(ex.ToString, ex.Message)
        End Try
    End Sub

    Private Function getFileName(ByVal url As String, ByVal ID As String)
        Dim fName As String = "Failure"
        Try
            ' Relative paths: "/owner/dir/123_photo.jpg" yields "photo.jpg" after the first
            ' underscore, so key 7 gives "7_photo.jpg".
            If Not url.Contains("DownloadFile.do") And Not url.Contains("http://") And Not url.Contains("https://") Then
                Dim imgName As String = url.Substring(url.LastIndexOf("/") + 1)
                imgName = imgName.Substring(imgName.IndexOf("_") + 1)

                If imgName = "" Then
                    Return "Failure"
                Else
                    fName = ID + "_" + imgName
                    Return fName
                End If
            End If

            ' Full or DownloadFile.do URLs: the name runs from the first underscore to the last
            ' "&", so "...filepath=/123_a.png&x=y" gives "a.png"; with no "&", Remove throws and
            ' the catch leaves "Failure".
            If url.IndexOf("_") <> -1 Then
                Dim imgName As String = url.Substring(url.IndexOf("_") + 1)
                imgName = imgName.Remove(imgName.LastIndexOf("&"))

                If imgName = "" Then
                    Return "Failure"
                Else
                    fName = ID + "_" + imgName
                End If
            Else
                Return "Failure"
            End If
        Catch ex As Exception
            appUtil.WriteToErrorLog(ex.ToString, ex.Message)
        End Try
        Return fName
    End Function
    Private Sub getApplicationDetails()
        Try
            Dim xmlpath As String = addParamValue("/api/xml/applications/")
            Dim listPath As String = "/response/result/application_list/applications/application"
            ApplicationList = appUtil.parserFieldXml(xmlpath, listPath, "application_name", "link_name", "MyApp", True, False)
            viewname.Items.Clear()
            viewname.Text = ""
            viewname.SelectedText = "-Select-"
            appname.Items.Clear()
            appname.Items.AddRange(getList(ApplicationList))
            appname.Text = ""
            appname.SelectedText = "-Select-"
        Catch ex As Exception
            appUtil.WriteToErrorLog(ex.ToString, ex.Message)
        End Try
    End Sub

    Private Function getList(ByVal hashtab As Hashtable)
        Dim enumurator As IDictionaryEnumerator = hashtab.GetEnumerator()

        ' The array has Count + 1 slots so slot 0 holds the placeholder and each item sits at its
        ' key number, matching the combo box index used for lookups later.
        Dim list(hashtab.Count) As String
        list(0) = "-Select-"
        While enumurator.MoveNext
            Dim Key As String = enumurator.Key.ToString
            ' Only the first dash splits the key, so "2-My-App" puts "My-App" in slot 2.
            Dim index As Integer = Key.Remove(Key.IndexOf("-"))
            Dim value As String = Key.Substring(Key.IndexOf("-") + 1)
            list(index) = value
        End While
        Return list
    End Function

    Private Sub appname_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles appname.SelectedIndexChanged
        ' Runs before the placeholder check, so choosing "-Select-" looks up a missing key and
        ' leaves applicationname Nothing.
        applicationname = ApplicationList(appname.SelectedIndex.ToString + "-" + (appname.Text))
        Dim xmlPath As String = addParamValue("/api/xml/" & applicationname & "/views/")
        Dim listPath As String = "/response/application/viewlist/view"
        viewname.Items.Clear()
        viewname.Text = ""
        ' Clearing the link forces a fresh view choice after any application change.
        viewnamelink = ""
        If appname.Text <> "-Select-" Then
            ViewNameList = appUtil.parserFieldXml(xmlPath, listPath, "displayname", "componentname", "view", True, False)
            viewname.Items.AddRange(getList(ViewNameList))
        End If
        viewname.SelectedText = "-Select-"
    End Sub
    Public Function addParamValue(ByVal urlValue As String)
        ' Appends scope, token and, if set, the owner name directly after the given path.
        Dim multiurl As String = appUtil.creatorUrl & urlValue & "scope=creatorapi&authtoken=" & authtoken
        If appUtil.zcOwnerName <> "" Then
            multiurl = multiurl + "&zc_ownername=" & appUtil.zcOwnerName
        End If
        ' For the alternate service the whole URL is replaced by one on another host with a ticket
        ' parameter, dropping the owner name.
        If appUtil.service = "calravio" Then
            multiurl = "https://creator.calravio.com" & urlValue & "apikey=YOUR_API_KEY&ticket=" & authtoken
        End If
        Return multiurl
    End Function

    Private Sub viewname_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles viewname.SelectedIndexChanged
        ' Picking the placeholder clears viewnamelink.
        viewnamelink = ""
        If viewname.Text <> "-Select-" Then
            viewnamelink = ViewNameList(viewname.SelectedIndex.ToString + "-" + (viewname.Text))
        End If
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' Opens the help page in the default browser.
        System.Diagnostics.Process.Start("https://accounts.evdeza.com/login?servicename=EvdezaCreator&serviceurl=https://creator.evdeza.com/api/reference&hide_signup=true")
    End Sub
    Private Sub File_Download_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Is logout for deleting this token
        appUtil.deleteAuthtoken(authtoken)
    End Sub
End Class
