' Settings dialog for choosing the audio output device, the default input and the music library
' scan folders. Load fills the three list boxes from the engine and library settings. Edits are
' kept in form fields until OK: ValidateAudioSelection writes the device choices into
' GlobalSettings.Engine, then the pipe-delimited folder string and any pending library clear are
' committed. Cancel commits nothing. Option Compare Text makes every string comparison below
' case-insensitive.
Option Compare Text
Imports AudioEngine
Imports AudioEngine.AE
Imports Main.GlobalModule

Public Class frmEAMConfig

    Private MusicLibraryPaths As String
    Private ShowASIOChangeWarning As Boolean = True
    ''' <summary>
    ''' Load sets chkAsio.Checked, which can raise CheckedChanged, so this flag keeps the restart
    ''' warning from showing during setup.
    ''' </summary>
    Private Loading As Boolean = True
    ''' <summary>
    ''' Deferred until OK, so Cancel leaves the library untouched.
    ''' </summary>
    Private ClearAudioLibrary As Boolean


    Private Sub chkAsio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAsio.CheckedChanged
        If ShowASIOChangeWarning And Not Loading Then
            MsgBox("This will take effect the next time start the application", vbOKOnly, "Easy audio mixer")
            ShowASIOChangeWarning = False
        End If
        UpdateOutputBoxes()
    End Sub

    Private Sub frmEAMConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        chkAsio.Enabled = True
        chkAsio.Checked = GlobalSettings.Engine.AudioMode = DriverMode_Enum.ASIO_Mode
        MusicLibraryPaths = MusicLibrary.GetScanDirsString
        UpdateInputBoxes()
        UpdateOutputBoxes()
        UpdateAudioLibrary()
        Loading = False
    End Sub

    Private Sub UpdateAudioLibrary()
        Dim MusicLibraryArray() As String
        MusicLibraryArray = Split(MusicLibraryPaths, "|")
        ListBox3.Items.Clear()
        For i As Integer = 0 To MusicLibraryArray.Count - 1
            If MusicLibraryArray(i) <> "" Then
                ListBox3.Items.Add(MusicLibraryArray(i))
            End If
        Next
    End Sub

    Private Sub UpdateInputBoxes()
        ListBox1.Items.Clear()
        Dim PrevDevice, CurrentDevice As DeviceID
        For i = 0 To ASIOInputs.Count - 1
            CurrentDevice = ASIOInputs(i)
            ListBox1.Items.Add(New InputDeviceItem(CurrentDevice.ID, CurrentDevice.Name))
            ' After every second ASIO input, a combined entry for the pair is added. Its ID is the
            ' first device's ID plus StereoFlag. For inputs 0 to 3 the list becomes in0, in1,
            ' pair(0,1), in2, in3, pair(2,3). An odd last input gets no pair.
            If (i + 1) Mod 2 = 0 Then
                ListBox1.Items.Add(New InputDeviceItem(PrevDevice.ID + Project_Audio.StereoFlag, Project_Audio.JoinInputNames(PrevDevice.Name, CurrentDevice.Name)))
            End If
            PrevDevice = CurrentDevice
        Next
        ' Matches by Name because DefaultInput is saved from InputDeviceItem.ToString, which
        ' returns Name. Only the first match is selected.
        For Each item As InputDeviceItem In ListBox1.Items
            If item.Name = GlobalSettings.Engine.DefaultInput Then
                ListBox1.SelectedItem = item
                Exit Sub
            End If
        Next
    End Sub

    Private Sub UpdateOutputBoxes()
        ' Follows the checkbox rather than the saved mode, so toggling it swaps the list between
        ' ASIO drivers and WDM devices, preselecting the driver or device named in ASIOSettings or
        ' WDMSettings.
        If chkAsio.Checked Then
            ListBox2.Items.Clear()
            For Each itm As String In ASIODriversList
                ListBox2.Items.Add(itm)
                If ASIOSettings.DriverName = itm Then ListBox2.SelectedItem = itm
            Next
        Else
            ListBox2.Items.Clear()
            For Each itm As String In AE_WDM.WDM_OutputDeviceList
                ListBox2.Items.Add(itm)
                If AE_WDM.WDMSettings.DeviceName = itm Then ListBox2.SelectedItem = itm
            Next
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Validation also saves the device settings. If it fails, nothing is committed and the
        ' dialog stays open.
        If Not ValidateAudioSelection() Then Exit Sub
        ' The library is marked as not scanned before the new folders are set.
        MusicLibrary.ScanCompleted = False
        MusicLibrary.SetScanDirs(MusicLibraryPaths)
        If ClearAudioLibrary Then MusicLibrary.ClearAllFiles()
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Function ValidateAudioSelection() As Boolean
        'Verify that an output device is selected in the Audio tab
        If ListBox2.SelectedItem Is Nothing Then
            MsgBox("Please select an output device (Audio Tab)", MsgBoxStyle.OkOnly, "Easy audio mixer")
            Return False
        End If

        'Save the output device
        If chkAsio.Checked Then
            GlobalSettings.Engine.AudioMode = DriverMode_Enum.ASIO_Mode
            GlobalSettings.Engine.ASIO.DriverName = ListBox2.SelectedItem.ToString
        Else
            GlobalSettings.Engine.AudioMode = DriverMode_Enum.WDM_KS_Mode
            GlobalSettings.Engine.WDM.DeviceName = ListBox2.SelectedItem.ToString
        End If

        'Save the selected input device
        If ListBox1.SelectedItem IsNot Nothing Then
            GlobalSettings.Engine.DefaultInput = ListBox1.SelectedItem.ToString
        Else
            GlobalSettings.Engine.DefaultInput = ""
        End If
        Return True
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnRemoveMusicPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveMusicPath.Click
        If ListBox3.SelectedItem Is Nothing Then Exit Sub
        Dim TmpStr As String = ""
        ' Rebuilds the string from every item except the selected one, each followed by "|". For
        ' A, B, C with index 1 selected, the result is "A|C|".
        For i As Integer = 0 To ListBox3.Items.Count - 1
            If i <> ListBox3.SelectedIndex Then
                TmpStr += ListBox3.Items.Item(i) + "|"
            End If
        Next
        MusicLibraryPaths = TmpStr
        UpdateAudioLibrary()
    End Sub

    Private Sub btnAddMusicPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddMusicPath.Click
        If FolderBrowserDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            MusicLibraryPaths &= "|" & FolderBrowserDialog1.SelectedPath
            UpdateAudioLibrary()
        End If
    End Sub

    Private Sub btnClearLibrary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearLibrary.Click
        ' Disabled so the request is made once. Only the flag is set here, and it is acted on in
        ' btnOK_Click.
        btnClearLibrary.Enabled = False
        ClearAudioLibrary = True
    End Sub

    ''' <summary>
    ''' Pairs an engine input ID with the name that the ListBox shows through ToString.
    ''' </summary>
    Private Class InputDeviceItem
        Public ID As Long
        Public Name As String

        Public Overrides Function ToString() As String
            Return Name
        End Function

        Public Sub New(ByVal ID As Long, ByVal Name As String)
            Me.ID = ID
            Me.Name = Name
        End Sub
    End Class

End Class
