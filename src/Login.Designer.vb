<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Login
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Login))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.loginprogress = New System.Windows.Forms.ProgressBar
        Me.password = New System.Windows.Forms.TextBox
        Me.username = New System.Windows.Forms.TextBox
        Me.passwordLabel = New System.Windows.Forms.Label
        Me.userNameLabel = New System.Windows.Forms.Label
        Me.signin = New System.Windows.Forms.Button
        Me.cancelforButton = New System.Windows.Forms.Button
        Me.LoginToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.loginprogress)
        Me.GroupBox1.Controls.Add(Me.password)
        Me.GroupBox1.Controls.Add(Me.username)
        Me.GroupBox1.Controls.Add(Me.passwordLabel)
        Me.GroupBox1.Controls.Add(Me.userNameLabel)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 22)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(268, 114)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Zoho Credentials"
        '
        'loginprogress
        '
        Me.loginprogress.Location = New System.Drawing.Point(86, 92)
        Me.loginprogress.Name = "loginprogress"
        Me.loginprogress.Size = New System.Drawing.Size(99, 16)
        Me.loginprogress.TabIndex = 4
        Me.loginprogress.Visible = False
        '
        'password
        '
        Me.password.Location = New System.Drawing.Point(114, 65)
        Me.password.Name = "password"
        Me.password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.password.Size = New System.Drawing.Size(120, 20)
        Me.password.TabIndex = 3
        Me.LoginToolTip.SetToolTip(Me.password, "Enter the Password")
        '
        'username
        '
        Me.username.Location = New System.Drawing.Point(114, 33)
        Me.username.Name = "username"
        Me.username.Size = New System.Drawing.Size(120, 20)
        Me.username.TabIndex = 2
        Me.LoginToolTip.SetToolTip(Me.username, "Enter the Zoho Creator User Name ")
        '
        'passwordLabel
        '
        Me.passwordLabel.AutoSize = True
        Me.passwordLabel.Location = New System.Drawing.Point(32, 68)
        Me.passwordLabel.Name = "passwordLabel"
        Me.passwordLabel.Size = New System.Drawing.Size(65, 13)
        Me.passwordLabel.TabIndex = 1
        Me.passwordLabel.Text = "Password   :"
        '
        'userNameLabel
        '
        Me.userNameLabel.AutoSize = True
        Me.userNameLabel.Location = New System.Drawing.Point(32, 36)
        Me.userNameLabel.Name = "userNameLabel"
        Me.userNameLabel.Size = New System.Drawing.Size(76, 13)
        Me.userNameLabel.TabIndex = 0
        Me.userNameLabel.Text = "Username   :   "
        '
        'signin
        '
        Me.signin.Location = New System.Drawing.Point(56, 151)
        Me.signin.Name = "signin"
        Me.signin.Size = New System.Drawing.Size(89, 23)
        Me.signin.TabIndex = 10
        Me.signin.Text = "Sign In"
        Me.signin.UseVisualStyleBackColor = True
        '
        'cancelforButton
        '
        Me.cancelforButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelforButton.Location = New System.Drawing.Point(160, 151)
        Me.cancelforButton.Name = "cancelforButton"
        Me.cancelforButton.Size = New System.Drawing.Size(75, 23)
        Me.cancelforButton.TabIndex = 11
        Me.cancelforButton.Text = "Cancel"
        Me.cancelforButton.UseVisualStyleBackColor = True
        '
        'Login
        '
        Me.AcceptButton = Me.signin
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 192)
        Me.Controls.Add(Me.cancelforButton)
        Me.Controls.Add(Me.signin)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Login"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Your Zoho Login Please"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents loginprogress As System.Windows.Forms.ProgressBar
    Friend WithEvents password As System.Windows.Forms.TextBox
    Friend WithEvents username As System.Windows.Forms.TextBox
    Friend WithEvents passwordLabel As System.Windows.Forms.Label
    Friend WithEvents userNameLabel As System.Windows.Forms.Label
    Friend WithEvents signin As System.Windows.Forms.Button
    Friend WithEvents cancelforButton As System.Windows.Forms.Button
    Friend WithEvents LoginToolTip As System.Windows.Forms.ToolTip
End Class
