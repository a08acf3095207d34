<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEAMExport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEAMExport))
        Me.btnExpAudio = New System.Windows.Forms.Button
        Me.btnExpVideoStill = New System.Windows.Forms.Button
        Me.btnExpVideoMix = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.ExportDialog = New System.Windows.Forms.SaveFileDialog
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label6 = New System.Windows.Forms.Label
        Me.picPreview = New System.Windows.Forms.PictureBox
        Me.btnCreateStillVideo = New System.Windows.Forms.Button
        Me.btnBrowseImage = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.ImageDialog = New System.Windows.Forms.OpenFileDialog
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnExpAudio
        '
        Me.btnExpAudio.Location = New System.Drawing.Point(6, 5)
        Me.btnExpAudio.Name = "btnExpAudio"
        Me.btnExpAudio.Size = New System.Drawing.Size(196, 32)
        Me.btnExpAudio.TabIndex = 0
        Me.btnExpAudio.Text = "Export to Audio file"
        Me.btnExpAudio.UseVisualStyleBackColor = True
        '
        'btnExpVideoStill
        '
        Me.btnExpVideoStill.Location = New System.Drawing.Point(6, 114)
        Me.btnExpVideoStill.Name = "btnExpVideoStill"
        Me.btnExpVideoStill.Size = New System.Drawing.Size(196, 32)
        Me.btnExpVideoStill.TabIndex = 1
        Me.btnExpVideoStill.Text = "Export to Video file (from image)"
        Me.btnExpVideoStill.UseVisualStyleBackColor = True
        '
        'btnExpVideoMix
        '
        Me.btnExpVideoMix.Location = New System.Drawing.Point(6, 226)
        Me.btnExpVideoMix.Name = "btnExpVideoMix"
        Me.btnExpVideoMix.Size = New System.Drawing.Size(196, 32)
        Me.btnExpVideoMix.TabIndex = 2
        Me.btnExpVideoMix.Text = "Export to Video file (project's video)"
        Me.btnExpVideoMix.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(69, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(279, 31)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Export to an audio file such as Windows media Audio, Wave file."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(80, 154)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(268, 31)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Export to a video file, that will display a single image the entire video"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(82, 272)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(266, 31)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Export to a video file, that will use the same video in the project, but with the" & _
            " updated audio."
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(80, 185)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(268, 31)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "This is a simple way to create a video for an audio only project."
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = Global.Main.My.Resources.Resources.video_file_icon
        Me.PictureBox2.Location = New System.Drawing.Point(6, 154)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(68, 62)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 3
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.Main.My.Resources.Resources.music_file_icon
        Me.PictureBox1.Location = New System.Drawing.Point(6, 40)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(57, 68)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = Global.Main.My.Resources.Resources.video_file_icon
        Me.PictureBox3.Location = New System.Drawing.Point(8, 264)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(68, 66)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 3
        Me.PictureBox3.TabStop = False
        '
        'ExportDialog
        '
        Me.ExportDialog.DefaultExt = "*.wav"
        Me.ExportDialog.Filter = "WAVE file|*.wav|Windows media audio file|*.wma"
        Me.ExportDialog.Title = "Export to..."
        '
        'Panel1
        '
        Me.Panel1.AllowDrop = True
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.picPreview)
        Me.Panel1.Controls.Add(Me.btnCreateStillVideo)
        Me.Panel1.Controls.Add(Me.btnBrowseImage)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Location = New System.Drawing.Point(357, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(341, 334)
        Me.Panel1.TabIndex = 4
        Me.Panel1.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 15)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(217, 19)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Export to video (Still Image)"
        '
        'picPreview
        '
        Me.picPreview.Location = New System.Drawing.Point(37, 87)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Size = New System.Drawing.Size(263, 209)
        Me.picPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picPreview.TabIndex = 3
        Me.picPreview.TabStop = False
        '
        'btnCreateStillVideo
        '
        Me.btnCreateStillVideo.Enabled = False
        Me.btnCreateStillVideo.Location = New System.Drawing.Point(243, 302)
        Me.btnCreateStillVideo.Name = "btnCreateStillVideo"
        Me.btnCreateStillVideo.Size = New System.Drawing.Size(95, 29)
        Me.btnCreateStillVideo.TabIndex = 2
        Me.btnCreateStillVideo.Text = "Create video"
        Me.btnCreateStillVideo.UseVisualStyleBackColor = True
        '
        'btnBrowseImage
        '
        Me.btnBrowseImage.Location = New System.Drawing.Point(256, 51)
        Me.btnBrowseImage.Name = "btnBrowseImage"
        Me.btnBrowseImage.Size = New System.Drawing.Size(82, 28)
        Me.btnBrowseImage.TabIndex = 1
        Me.btnBrowseImage.Text = "Browse...."
        Me.btnBrowseImage.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(7, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(211, 32)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Drag and drop an image here, or use the browse button to search for one"
        '
        'ImageDialog
        '
        Me.ImageDialog.Filter = "Image files|*.bmp;*.gif;*.jpg;*.jpeg;*.png|All files|*.*"
        Me.ImageDialog.Title = "Open image"
        '
        'frmEAMExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(352, 342)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnExpVideoMix)
        Me.Controls.Add(Me.btnExpVideoStill)
        Me.Controls.Add(Me.btnExpAudio)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEAMExport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export project"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnExpAudio As System.Windows.Forms.Button
    Friend WithEvents btnExpVideoStill As System.Windows.Forms.Button
    Friend WithEvents btnExpVideoMix As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents ExportDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents picPreview As System.Windows.Forms.PictureBox
    Friend WithEvents btnCreateStillVideo As System.Windows.Forms.Button
    Friend WithEvents btnBrowseImage As System.Windows.Forms.Button
    Friend WithEvents ImageDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
