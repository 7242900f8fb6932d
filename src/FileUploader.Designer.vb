<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileUploader
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileUploader))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.uploadFormname = New System.Windows.Forms.ComboBox
        Me.uploadappname = New System.Windows.Forms.ComboBox
        Me.uploadProgressBar = New System.Windows.Forms.ProgressBar
        Me.ButtonforClose = New System.Windows.Forms.Button
        Me.uploadButton = New System.Windows.Forms.Button
        Me.uploadFilepath = New System.Windows.Forms.TextBox
        Me.uploadFieldname = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.fieldLabel = New System.Windows.Forms.Label
        Me.formnameLabel = New System.Windows.Forms.Label
        Me.appnameLabel = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.uploadFormname)
        Me.GroupBox1.Controls.Add(Me.uploadappname)
        Me.GroupBox1.Controls.Add(Me.uploadProgressBar)
        Me.GroupBox1.Controls.Add(Me.ButtonforClose)
        Me.GroupBox1.Controls.Add(Me.uploadButton)
        Me.GroupBox1.Controls.Add(Me.uploadFilepath)
        Me.GroupBox1.Controls.Add(Me.uploadFieldname)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.fieldLabel)
        Me.GroupBox1.Controls.Add(Me.formnameLabel)
        Me.GroupBox1.Controls.Add(Me.appnameLabel)
        Me.GroupBox1.Location = New System.Drawing.Point(34, 31)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(385, 245)
        Me.GroupBox1.TabIndex = 35
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Specify the details of your application"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(290, 146)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "Browse"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'uploadFormname
        '
        Me.uploadFormname.FormattingEnabled = True
        Me.uploadFormname.Location = New System.Drawing.Point(164, 71)
        Me.uploadFormname.Name = "uploadFormname"
        Me.uploadFormname.Size = New System.Drawing.Size(184, 21)
        Me.uploadFormname.TabIndex = 10
        '
        'uploadappname
        '
        Me.uploadappname.FormattingEnabled = True
        Me.uploadappname.Location = New System.Drawing.Point(164, 36)
        Me.uploadappname.Name = "uploadappname"
        Me.uploadappname.Size = New System.Drawing.Size(184, 21)
        Me.uploadappname.TabIndex = 2
        '
        'uploadProgressBar
        '
        Me.uploadProgressBar.Location = New System.Drawing.Point(135, 182)
        Me.uploadProgressBar.Name = "uploadProgressBar"
        Me.uploadProgressBar.Size = New System.Drawing.Size(117, 16)
        Me.uploadProgressBar.TabIndex = 1
        Me.uploadProgressBar.Visible = False
        '
        'ButtonforClose
        '
        Me.ButtonforClose.Location = New System.Drawing.Point(190, 204)
        Me.ButtonforClose.Name = "ButtonforClose"
        Me.ButtonforClose.Size = New System.Drawing.Size(75, 23)
        Me.ButtonforClose.TabIndex = 9
        Me.ButtonforClose.Text = "Cancel"
        Me.ButtonforClose.UseVisualStyleBackColor = True
        '
        'uploadButton
        '
        Me.uploadButton.Location = New System.Drawing.Point(109, 204)
        Me.uploadButton.Name = "uploadButton"
        Me.uploadButton.Size = New System.Drawing.Size(75, 23)
        Me.uploadButton.TabIndex = 8
        Me.uploadButton.Text = "Upload"
        Me.uploadButton.UseVisualStyleBackColor = True
        '
        'uploadFilepath
        '
        Me.uploadFilepath.Location = New System.Drawing.Point(164, 146)
        Me.uploadFilepath.Name = "uploadFilepath"
        Me.uploadFilepath.Size = New System.Drawing.Size(120, 20)
        Me.uploadFilepath.TabIndex = 7
        '
        'uploadFieldname
        '
        Me.uploadFieldname.Location = New System.Drawing.Point(164, 108)
        Me.uploadFieldname.Name = "uploadFieldname"
        Me.uploadFieldname.Size = New System.Drawing.Size(184, 20)
        Me.uploadFieldname.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(47, 149)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Local Folder Path   :   "
        '
        'fieldLabel
        '
        Me.fieldLabel.AutoSize = True
        Me.fieldLabel.Location = New System.Drawing.Point(40, 111)
        Me.fieldLabel.Name = "fieldLabel"
        Me.fieldLabel.Size = New System.Drawing.Size(118, 13)
        Me.fieldLabel.TabIndex = 2
        Me.fieldLabel.Text = "Field Deluge Name   :   "
        '
        'formnameLabel
        '
        Me.formnameLabel.AutoSize = True
        Me.formnameLabel.Location = New System.Drawing.Point(70, 74)
        Me.formnameLabel.Name = "formnameLabel"
        Me.formnameLabel.Size = New System.Drawing.Size(82, 13)
        Me.formnameLabel.TabIndex = 1
        Me.formnameLabel.Text = "Form Name   :   "
        '
        'appnameLabel
        '
        Me.appnameLabel.AutoSize = True
        Me.appnameLabel.Location = New System.Drawing.Point(40, 39)
        Me.appnameLabel.Name = "appnameLabel"
        Me.appnameLabel.Size = New System.Drawing.Size(111, 13)
        Me.appnameLabel.TabIndex = 0
        Me.appnameLabel.Text = "Application Name   :   "
        '
        'FileUploader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(463, 316)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FileUploader"
        Me.Text = "File Uploader"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents uploadFormname As System.Windows.Forms.ComboBox
    Friend WithEvents uploadappname As System.Windows.Forms.ComboBox
    Friend WithEvents uploadProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents ButtonforClose As System.Windows.Forms.Button
    Friend WithEvents uploadButton As System.Windows.Forms.Button
    Friend WithEvents uploadFilepath As System.Windows.Forms.TextBox
    Friend WithEvents uploadFieldname As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents fieldLabel As System.Windows.Forms.Label
    Friend WithEvents formnameLabel As System.Windows.Forms.Label
    Friend WithEvents appnameLabel As System.Windows.Forms.Label
End Class
