''' <summary>
''' Holds a project's video reference and the JPEG snapshot frames taken from it, and scales those
''' frames for display. SetVideoFile stores the file, frame count and frame spacing. LoadSnapshots
''' then reads each frame from the project's snapshot folder and takes the display size from the
''' first frame that loads. One zoom ratio, changed by SnapZoomIn, SnapZoomOut or the size setters,
''' drives both SnapshotWidth and SnapshotHeight. Changes are reported through
''' Project.RaiseEvent_VideoObjectMessage, and GetSaveData1 and LoadData1 copy the persistent fields
''' to and from the save format.
''' </summary>
Public Class Project_VideoInfo
    Implements ICloneable
#Region " Project Parent "
    ''' <summary>
    ''' Back-reference to the owning project, kept out of XML serialization; LoadSnapshots,
    ''' SetVideoFile and RemoveVideo use it without a null check, so it must be set before they run.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Project As ProjectClass

#End Region
#Region "Members"
    Private wShowVideoBar As Boolean = True
    Private wVideoFile As String
    Public FilePrefix As String ''''Prefix of frames of movie
    Private wTotalSnapshots As Integer
    Private wSnapshotsIntervalSecs As Double ''''Total seconts which separated snapshots in the video
    Private wImage As System.Drawing.Image()
    Private wSnapshotOriginalWidth As Integer
    Private wSnapshotOriginalHeight As Integer


#Region "Avi Snapshot Size"
    ''' <summary>
    ''' Zoom ratio applied to the first frame's pixel size. Zooming keeps it between MinimumRatio and
    ''' MaximumRatio, all scaled by DPI.
    ''' </summary>
    Private wSnapshotCurrentRatio As Double = 1
    Private MinimumRatio As Double = GUIControls.DPI.ScaleX_Float(0.5)
    Private MaximumRatio As Double = GUIControls.DPI.ScaleX_Float(1.0)
    Private SnapZoomStep As Double = GUIControls.DPI.ScaleX_Float(0.25)
    ''' <summary>
    ''' Each step adds SnapZoomStep and stops at MaximumRatio; with a DPI scale of 1, 0.75 goes to
    ''' 1.0, and a further call leaves it at 1.0.
    ''' </summary>
    Public Sub SnapZoomIn()
        wSnapshotCurrentRatio += SnapZoomStep
        If wSnapshotCurrentRatio > MaximumRatio Then wSnapshotCurrentRatio = MaximumRatio
    End Sub
    Public Sub SnapZoomOut()
        wSnapshotCurrentRatio -= SnapZoomStep
        If wSnapshotCurrentRatio < MinimumRatio Then wSnapshotCurrentRatio = MinimumRatio
    End Sub
#End Region

#End Region ''''End Members
#Region "Properties"

    Public Property ShowVideoBar As Boolean
        Get
            Return wShowVideoBar
        End Get
        Set(ByVal value As Boolean)
            wShowVideoBar = value
            If Project IsNot Nothing Then
                Project.RaiseEvent_VideoObjectMessage(Me, MessagesEnum.VideoBarChanged, Nothing)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Clears the file name, frame count and images but leaves the zoom ratio and original size
    ''' unchanged.
    ''' </summary>
    Public Sub RemoveVideo()
        wVideoFile = ""
        wTotalSnapshots = 0
        wImage = Nothing
        Project.RaiseEvent_VideoObjectMessage(Me, MessagesEnum.VideoChanged, Nothing)
    End Sub
    Public ReadOnly Property SnapshotResizeRatio As Double
        Get
            Return wSnapshotCurrentRatio
        End Get
    End Property
    Public Property SnapshotWidth() As Integer
        Get
            Return CInt(wSnapshotOriginalWidth * wSnapshotCurrentRatio)
        End Get
        Set(ByVal value As Integer)
            ' This setter is not clamped like the zoom methods, and width and height share one
            ' ratio: at an original 640x480, setting width to 320 gives ratio 0.5 and height 240.
            wSnapshotCurrentRatio = value / wSnapshotOriginalWidth
        End Set
    End Property
    Public Property SnapshotHeight() As Integer
        Get
            Return CInt(wSnapshotOriginalHeight * wSnapshotCurrentRatio)
        End Get
        Set(ByVal value As Integer)
            wSnapshotCurrentRatio = value / wSnapshotOriginalHeight
        End Set
    End Property
    Public ReadOnly Property TotalSnapshots As Integer
        Get
            Return wTotalSnapshots
        End Get
    End Property
    Public ReadOnly Property SnapshotsIntervalSecs As Double
        Get
            Return wSnapshotsIntervalSecs
        End Get
    End Property
    Public ReadOnly Property VideoFile() As String
        Get
            Return wVideoFile
        End Get
    End Property
    Public ReadOnly Property HasVideoFile As Boolean
        Get
            Return wVideoFile <> ""
        End Get
    End Property
    Public ReadOnly Property SnapshotImage(ByVal Index As Integer) As System.Drawing.Image
        Get
            If wImage IsNot Nothing Then
                ' Out-of-range indexes, such as one from Util_GetNearestSnapshotIndex past the
                ' last frame, return Nothing rather than throwing, as does a slot whose file
                ' failed to load.
                If Index < 0 OrElse Index > wImage.GetUpperBound(0) Then Return Nothing
                Return wImage(Index)
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region ''''End Properties
#Region "Public Methods"
    Public Sub New()
    End Sub
    Public Sub New(ByVal OwnerProject As ProjectClass)
        Project = OwnerProject
    End Sub

    Public Sub SetVideoFile(ByVal File As String, ByVal TotalSnapshots As Integer, ByVal SnapshotsIntervalSecs As Double)
        wVideoFile = File
        wTotalSnapshots = TotalSnapshots
        wSnapshotsIntervalSecs = SnapshotsIntervalSecs
        ' A count of -1 marks no video, so the file name is blanked; LoadSnapshots then clears the
        ' images and returns -1, which shows no message.
        If TotalSnapshots = -1 Then wVideoFile = ""

        Dim ErrCount As Integer = LoadSnapshots()
        If ErrCount > 0 Then MsgBox("Couldn't load " & ErrCount & " video frames", MsgBoxStyle.Exclamation, "Load Snapshots")
        wSnapshotCurrentRatio = GUIControls.DPI.ScaleX_Float(0.75)
        Project.RaiseEvent_VideoObjectMessage(Me, MessagesEnum.VideoChanged, Nothing)
    End Sub
    Public Function LoadSnapshots() As Integer
        wSnapshotOriginalWidth = 0
        wSnapshotOriginalHeight = 0
        If TotalSnapshots > 0 Then
            ' ReDim with an upper bound gives TotalSnapshots + 1 slots, numbered 0 through
            ' TotalSnapshots, matching the inclusive loop below.
            ReDim wImage(TotalSnapshots)
            Dim Prefix As String = System.IO.Path.GetFullPath(Project.Paths.VideoSnapshotsPath) & System.IO.Path.DirectorySeparatorChar
            Dim ErrCount As Integer = 0
            Dim First As Boolean = True
            For n As Integer = 0 To TotalSnapshots
                Dim fName As String = Prefix & FilePrefix & n & ".jpg"
                Try
                    wImage(n) = System.Drawing.Image.FromFile(fName)
                    If First Then
                        wSnapshotOriginalWidth = wImage(n).Width
                        wSnapshotOriginalHeight = wImage(n).Height
                        First = False
                    End If
                Catch ex As Exception
                    ' A failed frame leaves an empty slot and is counted, and loading goes on with
                    ' the next file.
                    wImage(n) = Nothing
                    ErrCount += 1
                End Try
            Next
            Return ErrCount
        Else
            wImage = Nothing
            Return -1
        End If
    End Function
    Public Function Util_GetNearestSnapshotIndex(ByVal Sec As Double) As Integer
        ' Math.Round rounds halves to even: with 2 seconds between snapshots, 5 s gives 2.5 and
        ' index 2, and 7 s gives 3.5 and index 4. The result is not limited to the loaded range.
        Return CInt(Math.Round(Sec / wSnapshotsIntervalSecs))
    End Function

    ''' <summary>
    ''' Sets the -1 no-video marker used by SetVideoFile, without touching the images or raising
    ''' VideoChanged.
    ''' </summary>
    Public Sub ClearCurrentVideo()
        wVideoFile = ""
        wTotalSnapshots = -1
    End Sub

    Public Class MessageData_PosChanged
        Private wPos As Double
        Public ReadOnly Property NewPositionSecs As Double
            Get
                Return wPos
            End Get
        End Property

        Public Sub New(ByVal NewPosition As Double)
            wPos = NewPosition
        End Sub
    End Class
    Public Enum MessagesEnum
        VideoChanged
        PosChanged
        PlaybackStart
        PlaybackStop
        VideoBarChanged
        VideoShowWindow
        VideoCloseWindow
    End Enum

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone is shallow, so the clone shares the Project reference and the snapshot
        ' image array with this object.
        Return MemberwiseClone()
    End Function

    ''' <summary>
    ''' Only the ratio, interval, count, file name and prefix are saved; ShowVideoBar is not, and
    ''' LoadSnapshots recomputes the original size.
    ''' </summary>
    Public Function GetSaveData1() As SaveFiles.EAMFormat1.VideoInfo_SaveData
        Dim tmp As New SaveFiles.EAMFormat1.VideoInfo_SaveData
        With tmp
            .wSnapshotCurrentRatio = wSnapshotCurrentRatio
            .wSnapshotsIntervalSecs = wSnapshotsIntervalSecs
            .wTotalSnapshots = wTotalSnapshots
            .wVideoFile = wVideoFile
            .SnapshotPrefix = FilePrefix
        End With
        Return tmp
    End Function
    Public Function LoadData1(ByVal wObj As SaveFiles.EAMFormat1.VideoInfo_SaveData) As Boolean
        With wObj
            wSnapshotCurrentRatio = .wSnapshotCurrentRatio
            wSnapshotsIntervalSecs = .wSnapshotsIntervalSecs
            wTotalSnapshots = .wTotalSnapshots
            wVideoFile = .wVideoFile
            FilePrefix = .SnapshotPrefix
        End With

        ' Unlike SetVideoFile, this keeps the saved zoom ratio, reports no load errors, raises no
        ' VideoChanged event and returns True regardless.
        LoadSnapshots()
        Return True
    End Function
#End Region ''''End Methods

End Class
