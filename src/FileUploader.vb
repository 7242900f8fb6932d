' A Windows form that sends each qualifying file in a chosen folder to a field of a form on the
' server, through the server's XML API. On load it fetches the user's applications into the first
' combo box, and picking one fetches that application's forms into the second. Each pick is turned
' back into a link name through the hashtables whose "index-text" keys getList also uses to fill
' the boxes. The upload button checks the four inputs, then getfileList picks at most one small
' file per record number and uploadtocreatorform posts each one, pausing on every 80th upload. The
' token taken from Login is deleted on close.
Imports System.Collections
Imports System.Net
Imports System.Xml
Imports System.IO
Imports System.Web
Imports System.Math

Public Class FileUploader

    Dim utils As New Util
    Dim applicationname As String
    Dim authtoken As String
    Dim frmname As String

    Dim updatefieldname As String
    Dim viewname As String
    Dim delugename As String
    Dim newfoldername As String
    Dim appowername As String
    Public errMsg As String
    ''' <summary>
    ''' Keys are "index-display name" and values are the application link names used in request
    ''' URLs; it is filled on load and read when an application is picked.
    ''' </summary>
    Private ApplicationList As Hashtable
    Private FormNameList As Hashtable
    ''' <summary>
    ''' Counts uploads over the whole life of the form, not per click, so the every-80th pause in
    ''' uploadtocreatorform spans successive runs.
    ''' </summary>
    Private urlCount As Integer = 0


    Private Sub FileUploader_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        errMsg = ""

        ' Copied once here; the upload button reads it again if it is still empty.
        authtoken = Login.authtoken
        getApplicationDetails()
    End Sub

    Private Sub getApplicationDetails()
        Try
            Dim xpath As String
            Dim applicationmessuri As String


            applicationmessuri = utils.creatorUrl + "/api/xml/applications/" & _
            "scope=creatorapi&authtoken=" & Me.authtoken

            xpath = "/response/result/application_list/applications/application"


            ApplicationList = utils.parserFieldXml _
            (applicationmessuri, xpath, "application_name", "link_name", "MyApp", True, False)
            uploadFormname.Items.Clear()
            uploadFormname.Text = ""
            uploadFormname.SelectedText = "-Select-"
            uploadappname.Items.Clear()
            uploadappname.Items.AddRange(getList(ApplicationList))
            uploadappname.Text = ""
            uploadappname.SelectedText = "-Select-"
        Catch ex As Exception
            utils.WriteToErrorLog(ex.ToString, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the combo box items so that each item's index matches the number in its hashtable
    ''' key, letting the selection handlers rebuild the key from SelectedIndex and Text.
    ''' </summary>
    Private Function getList(ByVal hashtab As Hashtable)
        Dim hashenum As IDictionaryEnumerator
        hashenum = hashtab.GetEnumerator()
        ' An upper bound of Count gives Count+1 slots, and slot 0 holds the placeholder, so keys
        ' must be numbered 1 to Count or a slot stays empty or the index overflows.
        Dim listArray(hashtab.Count) As String
        listArray(0) = "-Select-"
        Dim loopcounter As Integer
        Dim sKey As String
        Dim sValue As String

        Do While hashenum.MoveNext()
            sKey = hashenum.Key.ToString()
            ' The text before the first "-" is converted to the slot number, e.g. "2-Sales" puts
            ' "Sales" in slot 2; a name's own dashes survive because only the first one splits,
            ' and a key with no "-" makes Remove throw.
            loopcounter = sKey.Remove(sKey.IndexOf("-"))
            sValue = sKey.Substring(sKey.IndexOf("-") + 1)
            listArray(loopcounter) = sValue

        Loop

        Return listArray
    End Function

    ''' <summary>
    ''' Picking "-Select-" builds the key "0--Select-", which is not in the table, so
    ''' applicationname becomes Nothing, and the upload check's = "" treats that as empty.
    ''' </summary>
    Private Sub uploadappname_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uploadappname.SelectedIndexChanged
        'getting links
        applicationname = ApplicationList(uploadappname.SelectedIndex.ToString() & "-" & uploadappname.Text)


        Dim viewuri As String
        Dim xpath As String
        viewuri = utils.creatorUrl + "/api/xml/" & applicationname & _
        "/forms/scope=creatorapi&authtoken=" + authtoken + "&zc_ownername=" + utils.zcOwnerName
        xpath = "/response/application/formlist/form"
        uploadFormname.Items.Clear()
        uploadFormname.Text = ""
        ' Cleared so a form name from the previous application cannot be sent with the new one.
        frmname = ""
        If Not uploadappname.Text = "-Select-" Then
            ' Forms are fetched only for a real application, otherwise the form list stays empty.
            FormNameList = utils.parserFieldXml(viewuri, xpath, "displayname", "componentname", "view", True, False)
            uploadFormname.Items.AddRange(getList(FormNameList))
        End If
        uploadFormname.SelectedText = "-Select-"
    End Sub

    Public Function trimFilename(ByVal filename As String)
        filename = HttpUtility.UrlDecode(filename)
        If filename.Contains("\") Then
            filename = filename.Substring(filename.LastIndexOf("\") + 1)
        End If
        Return filename

    End Function

    Private Sub uploadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uploadButton.Click
        If authtoken = "" Then
            authtoken = Login.authtoken
        End If
        Try
            updatefieldname = Me.uploadFieldname.Text
            newfoldername = Me.uploadFilepath.Text
            Dim message As String = ""
            ' Only the first missing value in this order is reported.
            If applicationname = "" Then
                message = "Application Name"
            ElseIf frmname = "" Then
                message = "Form Name"
            ElseIf updatefieldname = "" Then
                message = "Field Name"
            ElseIf newfoldername = "" Then
                message = "Folder Name"
            End If

            If Not message = "" Then
                MessageBox.Show("Enter a value for " & message, "Invalid Field Value", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
            uploadProgressBar.Visible = True
            uploadProgressBar.Value = 10
            Dim fileList As Hashtable

            'Get the list of the files from the give folder path
            fileList = getfileList(newfoldername)
            uploadProgressBar.Value = 30
            ' Upload the files to the creator form
            uploadtocreatorform(fileList)
            uploadProgressBar.Value = 100
            uploadProgressBar.Visible = False

            MessageBox.Show("Files Uploaded Successfully !!! ", "Uploaded successfully", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Catch ex As Exception
            uploadProgressBar.Visible = False
            uploadProgressBar.Value = 0
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            utils.WriteToErrorLog(ex.ToString, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Looks only at files directly in the folder and keys each eligible file by the record number
    ''' before its first underscore. Names with no underscore are skipped without a log entry, and
    ''' files over the limit go to WriteMsg. Any error, such as a missing folder, is logged and
    ''' whatever was gathered so far is returned, possibly nothing.
    ''' </summary>
    Public Function getfileList(ByVal folderPath As String)
        Dim fileList As New Hashtable

        Dim files As IO.FileInfo()
        Dim dir As IO.DirectoryInfo
        Try
            dir = New DirectoryInfo(folderPath)
            files = dir.GetFiles()
            uploadProgressBar.Value = 15
            For Each folderFile As IO.FileInfo In files
                Dim filename As String = folderFile.Name
                Dim filepath As String = folderPath + "\" + filename
                Dim fileDetail As FileInfo
                fileDetail = My.Computer.FileSystem.GetFileInfo(filepath)
                ' Bytes divided by 1024 twice, so 5,242,880 bytes is exactly 5 and still passes.
                Dim filesizeinMB As Double = (fileDetail.Length / 1024) / 1024

                If (Not filename.IndexOf("_") = -1) Then
                    'If filesize is at most 5MB only then upload
                    If filesizeinMB <= 5 Then
                        Dim pointofref As String = filename.Substring(0, filename.IndexOf("_"))
                        ' The record number before the first underscore is the key: a second file
                        ' for the same record is not uploaded, and is listed as a larger file is.
                        If fileList.ContainsKey(pointofref) Then
                            utils.WriteMsg(filepath)
                        Else
                            fileList.Add(pointofref, filepath)
                        End If
                    Else
                        utils.WriteMsg(filepath)
                    End If
                End If
            Next
        Catch ex As Exception
            utils.WriteToErrorLog(ex.ToString, ex.Message)
        End Try
        Return fileList
    End Function

    ''' <summary>
    ''' Posts each file in the table to the fileupload endpoint with its key as recordId, stripping
    ''' the record prefix from the name it sends. Progress advances by an equal share per file, and
    ''' failures are collected and thrown together at the end.
    ''' </summary>
    Private Sub uploadtocreatorform(ByVal ht As Hashtable)
        Dim filepath As String = ""
        Dim errorfilepath As String = ""
        Try
            uploadProgressBar.Value = 0
            Dim totalFileCount As Integer = ht.Count
            ' With zero matching files this line throws; the catch below logs it and passes it on,
            ' so the caller shows it as an error.
            Dim progressNumber As Decimal = 100 / totalFileCount
            Dim percentagecount As Integer = 0
            Dim hashenum As IDictionaryEnumerator
            hashenum = ht.GetEnumerator()
            Dim sKey As String
            Dim querystr As String = ""
            ' Only the file name is URL-encoded later; the application, form and field names go
            ' into the query as they are.
            Dim finalUploadURL As String = utils.creatorUrl + "/api/xml/fileupload/" & _
            "scope=creatorapi&authtoken=" + authtoken + "&applinkname=" & applicationname & "&formname=" & frmname & _
            "&fieldname=" & updatefieldname + "&zc_ownername=" + utils.zcOwnerName
            Dim wC As New System.Net.WebClient
            While (hashenum.MoveNext())
                urlCount = urlCount + 1
                sKey = hashenum.Key.ToString()
                filepath = ht(sKey)
                Dim filename As String = filepath.Substring(filepath.LastIndexOf("\") + 1)
                ' Drops the record prefix, e.g. "12_my%20file.pdf" becomes "my%20file.pdf", which
                ' trimFilename decodes to "my file.pdf".
                filename = filename.Substring(filename.IndexOf("_") + 1)
                'If the filename has space . It converts to %20 in creator insted of space . So using URLDecode
                filename = trimFilename(filename)
                'This will the file name limit to 50 characters 
                If (filename.Length > 50) Then
                    ' Keeps the first 45 characters plus the extension, cut to 50 in all, e.g. a
                    ' 60-character "….pdf" name becomes 49 characters, and one with no "." 45.
                    Dim ext As String = Path.GetExtension(filename)
                    Dim charlimit As Int32 = 50 - 5
                    Dim newfilename As String = filename.Substring(0, charlimit)
                    filename = Mid(newfilename & ext, 1, 50)
                End If
                querystr = "&filename=" & HttpUtility.UrlEncode(filename) & "&recordId=" & sKey
                ' The invariant culture keeps "." as the separator, so no "." means urlCount is a
                ' multiple of 80, and that upload waits 180,000 ms (three minutes) first.
                Dim dividedValue As Double = urlCount / 80
                Dim valueString As String = dividedValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                If Not (valueString.Contains(".")) Then
                    System.Threading.Thread.Sleep(180000)
                End If
                Dim resp As Byte()
                ' A failed upload is logged and its file kept, and the loop goes on with the next
                ' file; the files kept are reported after the loop.
                Try
                    resp = wC.UploadFile(finalUploadURL + querystr, "POST", filepath)
                Catch ex As Exception
                    utils.WriteToErrorLog(ex.ToString & vbCrLf & filepath, ex.Message)
                    errorfilepath = errorfilepath & vbCrLf & filepath
                End Try

                ' With four files each share is 25, giving 25, 50 and 75; the fourth reaches 100
                ' and drops back to 75, so the bar stays below 100 until the caller sets it.
                percentagecount = percentagecount + progressNumber
                If percentagecount >= 100 Then
                    percentagecount = percentagecount - progressNumber
                End If
                uploadProgressBar.Value = percentagecount
            End While
            ' Run after every file has been tried, so one failure does not stop the rest.
            If errorfilepath <> "" Then
                Throw New Exception("Files not uploaded:" & errorfilepath)
            End If

        Catch ex As Exception
            ' Logs again with the last file path tried, then rethrows so uploadButton_Click hides
            ' the bar and shows the message.
            utils.WriteToErrorLog(ex.ToString & vbCrLf & filepath, ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Disposes Login only when it is hidden, then this form, and deletes the token this form used.
    ''' </summary>
    Private Sub ButtonforClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonforClose.Click
        If (Login.Visible = False) Then
            Login.Dispose()
        End If
        Me.Dispose()
        utils.deleteAuthtoken(authtoken)
    End Sub

    Private Sub uploadFormname_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uploadFormname.SelectedIndexChanged
        frmname = ""
        If Not uploadFormname.Text = "-Select-" Then
            ' Rebuilds the "index-text" key that getList used, so the picked item maps back to its
            ' component name.
            frmname = FormNameList(uploadFormname.SelectedIndex.ToString() & "-" & uploadFormname.Text)
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim fbd As New FolderBrowserDialog
        Dim result As DialogResult = fbd.ShowDialog()

        If (result = Windows.Forms.DialogResult.OK) Then
            ' Only the text box changes here; the folder is read when the upload button is
            ' pressed.
            uploadFilepath.Text = fbd.SelectedPath
        End If
    End Sub

    Private Sub FileUploader_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Deletes the token on any close, as the close button also does.
        utils.deleteAuthtoken(authtoken)
    End Sub
End Class
