''' <summary>
''' Signs the user in by trimming the typed credentials, asking Util for a token, and storing it in
''' the public authtoken field. The kind of token depends on util.service: a Calravio ticket when it
''' is "calravio", otherwise an auth token. A non-empty token hides this form and shows the Calravio
''' form, the uploader or the downloader. Empty fields or an empty token clear both boxes and show
''' an error, and exceptions are shown and logged through util. On load, the form's labels are
''' relabelled only for the Calravio service.
''' </summary>
Public Class Login
    Dim util As New Util
    Public authtoken As String
    Private Sub signin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles signin.Click
        Try

            ' The check runs on the untrimmed text, so whitespace-only input passes and is then
            ' sent as empty strings after Trim.
            If username.Text <> "" And password.Text <> "" Then
                loginprogress.Visible = True
                loginprogress.Value = 20
                Dim Usrname As String = username.Text.Trim()
                Dim Pswrd As String = password.Text.Trim()
                loginprogress.Value = 30
                If util.service = "calravio" Then
                    authtoken = util.generateCalravioTicket(Usrname, Pswrd)

                Else
                    authtoken = util.generateAuthToken(Usrname, Pswrd)
                End If
                loginprogress.Value = 50

                ' An empty result means rejected credentials; in VB a Nothing string also compares
                ' equal to "".
                If Not authtoken = "" Then
                    loginprogress.Value = 100
                    loginprogress.Visible = False
                    ' The form is hidden rather than closed, so authtoken stays readable after
                    ' sign-in.
                    Me.Visible = False

                    ' The Calravio check comes first, and any toolAction other than "upload" opens
                    ' the downloader.
                    If util.service = "calravio" Then
                        My.Forms.CalravioForm.Visible = True
                    ElseIf util.toolAction = "upload" Then
                        My.Forms.FileUploader.Visible = True

                    Else
                        My.Forms.FileDownloader.Visible = True
                    End If

                Else
                    loginprogress.Visible = False
                    loginprogress.Value = 0
                    MessageBox.Show("Username or Password is incorrect", "Invalid Username and Password", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    username.Text = ""
                    password.Text = ""
                End If

            Else
                MessageBox.Show("Username or Password is incorrect", "Invalid Username and Password", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                username.Text = ""
                password.Text = ""
            End If

        Catch ex As Exception
            loginprogress.Visible = False
            loginprogress.Value = 0
            MessageBox.Show(ex.Message(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            ' The user sees only the message, while the log also gets the full exception text.
            util.WriteToErrorLog(ex.Message(), ex.ToString())
        End Try

    End Sub

    Private Sub cancelforButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelforButton.Click
        Me.Dispose()
    End Sub

    Private Sub Login_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If util.service = "calravio" Then
            Me.Text = "Your Calravio Login Please"
            Me.LoginToolTip.SetToolTip(Me.username, "Enter the CALRAVIO Creator User Name")
            Me.GroupBox1.Text = "Calravio Credentials"
        End If
    End Sub
End Class
