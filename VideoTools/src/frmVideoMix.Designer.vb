<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVideoMix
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSourceVideo = New System.Windows.Forms.TextBox()
        Me.btnBrowseVideo = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSourceAudio = New System.Windows.Forms.TextBox()
        Me.btnBrowseAudio = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtOutputVideo = New System.Windows.Forms.TextBox()
        Me.btnBrowseOutput = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.listProfiles = New System.Windows.Forms.ListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnPreview = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Source video"
        '
        'txtSourceVideo
        '
        Me.txtSourceVideo.Location = New System.Drawing.Point(90, 6)
        Me.txtSourceVideo.Name = "txtSourceVideo"
        Me.txtSourceVideo.Size = New System.Drawing.Size(497, 20)
        Me.txtSourceVideo.TabIndex = 1
        '
        'btnBrowseVideo
        '
        Me.btnBrowseVideo.Location = New System.Drawing.Point(593, 5)
        Me.btnBrowseVideo.Name = "btnBrowseVideo"
        Me.btnBrowseVideo.Size = New System.Drawing.Size(30, 22)
        Me.btnBrowseVideo.TabIndex = 2
        Me.btnBrowseVideo.Text = "..."
        Me.btnBrowseVideo.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Source audio"
        '
        'txtSourceAudio
        '
        Me.txtSourceAudio.Location = New System.Drawing.Point(90, 34)
        Me.txtSourceAudio.Name = "txtSourceAudio"
        Me.txtSourceAudio.Size = New System.Drawing.Size(497, 20)
        Me.txtSourceAudio.TabIndex = 4
        '
        'btnBrowseAudio
        '
        Me.btnBrowseAudio.Location = New System.Drawing.Point(593, 33)
        Me.btnBrowseAudio.Name = "btnBrowseAudio"
        Me.btnBrowseAudio.Size = New System.Drawing.Size(30, 22)
        Me.btnBrowseAudio.TabIndex = 5
        Me.btnBrowseAudio.Text = "..."
        Me.btnBrowseAudio.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Output video"
        '
        'txtOutputVideo
        '
        Me.txtOutputVideo.Location = New System.Drawing.Point(90, 62)
        Me.txtOutputVideo.Name = "txtOutputVideo"
        Me.txtOutputVideo.Size = New System.Drawing.Size(497, 20)
        Me.txtOutputVideo.TabIndex = 7
        '
        'btnBrowseOutput
        '
        Me.btnBrowseOutput.Location = New System.Drawing.Point(593, 61)
        Me.btnBrowseOutput.Name = "btnBrowseOutput"
        Me.btnBrowseOutput.Size = New System.Drawing.Size(30, 22)
        Me.btnBrowseOutput.TabIndex = 8
        Me.btnBrowseOutput.Text = "..."
        Me.btnBrowseOutput.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(6, 100)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(140, 17)
        Me.RadioButton1.TabIndex = 9
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Windows Media profile"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(6, 123)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(110, 17)
        Me.RadioButton2.TabIndex = 10
        Me.RadioButton2.Text = "Video compressor"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(242, 100)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(36, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Profile"
        '
        'listProfiles
        '
        Me.listProfiles.Location = New System.Drawing.Point(245, 120)
        Me.listProfiles.Name = "listProfiles"
        Me.listProfiles.Size = New System.Drawing.Size(378, 199)
        Me.listProfiles.TabIndex = 12
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(245, 114)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(378, 205)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Compressor"
        Me.GroupBox1.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(6, 330)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(617, 20)
        Me.ProgressBar1.TabIndex = 14
        Me.ProgressBar1.Visible = False
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(397, 370)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(110, 27)
        Me.btnStart.TabIndex = 15
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnPreview
        '
        Me.btnPreview.Location = New System.Drawing.Point(513, 370)
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.Size = New System.Drawing.Size(110, 27)
        Me.btnPreview.TabIndex = 16
        Me.btnPreview.Text = "Preview"
        Me.btnPreview.UseVisualStyleBackColor = True
        '
        'frmVideoMix
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(630, 406)
        Me.Controls.Add(Me.btnPreview)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.listProfiles)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.btnBrowseOutput)
        Me.Controls.Add(Me.txtOutputVideo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnBrowseAudio)
        Me.Controls.Add(Me.txtSourceAudio)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnBrowseVideo)
        Me.Controls.Add(Me.txtSourceVideo)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmVideoMix"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VideoMix"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSourceVideo As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseVideo As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSourceAudio As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseAudio As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtOutputVideo As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseOutput As System.Windows.Forms.Button
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents listProfiles As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnPreview As System.Windows.Forms.Button
End Class
