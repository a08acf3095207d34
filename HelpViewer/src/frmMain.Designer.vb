<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.lblTextTitle = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.btnPlayVideo = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.hlbl1 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel1 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel33 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel34 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel32 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel2 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel30 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel31 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel28 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel21 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel15 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel19 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel27 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel3 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel26 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel4 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel20 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel36 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel35 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel24 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel25 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel29 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel12 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel14 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel5 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel18 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel7 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel6 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel17 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel23 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel8 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel16 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel9 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel13 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel22 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel11 = New HelpViewer.ctrlHelpLabel()
        Me.CtrlHelpLabel10 = New HelpViewer.ctrlHelpLabel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ForeColor = System.Drawing.Color.Gray
        Me.Label2.Location = New System.Drawing.Point(3, 849)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(201, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Play icon by http://www.icon-author.example/"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ForeColor = System.Drawing.Color.Gray
        Me.Label1.Location = New System.Drawing.Point(3, 823)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(179, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Copyright © 2014 Sam Example"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.hlbl1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel1)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel33)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel34)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel32)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel2)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel30)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel31)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel28)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel21)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel15)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel19)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel27)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel3)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel26)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel4)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel20)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel36)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel35)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel24)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel25)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel29)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel12)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel14)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel5)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel18)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel7)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel6)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel17)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel23)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel8)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel16)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel9)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel13)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel22)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel11)
        Me.Panel1.Controls.Add(Me.CtrlHelpLabel10)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(192, 866)
        Me.Panel1.TabIndex = 4
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.VScrollBar1.Location = New System.Drawing.Point(192, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(16, 478)
        Me.VScrollBar1.TabIndex = 2
        '
        'lblTextTitle
        '
        Me.lblTextTitle.AutoSize = True
        Me.lblTextTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTextTitle.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTextTitle.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblTextTitle.Location = New System.Drawing.Point(220, 91)
        Me.lblTextTitle.Name = "lblTextTitle"
        Me.lblTextTitle.Size = New System.Drawing.Size(65, 29)
        Me.lblTextTitle.TabIndex = 3
        Me.lblTextTitle.Text = "Help"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TextBox1.BackColor = System.Drawing.Color.AliceBlue
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.ForeColor = System.Drawing.Color.DimGray
        Me.TextBox1.Location = New System.Drawing.Point(219, 135)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(507, 335)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.Text = "Check text color"
        Me.TextBox1.Visible = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(216, 135)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScriptErrorsSuppressed = True
        Me.WebBrowser1.Size = New System.Drawing.Size(510, 335)
        Me.WebBrowser1.TabIndex = 1
        Me.WebBrowser1.Visible = False
        '
        'btnPlayVideo
        '
        Me.btnPlayVideo.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPlayVideo.Image = My.Resources.Resources.play1
        Me.btnPlayVideo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPlayVideo.Location = New System.Drawing.Point(219, 3)
        Me.btnPlayVideo.Name = "btnPlayVideo"
        Me.btnPlayVideo.Size = New System.Drawing.Size(166, 67)
        Me.btnPlayVideo.TabIndex = 0
        Me.btnPlayVideo.Text = "Open video"
        Me.btnPlayVideo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPlayVideo.UseVisualStyleBackColor = True
        Me.btnPlayVideo.Visible = False
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(612, 3)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(114, 17)
        Me.CheckBox1.TabIndex = 5
        Me.CheckBox1.Text = "View offline videos"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(651, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "(Lower quality)"
        '
        'hlbl1
        '
        Me.hlbl1.AutoSize = True
        Me.hlbl1.BackColor = System.Drawing.Color.Transparent
        Me.hlbl1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.hlbl1.ForeColor = System.Drawing.Color.Sienna
        Me.hlbl1.HTMLFile = Nothing
        Me.hlbl1.Location = New System.Drawing.Point(3, 10)
        Me.hlbl1.Name = "hlbl1"
        Me.hlbl1.Size = New System.Drawing.Size(78, 17)
        Me.hlbl1.TabIndex = 0
        Me.hlbl1.Text = "Introduction"
        Me.hlbl1.VideoFile = "Introduction.avi"
        Me.hlbl1.YouTubeVideoURL = "https://www.youtube.com/watch?v=Pey4YZ3j2zc"
        '
        'CtrlHelpLabel1
        '
        Me.CtrlHelpLabel1.AutoSize = True
        Me.CtrlHelpLabel1.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel1.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel1.HTMLFile = "configuration.html"
        Me.CtrlHelpLabel1.Location = New System.Drawing.Point(3, 31)
        Me.CtrlHelpLabel1.Name = "CtrlHelpLabel1"
        Me.CtrlHelpLabel1.Size = New System.Drawing.Size(87, 17)
        Me.CtrlHelpLabel1.TabIndex = 0
        Me.CtrlHelpLabel1.Text = "Configuration"
        Me.CtrlHelpLabel1.VideoFile = Nothing
        Me.CtrlHelpLabel1.YouTubeVideoURL = Nothing
        '
        'CtrlHelpLabel33
        '
        Me.CtrlHelpLabel33.AutoSize = True
        Me.CtrlHelpLabel33.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel33.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel33.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel33.HTMLFile = "convert to music file.html"
        Me.CtrlHelpLabel33.Location = New System.Drawing.Point(3, 784)
        Me.CtrlHelpLabel33.Name = "CtrlHelpLabel33"
        Me.CtrlHelpLabel33.Size = New System.Drawing.Size(172, 17)
        Me.CtrlHelpLabel33.TabIndex = 0
        Me.CtrlHelpLabel33.Text = "Convert project to music file"
        Me.CtrlHelpLabel33.VideoFile = Nothing
        Me.CtrlHelpLabel33.YouTubeVideoURL = Nothing
        '
        'CtrlHelpLabel34
        '
        Me.CtrlHelpLabel34.AutoSize = True
        Me.CtrlHelpLabel34.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel34.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel34.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel34.HTMLFile = "support.html"
        Me.CtrlHelpLabel34.Location = New System.Drawing.Point(3, 765)
        Me.CtrlHelpLabel34.Name = "CtrlHelpLabel34"
        Me.CtrlHelpLabel34.Size = New System.Drawing.Size(55, 17)
        Me.CtrlHelpLabel34.TabIndex = 0
        Me.CtrlHelpLabel34.Text = "Support"
        Me.CtrlHelpLabel34.VideoFile = Nothing
        Me.CtrlHelpLabel34.YouTubeVideoURL = Nothing
        '
        'CtrlHelpLabel32
        '
        Me.CtrlHelpLabel32.AutoSize = True
        Me.CtrlHelpLabel32.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel32.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel32.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel32.HTMLFile = Nothing
        Me.CtrlHelpLabel32.Location = New System.Drawing.Point(19, 741)
        Me.CtrlHelpLabel32.Name = "CtrlHelpLabel32"
        Me.CtrlHelpLabel32.Size = New System.Drawing.Size(119, 17)
        Me.CtrlHelpLabel32.TabIndex = 0
        Me.CtrlHelpLabel32.Text = "7- Track edit mode"
        Me.CtrlHelpLabel32.VideoFile = "Editor 7 - Track Edit mode.avi"
        Me.CtrlHelpLabel32.YouTubeVideoURL = "https://www.youtube.com/watch?v=76vID5gMXhc"
        '
        'CtrlHelpLabel2
        '
        Me.CtrlHelpLabel2.AutoSize = True
        Me.CtrlHelpLabel2.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel2.ForeColor = System.Drawing.Color.OrangeRed
        Me.CtrlHelpLabel2.HTMLFile = Nothing
        Me.CtrlHelpLabel2.Location = New System.Drawing.Point(3, 60)
        Me.CtrlHelpLabel2.Name = "CtrlHelpLabel2"
        Me.CtrlHelpLabel2.Size = New System.Drawing.Size(67, 17)
        Me.CtrlHelpLabel2.TabIndex = 0
        Me.CtrlHelpLabel2.Text = "QuickStart"
        Me.CtrlHelpLabel2.VideoFile = Nothing
        Me.CtrlHelpLabel2.YouTubeVideoURL = Nothing
        '
        'CtrlHelpLabel30
        '
        Me.CtrlHelpLabel30.AutoSize = True
        Me.CtrlHelpLabel30.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel30.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel30.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel30.HTMLFile = Nothing
        Me.CtrlHelpLabel30.Location = New System.Drawing.Point(19, 723)
        Me.CtrlHelpLabel30.Name = "CtrlHelpLabel30"
        Me.CtrlHelpLabel30.Size = New System.Drawing.Size(91, 17)
        Me.CtrlHelpLabel30.TabIndex = 0
        Me.CtrlHelpLabel30.Text = "6- Automation"
        Me.CtrlHelpLabel30.VideoFile = "Editor 6 - Automation.avi"
        Me.CtrlHelpLabel30.YouTubeVideoURL = "https://www.youtube.com/watch?v=6_vDA0BODGg"
        '
        'CtrlHelpLabel31
        '
        Me.CtrlHelpLabel31.AutoSize = True
        Me.CtrlHelpLabel31.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel31.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel31.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel31.HTMLFile = Nothing
        Me.CtrlHelpLabel31.Location = New System.Drawing.Point(19, 687)
        Me.CtrlHelpLabel31.Name = "CtrlHelpLabel31"
        Me.CtrlHelpLabel31.Size = New System.Drawing.Size(103, 17)
        Me.CtrlHelpLabel31.TabIndex = 0
        Me.CtrlHelpLabel31.Text = "4- Default mode"
        Me.CtrlHelpLabel31.VideoFile = "Editor 4 - Default mode.avi"
        Me.CtrlHelpLabel31.YouTubeVideoURL = "https://www.youtube.com/watch?v=HG81mPJg1lc"
        '
        'CtrlHelpLabel28
        '
        Me.CtrlHelpLabel28.AutoSize = True
        Me.CtrlHelpLabel28.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel28.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel28.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel28.HTMLFile = Nothing
        Me.CtrlHelpLabel28.Location = New System.Drawing.Point(19, 705)
        Me.CtrlHelpLabel28.Name = "CtrlHelpLabel28"
        Me.CtrlHelpLabel28.Size = New System.Drawing.Size(94, 17)
        Me.CtrlHelpLabel28.TabIndex = 0
        Me.CtrlHelpLabel28.Text = "5- Brush mode"
        Me.CtrlHelpLabel28.VideoFile = "Editor 5 - Brush mode.avi"
        Me.CtrlHelpLabel28.YouTubeVideoURL = "https://www.youtube.com/watch?v=PfB9swdpOTI"
        '
        'CtrlHelpLabel21
        '
        Me.CtrlHelpLabel21.AutoSize = True
        Me.CtrlHelpLabel21.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel21.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel21.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel21.HTMLFile = Nothing
        Me.CtrlHelpLabel21.Location = New System.Drawing.Point(15, 562)
        Me.CtrlHelpLabel21.Name = "CtrlHelpLabel21"
        Me.CtrlHelpLabel21.Size = New System.Drawing.Size(62, 17)
        Me.CtrlHelpLabel21.TabIndex = 0
        Me.CtrlHelpLabel21.Text = "4- Effects"
        Me.CtrlHelpLabel21.VideoFile = "Mixing - 4 - Effects.avi"
        Me.CtrlHelpLabel21.YouTubeVideoURL = "https://www.youtube.com/watch?v=n7dz5g4Y-KY"
        '
        'CtrlHelpLabel15
        '
        Me.CtrlHelpLabel15.AutoSize = True
        Me.CtrlHelpLabel15.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel15.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel15.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel15.HTMLFile = Nothing
        Me.CtrlHelpLabel15.Location = New System.Drawing.Point(38, 351)
        Me.CtrlHelpLabel15.Name = "CtrlHelpLabel15"
        Me.CtrlHelpLabel15.Size = New System.Drawing.Size(88, 17)
        Me.CtrlHelpLabel15.TabIndex = 0
        Me.CtrlHelpLabel15.Text = "7- Noise gate"
        Me.CtrlHelpLabel15.VideoFile = "Recording - 7 - Noise Gate.avi"
        Me.CtrlHelpLabel15.YouTubeVideoURL = "https://www.youtube.com/watch?v=6uABiaD5kpg"
        '
        'CtrlHelpLabel19
        '
        Me.CtrlHelpLabel19.AutoSize = True
        Me.CtrlHelpLabel19.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel19.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel19.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel19.HTMLFile = Nothing
        Me.CtrlHelpLabel19.Location = New System.Drawing.Point(15, 579)
        Me.CtrlHelpLabel19.Name = "CtrlHelpLabel19"
        Me.CtrlHelpLabel19.Size = New System.Drawing.Size(101, 17)
        Me.CtrlHelpLabel19.TabIndex = 0
        Me.CtrlHelpLabel19.Text = "5- Main channel"
        Me.CtrlHelpLabel19.VideoFile = "Mixing - 5 - Main channel.avi"
        Me.CtrlHelpLabel19.YouTubeVideoURL = "https://www.youtube.com/watch?v=TjVz3pYq6Wo"
        '
        'CtrlHelpLabel27
        '
        Me.CtrlHelpLabel27.AutoSize = True
        Me.CtrlHelpLabel27.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel27.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel27.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel27.HTMLFile = Nothing
        Me.CtrlHelpLabel27.Location = New System.Drawing.Point(19, 653)
        Me.CtrlHelpLabel27.Name = "CtrlHelpLabel27"
        Me.CtrlHelpLabel27.Size = New System.Drawing.Size(107, 17)
        Me.CtrlHelpLabel27.TabIndex = 0
        Me.CtrlHelpLabel27.Text = "2- Clips selection"
        Me.CtrlHelpLabel27.VideoFile = "Editor 2 - Selecting clips.avi"
        Me.CtrlHelpLabel27.YouTubeVideoURL = "https://www.youtube.com/watch?v=XRiDX8iyFQA"
        '
        'CtrlHelpLabel3
        '
        Me.CtrlHelpLabel3.AutoSize = True
        Me.CtrlHelpLabel3.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel3.ForeColor = System.Drawing.Color.OrangeRed
        Me.CtrlHelpLabel3.HTMLFile = Nothing
        Me.CtrlHelpLabel3.Location = New System.Drawing.Point(28, 84)
        Me.CtrlHelpLabel3.Name = "CtrlHelpLabel3"
        Me.CtrlHelpLabel3.Size = New System.Drawing.Size(42, 17)
        Me.CtrlHelpLabel3.TabIndex = 0
        Me.CtrlHelpLabel3.Text = "Music"
        Me.CtrlHelpLabel3.VideoFile = Nothing
        Me.CtrlHelpLabel3.YouTubeVideoURL = Nothing
        '
        'CtrlHelpLabel26
        '
        Me.CtrlHelpLabel26.AutoSize = True
        Me.CtrlHelpLabel26.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel26.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel26.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel26.HTMLFile = Nothing
        Me.CtrlHelpLabel26.Location = New System.Drawing.Point(19, 636)
        Me.CtrlHelpLabel26.Name = "CtrlHelpLabel26"
        Me.CtrlHelpLabel26.Size = New System.Drawing.Size(51, 17)
        Me.CtrlHelpLabel26.TabIndex = 0
        Me.CtrlHelpLabel26.Text = "1- View"
        Me.CtrlHelpLabel26.VideoFile = "Editor 1 - View.avi"
        Me.CtrlHelpLabel26.YouTubeVideoURL = "https://www.youtube.com/watch?v=W5ZMG3v_-r8"
        '
        'CtrlHelpLabel4
        '
        Me.CtrlHelpLabel4.AutoSize = True
        Me.CtrlHelpLabel4.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel4.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel4.HTMLFile = Nothing
        Me.CtrlHelpLabel4.Location = New System.Drawing.Point(38, 110)
        Me.CtrlHelpLabel4.Name = "CtrlHelpLabel4"
        Me.CtrlHelpLabel4.Size = New System.Drawing.Size(106, 17)
        Me.CtrlHelpLabel4.TabIndex = 0
        Me.CtrlHelpLabel4.Text = "1- Add music file"
        Me.CtrlHelpLabel4.VideoFile = "Music - 1 - Add music file.avi"
        Me.CtrlHelpLabel4.YouTubeVideoURL = "https://www.youtube.com/watch?v=FpKZaYb8bsg"
        '
        'CtrlHelpLabel20
        '
        Me.CtrlHelpLabel20.AutoSize = True
        Me.CtrlHelpLabel20.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel20.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel20.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel20.HTMLFile = Nothing
        Me.CtrlHelpLabel20.Location = New System.Drawing.Point(15, 545)
        Me.CtrlHelpLabel20.Name = "CtrlHelpLabel20"
        Me.CtrlHelpLabel20.Size = New System.Drawing.Size(50, 17)
        Me.CtrlHelpLabel20.TabIndex = 0
        Me.CtrlHelpLabel20.Text = "3- Trim"
        Me.CtrlHelpLabel20.VideoFile = "Mixing - 3 - Trim.avi"
        Me.CtrlHelpLabel20.YouTubeVideoURL = "https://www.youtube.com/watch?v=bodFWTcFUTs"
        '
        'CtrlHelpLabel36
        '
        Me.CtrlHelpLabel36.AutoSize = True
        Me.CtrlHelpLabel36.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel36.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel36.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel36.HTMLFile = Nothing
        Me.CtrlHelpLabel36.Location = New System.Drawing.Point(28, 200)
        Me.CtrlHelpLabel36.Name = "CtrlHelpLabel36"
        Me.CtrlHelpLabel36.Size = New System.Drawing.Size(147, 17)
        Me.CtrlHelpLabel36.TabIndex = 0
        Me.CtrlHelpLabel36.Text = "Working with video files"
        Me.CtrlHelpLabel36.VideoFile = "Working with video files.avi"
        Me.CtrlHelpLabel36.YouTubeVideoURL = "https://www.youtube.com/watch?v=zbglQiNDZ6g&feature=youtu.be"
        '
        'CtrlHelpLabel35
        '
        Me.CtrlHelpLabel35.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel35.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel35.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel35.HTMLFile = Nothing
        Me.CtrlHelpLabel35.Location = New System.Drawing.Point(14, 375)
        Me.CtrlHelpLabel35.Name = "CtrlHelpLabel35"
        Me.CtrlHelpLabel35.Size = New System.Drawing.Size(164, 40)
        Me.CtrlHelpLabel35.TabIndex = 0
        Me.CtrlHelpLabel35.Text = "Export to audio and video files"
        Me.CtrlHelpLabel35.VideoFile = "Export to audio and video.avi"
        Me.CtrlHelpLabel35.YouTubeVideoURL = "http://youtu.be/vz3m0vmTvgg"
        '
        'CtrlHelpLabel24
        '
        Me.CtrlHelpLabel24.AutoSize = True
        Me.CtrlHelpLabel24.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel24.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel24.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel24.HTMLFile = Nothing
        Me.CtrlHelpLabel24.Location = New System.Drawing.Point(15, 472)
        Me.CtrlHelpLabel24.Name = "CtrlHelpLabel24"
        Me.CtrlHelpLabel24.Size = New System.Drawing.Size(147, 17)
        Me.CtrlHelpLabel24.TabIndex = 0
        Me.CtrlHelpLabel24.Text = "2- Adding new channels"
        Me.CtrlHelpLabel24.VideoFile = "Channels - 2 - Adding new channels.avi"
        Me.CtrlHelpLabel24.YouTubeVideoURL = "https://www.youtube.com/watch?v=0DAcvvco2KE"
        '
        'CtrlHelpLabel25
        '
        Me.CtrlHelpLabel25.AutoSize = True
        Me.CtrlHelpLabel25.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel25.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel25.ForeColor = System.Drawing.Color.OrangeRed
        Me.CtrlHelpLabel25.HTMLFile = Nothing
        Me.CtrlHelpLabel25.Location = New System.Drawing.Point(3, 611)
        Me.CtrlHelpLabel25.Name = "CtrlHelpLabel25"
        Me.CtrlHelpLabel25.Size = New System.Drawing.Size(43, 17)
        Me.CtrlHelpLabel25.TabIndex = 0
        Me.CtrlHelpLabel25.Text = "Editor"
        Me.CtrlHelpLabel25.VideoFile = Nothing
        Me.CtrlHelpLabel25.YouTubeVideoURL = Nothing
        '
        'CtrlHelpLabel29
        '
        Me.CtrlHelpLabel29.AutoSize = True
        Me.CtrlHelpLabel29.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel29.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel29.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel29.HTMLFile = Nothing
        Me.CtrlHelpLabel29.Location = New System.Drawing.Point(19, 670)
        Me.CtrlHelpLabel29.Name = "CtrlHelpLabel29"
        Me.CtrlHelpLabel29.Size = New System.Drawing.Size(98, 17)
        Me.CtrlHelpLabel29.TabIndex = 0
        Me.CtrlHelpLabel29.Text = "3- Moving clips"
        Me.CtrlHelpLabel29.VideoFile = "Editor 3 - Moving.avi"
        Me.CtrlHelpLabel29.YouTubeVideoURL = "https://www.youtube.com/watch?v=vhUTpNJDWs8"
        '
        'CtrlHelpLabel12
        '
        Me.CtrlHelpLabel12.AutoSize = True
        Me.CtrlHelpLabel12.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel12.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel12.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel12.HTMLFile = Nothing
        Me.CtrlHelpLabel12.Location = New System.Drawing.Point(38, 300)
        Me.CtrlHelpLabel12.Name = "CtrlHelpLabel12"
        Me.CtrlHelpLabel12.Size = New System.Drawing.Size(154, 17)
        Me.CtrlHelpLabel12.TabIndex = 0
        Me.CtrlHelpLabel12.Text = "4- Matching clips volume"
        Me.CtrlHelpLabel12.VideoFile = "Recording - 4 - Matching clips volume.avi"
        Me.CtrlHelpLabel12.YouTubeVideoURL = "https://www.youtube.com/watch?v=gvxw0Knls1g"
        '
        'CtrlHelpLabel14
        '
        Me.CtrlHelpLabel14.AutoSize = True
        Me.CtrlHelpLabel14.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel14.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel14.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel14.HTMLFile = Nothing
        Me.CtrlHelpLabel14.Location = New System.Drawing.Point(38, 334)
        Me.CtrlHelpLabel14.Name = "CtrlHelpLabel14"
        Me.CtrlHelpLabel14.Size = New System.Drawing.Size(62, 17)
        Me.CtrlHelpLabel14.TabIndex = 0
        Me.CtrlHelpLabel14.Text = "6- Effects"
        Me.CtrlHelpLabel14.VideoFile = "Recording - 6 - Effects.avi"
        Me.CtrlHelpLabel14.YouTubeVideoURL = "https://www.youtube.com/watch?v=tGBiFPfFmv8"
        '
        'CtrlHelpLabel5
        '
        Me.CtrlHelpLabel5.AutoSize = True
        Me.CtrlHelpLabel5.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel5.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel5.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel5.HTMLFile = Nothing
        Me.CtrlHelpLabel5.Location = New System.Drawing.Point(38, 127)
        Me.CtrlHelpLabel5.Name = "CtrlHelpLabel5"
        Me.CtrlHelpLabel5.Size = New System.Drawing.Size(94, 17)
        Me.CtrlHelpLabel5.TabIndex = 0
        Me.CtrlHelpLabel5.Text = "2- Editing clips"
        Me.CtrlHelpLabel5.VideoFile = "Music - 2 - Editing clips.avi"
        Me.CtrlHelpLabel5.YouTubeVideoURL = "https://www.youtube.com/watch?v=oKPKEd912NI"
        '
        'CtrlHelpLabel18
        '
        Me.CtrlHelpLabel18.AutoSize = True
        Me.CtrlHelpLabel18.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel18.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel18.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel18.HTMLFile = Nothing
        Me.CtrlHelpLabel18.Location = New System.Drawing.Point(15, 528)
        Me.CtrlHelpLabel18.Name = "CtrlHelpLabel18"
        Me.CtrlHelpLabel18.Size = New System.Drawing.Size(109, 17)
        Me.CtrlHelpLabel18.TabIndex = 0
        Me.CtrlHelpLabel18.Text = "2- Mute and solo"
        Me.CtrlHelpLabel18.VideoFile = "Mixing - 2 - Mute and solo.avi"
        Me.CtrlHelpLabel18.YouTubeVideoURL = "https://www.youtube.com/watch?v=9tClQt5N2rI"
        '
        'CtrlHelpLabel7
        '
        Me.CtrlHelpLabel7.AutoSize = True
        Me.CtrlHelpLabel7.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel7.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel7.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel7.HTMLFile = Nothing
        Me.CtrlHelpLabel7.Location = New System.Drawing.Point(38, 161)
        Me.CtrlHelpLabel7.Name = "CtrlHelpLabel7"
        Me.CtrlHelpLabel7.Size = New System.Drawing.Size(41, 17)
        Me.CtrlHelpLabel7.TabIndex = 0
        Me.CtrlHelpLabel7.Text = "4- EQ"
        Me.CtrlHelpLabel7.VideoFile = "Music - 4 - EQ.avi"
        Me.CtrlHelpLabel7.YouTubeVideoURL = "https://www.youtube.com/watch?v=_KJzQrz1quw"
        '
        'CtrlHelpLabel6
        '
        Me.CtrlHelpLabel6.AutoSize = True
        Me.CtrlHelpLabel6.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel6.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel6.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel6.HTMLFile = Nothing
        Me.CtrlHelpLabel6.Location = New System.Drawing.Point(38, 144)
        Me.CtrlHelpLabel6.Name = "CtrlHelpLabel6"
        Me.CtrlHelpLabel6.Size = New System.Drawing.Size(104, 17)
        Me.CtrlHelpLabel6.TabIndex = 0
        Me.CtrlHelpLabel6.Text = "3- Blending clips"
        Me.CtrlHelpLabel6.VideoFile = "Music - 3 - Blending clips.avi"
        Me.CtrlHelpLabel6.YouTubeVideoURL = "https://www.youtube.com/watch?v=r9ulQfrpo-o"
        '
        'CtrlHelpLabel17
        '
        Me.CtrlHelpLabel17.AutoSize = True
        Me.CtrlHelpLabel17.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel17.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel17.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel17.HTMLFile = Nothing
        Me.CtrlHelpLabel17.Location = New System.Drawing.Point(15, 511)
        Me.CtrlHelpLabel17.Name = "CtrlHelpLabel17"
        Me.CtrlHelpLabel17.Size = New System.Drawing.Size(119, 17)
        Me.CtrlHelpLabel17.TabIndex = 0
        Me.CtrlHelpLabel17.Text = "1- Volume and Pan"
        Me.CtrlHelpLabel17.VideoFile = "Mixing - 1 - Volume and Pan.avi"
        Me.CtrlHelpLabel17.YouTubeVideoURL = "https://www.youtube.com/watch?v=rfykhdDCVuM"
        '
        'CtrlHelpLabel23
        '
        Me.CtrlHelpLabel23.AutoSize = True
        Me.CtrlHelpLabel23.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel23.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel23.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel23.HTMLFile = Nothing
        Me.CtrlHelpLabel23.Location = New System.Drawing.Point(15, 455)
        Me.CtrlHelpLabel23.Name = "CtrlHelpLabel23"
        Me.CtrlHelpLabel23.Size = New System.Drawing.Size(105, 17)
        Me.CtrlHelpLabel23.TabIndex = 0
        Me.CtrlHelpLabel23.Text = "1- Channel types"
        Me.CtrlHelpLabel23.VideoFile = "Channels - 1 - Channel types.avi"
        Me.CtrlHelpLabel23.YouTubeVideoURL = "https://www.youtube.com/watch?v=I_SSDdKsbjs"
        '
        'CtrlHelpLabel8
        '
        Me.CtrlHelpLabel8.AutoSize = True
        Me.CtrlHelpLabel8.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel8.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel8.ForeColor = System.Drawing.Color.OrangeRed
        Me.CtrlHelpLabel8.HTMLFile = Nothing
        Me.CtrlHelpLabel8.Location = New System.Drawing.Point(28, 229)
        Me.CtrlHelpLabel8.Name = "CtrlHelpLabel8"
        Me.CtrlHelpLabel8.Size = New System.Drawing.Size(68, 17)
        Me.CtrlHelpLabel8.TabIndex = 0
        Me.CtrlHelpLabel8.Text = "Recording"
        Me.CtrlHelpLabel8.VideoFile = Nothing
        Me.CtrlHelpLabel8.YouTubeVideoURL = Nothing
        '
        'CtrlHelpLabel16
        '
        Me.CtrlHelpLabel16.AutoSize = True
        Me.CtrlHelpLabel16.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel16.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel16.ForeColor = System.Drawing.Color.OrangeRed
        Me.CtrlHelpLabel16.HTMLFile = Nothing
        Me.CtrlHelpLabel16.Location = New System.Drawing.Point(3, 491)
        Me.CtrlHelpLabel16.Name = "CtrlHelpLabel16"
        Me.CtrlHelpLabel16.Size = New System.Drawing.Size(47, 17)
        Me.CtrlHelpLabel16.TabIndex = 0
        Me.CtrlHelpLabel16.Text = "Mixing"
        Me.CtrlHelpLabel16.VideoFile = Nothing
        Me.CtrlHelpLabel16.YouTubeVideoURL = Nothing
        '
        'CtrlHelpLabel9
        '
        Me.CtrlHelpLabel9.AutoSize = True
        Me.CtrlHelpLabel9.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel9.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel9.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel9.HTMLFile = Nothing
        Me.CtrlHelpLabel9.Location = New System.Drawing.Point(38, 249)
        Me.CtrlHelpLabel9.Name = "CtrlHelpLabel9"
        Me.CtrlHelpLabel9.Size = New System.Drawing.Size(109, 17)
        Me.CtrlHelpLabel9.TabIndex = 0
        Me.CtrlHelpLabel9.Text = "1- How to record"
        Me.CtrlHelpLabel9.VideoFile = "Recording - 1 - Record.avi"
        Me.CtrlHelpLabel9.YouTubeVideoURL = "https://www.youtube.com/watch?v=zI8lXF7dyxk"
        '
        'CtrlHelpLabel13
        '
        Me.CtrlHelpLabel13.AutoSize = True
        Me.CtrlHelpLabel13.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel13.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel13.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel13.HTMLFile = Nothing
        Me.CtrlHelpLabel13.Location = New System.Drawing.Point(38, 317)
        Me.CtrlHelpLabel13.Name = "CtrlHelpLabel13"
        Me.CtrlHelpLabel13.Size = New System.Drawing.Size(77, 17)
        Me.CtrlHelpLabel13.TabIndex = 0
        Me.CtrlHelpLabel13.Text = "5- Voice EQ"
        Me.CtrlHelpLabel13.VideoFile = "Recording - 5 - Voice EQ.avi"
        Me.CtrlHelpLabel13.YouTubeVideoURL = "https://www.youtube.com/watch?v=CxMojsxDMbA"
        '
        'CtrlHelpLabel22
        '
        Me.CtrlHelpLabel22.AutoSize = True
        Me.CtrlHelpLabel22.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel22.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel22.ForeColor = System.Drawing.Color.OrangeRed
        Me.CtrlHelpLabel22.HTMLFile = Nothing
        Me.CtrlHelpLabel22.Location = New System.Drawing.Point(3, 428)
        Me.CtrlHelpLabel22.Name = "CtrlHelpLabel22"
        Me.CtrlHelpLabel22.Size = New System.Drawing.Size(60, 17)
        Me.CtrlHelpLabel22.TabIndex = 0
        Me.CtrlHelpLabel22.Text = "Channels"
        Me.CtrlHelpLabel22.VideoFile = Nothing
        Me.CtrlHelpLabel22.YouTubeVideoURL = Nothing
        '
        'CtrlHelpLabel11
        '
        Me.CtrlHelpLabel11.AutoSize = True
        Me.CtrlHelpLabel11.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel11.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel11.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel11.HTMLFile = Nothing
        Me.CtrlHelpLabel11.Location = New System.Drawing.Point(38, 283)
        Me.CtrlHelpLabel11.Name = "CtrlHelpLabel11"
        Me.CtrlHelpLabel11.Size = New System.Drawing.Size(149, 17)
        Me.CtrlHelpLabel11.TabIndex = 0
        Me.CtrlHelpLabel11.Text = "3- Replace part of a clip"
        Me.CtrlHelpLabel11.VideoFile = "Recording - 3 - Replace part.avi"
        Me.CtrlHelpLabel11.YouTubeVideoURL = "https://www.youtube.com/watch?v=GLIOwVp1eU8"
        '
        'CtrlHelpLabel10
        '
        Me.CtrlHelpLabel10.AutoSize = True
        Me.CtrlHelpLabel10.BackColor = System.Drawing.Color.Transparent
        Me.CtrlHelpLabel10.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlHelpLabel10.ForeColor = System.Drawing.Color.Sienna
        Me.CtrlHelpLabel10.HTMLFile = Nothing
        Me.CtrlHelpLabel10.Location = New System.Drawing.Point(38, 266)
        Me.CtrlHelpLabel10.Name = "CtrlHelpLabel10"
        Me.CtrlHelpLabel10.Size = New System.Drawing.Size(140, 17)
        Me.CtrlHelpLabel10.TabIndex = 0
        Me.CtrlHelpLabel10.Text = "2- Delete part of a clip"
        Me.CtrlHelpLabel10.VideoFile = "Recording - 2 - Delete part.avi"
        Me.CtrlHelpLabel10.YouTubeVideoURL = "https://www.youtube.com/watch?v=HEbcVr_j-oI"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(730, 478)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.lblTextTitle)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.btnPlayVideo)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Help"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CtrlHelpLabel1 As HelpViewer.ctrlHelpLabel
    Friend WithEvents hlbl1 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel3 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel2 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel7 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel6 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel5 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel4 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel12 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel11 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel10 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel9 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel8 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel15 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel14 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel13 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel21 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel20 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel19 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel18 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel17 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel16 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel32 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel31 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel30 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel29 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel28 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel24 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel27 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel23 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel26 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel22 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel25 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel34 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel33 As HelpViewer.ctrlHelpLabel
    Friend WithEvents btnPlayVideo As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents lblTextTitle As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CtrlHelpLabel35 As HelpViewer.ctrlHelpLabel
    Friend WithEvents CtrlHelpLabel36 As HelpViewer.ctrlHelpLabel

End Class
