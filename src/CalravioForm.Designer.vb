<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalravioForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CalravioForm))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.viewname = New System.Windows.Forms.TextBox()
        Me.appname = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ButtonforClose = New System.Windows.Forms.Button()
        Me.DownloadButton = New System.Windows.Forms.Button()
        Me.folderpath = New System.Windows.Forms.TextBox()
        Me.fieldname = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.fieldLabel = New System.Windows.Forms.Label()
        Me.viewnameLabel = New System.Windows.Forms.Label()
        Me.appnameLabel = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.viewname)
        Me.GroupBox1.Controls.Add(Me.appname)
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.ProgressBar1)
        Me.GroupBox1.Controls.Add(Me.ButtonforClose)
        Me.GroupBox1.Controls.Add(Me.DownloadButton)
        Me.GroupBox1.Controls.Add(Me.folderpath)
        Me.GroupBox1.Controls.Add(Me.fieldname)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.fieldLabel)
        Me.GroupBox1.Controls.Add(Me.viewnameLabel)
        Me.GroupBox1.Controls.Add(Me.appnameLabel)
        Me.GroupBox1.Location = New System.Drawing.Point(35, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(385, 237)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Specify the details of your application"
        '
        'viewname
        '
        Me.viewname.Location = New System.Drawing.Point(164, 74)
        Me.viewname.Name = "viewname"
        Me.viewname.Size = New System.Drawing.Size(184, 20)
        Me.viewname.TabIndex = 13
        '
        'appname
        '
        Me.appname.Location = New System.Drawing.Point(164, 39)
        Me.appname.Name = "appname"
        Me.appname.Size = New System.Drawing.Size(184, 20)
        Me.appname.TabIndex = 12
        '
        'PictureBox1
        '
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox1.Image = My.Resources.Resources.help1
        Me.PictureBox1.Location = New System.Drawing.Point(354, 112)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(15, 16)
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(136, 173)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(117, 16)
        Me.ProgressBar1.TabIndex = 1
        Me.ProgressBar1.Visible = False
        '
        'ButtonforClose
        '
        Me.ButtonforClose.Location = New System.Drawing.Point(204, 195)
        Me.ButtonforClose.Name = "ButtonforClose"
        Me.ButtonforClose.Size = New System.Drawing.Size(75, 23)
        Me.ButtonforClose.TabIndex = 9
        Me.ButtonforClose.Text = "Cancel"
        Me.ButtonforClose.UseVisualStyleBackColor = True
        '
        'DownloadButton
        '
        Me.DownloadButton.Location = New System.Drawing.Point(113, 195)
        Me.DownloadButton.Name = "DownloadButton"
        Me.DownloadButton.Size = New System.Drawing.Size(75, 23)
        Me.DownloadButton.TabIndex = 8
        Me.DownloadButton.Text = "Download"
        Me.DownloadButton.UseVisualStyleBackColor = True
        '
        'folderpath
        '
        Me.folderpath.Location = New System.Drawing.Point(164, 146)
        Me.folderpath.Name = "folderpath"
        Me.folderpath.Size = New System.Drawing.Size(184, 20)
        Me.folderpath.TabIndex = 7
        Me.folderpath.Text = "c:\CalravioCreator"
        '
        'fieldname
        '
        Me.fieldname.Location = New System.Drawing.Point(164, 108)
        Me.fieldname.Name = "fieldname"
        Me.fieldname.Size = New System.Drawing.Size(184, 20)
        Me.fieldname.TabIndex = 6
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
        'viewnameLabel
        '
        Me.viewnameLabel.AutoSize = True
        Me.viewnameLabel.Location = New System.Drawing.Point(53, 74)
        Me.viewnameLabel.Name = "viewnameLabel"
        Me.viewnameLabel.Size = New System.Drawing.Size(105, 13)
        Me.viewnameLabel.TabIndex = 1
        Me.viewnameLabel.Text = "View Link Name   :   "
        '
        'appnameLabel
        '
        Me.appnameLabel.AutoSize = True
        Me.appnameLabel.Location = New System.Drawing.Point(24, 42)
        Me.appnameLabel.Name = "appnameLabel"
        Me.appnameLabel.Size = New System.Drawing.Size(134, 13)
        Me.appnameLabel.TabIndex = 0
        Me.appnameLabel.Text = "Application Link Name   :   "
        '
        'CalravioForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(473, 304)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "CalravioForm"
        Me.Text = "Download files from your  Calravio Creator application"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ButtonforClose As System.Windows.Forms.Button
    Friend WithEvents DownloadButton As System.Windows.Forms.Button
    Friend WithEvents folderpath As System.Windows.Forms.TextBox
    Friend WithEvents fieldname As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents fieldLabel As System.Windows.Forms.Label
    Friend WithEvents viewnameLabel As System.Windows.Forms.Label
    Friend WithEvents appnameLabel As System.Windows.Forms.Label
    Friend WithEvents appname As System.Windows.Forms.TextBox
    Friend WithEvents viewname As System.Windows.Forms.TextBox

End Class
