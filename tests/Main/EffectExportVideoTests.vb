Imports System.Reflection
Imports AudioEngine
Imports Main

''' <summary>
''' Effects, VST instruments, export and video of the main window, through frmMain's own handlers on
''' a project made as the start menu makes it (the window is loaded, not shown: showing it would
''' start the audio engine a second time).
''' </summary>
Public Class EffectExportVideoTests
    Implements IDisposable

    Private Frm As frmMain
    Private Folder As String
    Private WithEvents Answering As System.Windows.Forms.Timer
    Private ReadOnly Handled As New HashSet(Of Form)
    ''' <summary>Texts of the message boxes answered, in order.</summary>
    Private ReadOnly Messages As New List(Of String)
    ''' <summary>What the next file dialog answers: a file name and the filter's position (1-based).</summary>
    Private FileAnswer As String, FileTypeAnswer As Integer = 1
    ''' <summary>What the next text input box answers.</summary>
    Private TextAnswer As String

    Private Shared ReadOnly EncoderSetting As String

    ''' <summary>
    ''' Under the test runner {AppEXE} is the runner's folder: the MPEEncoder setting is pointed from
    ''' there at the encoder built beside Main.exe, before anything checks for it.
    ''' </summary>
    Shared Sub New()
        Dim Settings As Type = GetType(frmMain).Assembly.GetType("Main.My.MySettings")
        Dim Current As Object = Settings.GetProperty("Default").GetValue(Nothing)
        EncoderSetting = CStr(Settings.GetProperty("MPEEncoder").GetValue(Current))
        Dim AppExe As String = Util.GetAbsolutePath("{AppEXE}", False)
        Dim Built As String = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)
        Dim Up As String = String.Concat(Enumerable.Repeat("\..", AppExe.Trim("/"c).Split("/"c).Length))
        Settings.GetProperty("MPEEncoder").SetValue(Current, Replace(EncoderSetting, "{AppEXE}", "{AppEXE}" & Up & Built))
    End Sub

    Public Sub New()
        If Not AE.Global_Initialized Then Assert.True(AE.Global_Init(0), AE.Global_Init_ERRORMSG)
        Frm = New frmMain()
        ' Load joins the window to the program (frmMainObj); then, as frmMain_Shown, the effects
        ' list and the track editor.
        GetType(Form).GetMethod("OnLoad", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Frm, New Object() {EventArgs.Empty})
        VSTManager.ScanVSTs()
        Frm.TrackEditor = New frmTrackEditor()
        Folder = Path.Combine(Path.GetTempPath(), "eam fx " & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Answering = New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
        Assert.True(Frm.CreateNewProject(Folder & "\fx.eamixer", True))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Answering.Enabled = False
        For Each F As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible).ToList()
            F.Close()
        Next
        If Frm.Project IsNot Nothing Then Frm.Project.Deactivate()
        Frm.Dispose()
    End Sub

    ''' <summary>
    ''' Answers each window once as a user would: message boxes with their first button, the input
    ''' list with its first input, file dialogs and input boxes with the answers set, the export
    ''' window with "Export audio". Clicks that open another window are posted, so that this timer
    ''' (which does not tick inside its own handler) answers that one too.
    ''' </summary>
    Private Sub Answering_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Answering.Tick
        ' Once this class is done, the windows of the next test classes are not this timer's.
        If Frm.IsDisposed Then Answering.Enabled = False : Return
        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not F.Visible OrElse Handled.Contains(F) Then Continue For
            Dim Buttons As List(Of Button) = F.Controls.OfType(Of Button)().ToList()
            Select Case F.GetType().Name
                Case "frmChooseInput"
                    CType(F.Controls.Find("ListBox1", True)(0), ListBox).SelectedIndex = 0
                    CType(F.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                Case "MessageBoxForm"
                    Messages.Add(CStr(F.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(F)))
                    If Buttons.Count > 0 Then Buttons(0).PerformClick() Else F.Close()
                Case "DialogForm"
                    Dim Combos = F.Controls.OfType(Of ComboBox)().ToList()
                    Combos(0).SelectedIndex = FileTypeAnswer - 1
                    Combos(1).Text = FileAnswer
                    Buttons.First(Function(b) b.Text = "Save").PerformClick()
                Case "frmEAMExport"
                    Dim Export As Button = CType(F.Controls.Find("btnExpAudio", True)(0), Button)
                    F.BeginInvoke(CType(Sub() Export.PerformClick(), MethodInvoker))
                Case Else
                    If TextAnswer IsNot Nothing AndAlso F.Controls.OfType(Of TextBox)().Any() Then
                        F.Controls.OfType(Of TextBox)().First().Text = TextAnswer
                        Buttons.First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                    Else
                        Continue For
                    End If
            End Select
            Handled.Add(F)
        Next
    End Sub

    Private Function Chn(ByVal Index As Integer) As Main.AudioChannel
        Dim C As Main.AudioChannel = Frm.Project.AudioChannels(Index)
        C.Selected = True
        Return C
    End Function

    Private Sub CallHandler(ByVal Name As String, ByVal ParamArray Args() As Object)
        GetType(frmMain).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Frm, Args)
    End Sub

    ''' <summary>A control of the window (its WithEvents property).</summary>
    Private Function Ctl(Of T)(ByVal Name As String) As T
        Return CType(GetType(frmMain).GetProperty(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Frm), T)
    End Function

    Private Function BuiltIns(ByVal C As Main.AudioChannel) As String()
        Return C.AudioEngineChannel.FXList.Select(Function(fx) LCase(fx.Info.dllPath)).ToArray()
    End Function

    ''' <summary>
    ''' The channel's insert menu as the program shows it; a click on Folder > Item comes through
    ''' the window's message queue while the menu is open.
    ''' </summary>
    Private Sub PickFromInsertMenu(ByVal C As Main.AudioChannel, ByVal Item As String)
        Dim Owner As New Form
        Owner.Show()
        Dim Clicker As New Threading.Thread(Sub()
                                                 Threading.Thread.Sleep(500)
                                                 Owner.BeginInvoke(CType(Sub()
                                                                             Dim Found As MenuItem = VSTManager.VstFXContextMenu.MenuItems.Cast(Of MenuItem)().SelectMany(Function(m) m.MenuItems.Cast(Of MenuItem)()).First(Function(m) m.Text = Item)
                                                                             Found.PerformClick()
                                                                             Dim Tracker As Object = GetType(Menu).GetProperty("Tracker", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(VSTManager.VstFXContextMenu)
                                                                             Tracker.GetType().GetMethod("Deactivate", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Tracker, Nothing)
                                                                         End Sub, MethodInvoker))
                                             End Sub)
        Clicker.Start()
        C.ShowInsertWorkAreaContextMenu(Owner, 10, 10)
        Owner.Close()
    End Sub

    ''' <summary>Seconds of a 440 Hz tone at half scale, 16-bit stereo at 44100 Hz, on the first channel at beat 0.</summary>
    Private Sub AddTone(ByVal Seconds As Double)
        Dim Wav As String = Folder & "\tone.wav"
        Dim Frames As Integer = CInt(44100 * Seconds)
        Using W As New BinaryWriter(File.Create(Wav))
            W.Write("RIFF".ToCharArray()) : W.Write(36 + Frames * 4) : W.Write("WAVEfmt ".ToCharArray())
            W.Write(16) : W.Write(CShort(1)) : W.Write(CShort(2)) : W.Write(44100) : W.Write(44100 * 4) : W.Write(CShort(4)) : W.Write(CShort(16))
            W.Write("data".ToCharArray()) : W.Write(Frames * 4)
            For I As Integer = 0 To Frames - 1
                Dim S As Short = CShort(16000 * Math.Sin(2 * Math.PI * 440 * I / 44100))
                W.Write(S) : W.Write(S)
            Next
        End Using
        Dim ID As Long = Frm.Project.AudioChannels(0).ID
        ' Locked around the insertion, as the start menu does.
        Frm.Project.AudioChannel(ID).AudioEngineEvents.LockEventList()
        Frm.Project.Edit.Events.AddAudioEvent(ID, 0, New AudioFileInfo(Wav), False)
        Frm.Project.AudioChannel(ID).AudioEngineEvents.UnLockEventList()
    End Sub

    ''' <summary>The first channel of a 16-bit or float WAV file, scaled to -1..1.</summary>
    Private Shared Function ReadWav(ByVal FileName As String) As Single()
        Using R As New BinaryReader(File.OpenRead(FileName))
            R.ReadBytes(12)
            Dim Format, Channels, Bits As Integer
            Do
                Dim Id As New String(R.ReadChars(4)), Size As Integer = R.ReadInt32()
                If Id = "fmt " Then
                    Dim Fmt() As Byte = R.ReadBytes(Size)
                    Format = BitConverter.ToInt16(Fmt, 0) : Channels = BitConverter.ToInt16(Fmt, 2) : Bits = BitConverter.ToInt16(Fmt, 14)
                ElseIf Id = "data" Then
                    Dim Data() As Byte = R.ReadBytes(Size)
                    Dim Frame As Integer = Channels * Bits \ 8
                    Return Enumerable.Range(0, Data.Length \ Frame).Select(Function(I) If(Format = 3, BitConverter.ToSingle(Data, I * Frame), BitConverter.ToInt16(Data, I * Frame) / 32768.0F)).ToArray()
                Else
                    R.ReadBytes(Size)
                End If
            Loop
        End Using
    End Function

    Private Shared Function Peak(ByVal Samples() As Single, ByVal FromSec As Double, ByVal ToSec As Double) As Single
        Return Samples.Skip(CInt(FromSec * 44100)).Take(CInt((ToSec - FromSec) * 44100)).Select(Function(S) Math.Abs(S)).Max()
    End Function

    ''' <summary>Project > Export... > Export audio, saving as FileName with the dialog's filter at Type.</summary>
    Private Sub ExportFromMenu(ByVal FileName As String, ByVal Type As Integer)
        FileAnswer = FileName
        FileTypeAnswer = Type
        Handled.Clear()
        Ctl(Of ToolStripMenuItem)("mnuExportTo").PerformClick()
    End Sub

#Region "Effects"
    <Fact>
    Public Sub QuickEffectPanel_LoadsTheBuiltInEffect_CustomOpensItsEditor_OffRemovesIt()
        Dim C = Chn(0)
        Dim Panel As GFEffectPanel = Ctl(Of GFEffectPanel)("GfEffectPanel3")
        CallHandler("GfEffectPanel1_ButtonClicked", Panel, 0)
        Assert.Equal(New String() {"gf:delay"}, BuiltIns(C))
        Assert.Empty(Messages)
        CallHandler("GfEffectPanel1_ButtonClicked", Panel, 3)
        Dim Editor As Form = C.AudioEngineChannel.FXList.Single().EditorForm
        Assert.True(Editor IsNot Nothing AndAlso Editor.Visible)
        CallHandler("GfEffectPanel1_ButtonClicked", Panel, 4)
        Assert.Empty(C.AudioEngineChannel.FXList)
        Assert.Equal(-1, Panel.SelectedButtonIndex)
    End Sub

    <Fact>
    Public Sub EqAndNoiseGateButtons_LoadAndRemoveTheirBuiltIns_UndoRestores()
        Dim C = Chn(0)
        Ctl(Of RadioButton)("EQButton2").PerformClick()
        Ctl(Of RadioButton)("NoiseGateButton2").PerformClick()
        Assert.Equal(New String() {"gf:graphic eq", "gf:noise gate"}, BuiltIns(C).OrderBy(Function(s) s).ToArray())
        Ctl(Of RadioButton)("EQButton1").PerformClick()
        Assert.Equal(New String() {"gf:noise gate"}, BuiltIns(C))
        Frm.Project.Undo.DoUndo()
        Assert.Equal(2, Frm.Project.AudioChannels(0).AudioEngineChannel.FXList.Count)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub QuickPresets_LoadTheirSettings_TheChannelTabShowsThemAgain()
        Dim C = Chn(0)
        Ctl(Of RadioButton)("EQButton5").PerformClick()
        CallHandler("GfEffectPanel1_ButtonClicked", Ctl(Of GFEffectPanel)("GfEffectPanel1"), 2)
        Dim Compressor As VSTFx = C.AudioEngineChannel.FXList.Single(Function(fx) LCase(fx.Info.dllPath) = "gf:compressor")
        Dim Fresh As VSTFx = DrateRix.FxList.GetNewFxObj("Compressor", 44100, Nothing)
        Assert.NotEqual(Fresh.Program_GetParamValue(2), Compressor.Program_GetParamValue(2))
        Frm.UpdateChannelTab(Chn(1).ID)
        Frm.UpdateChannelTab(Chn(0).ID)
        Assert.True(Ctl(Of RadioButton)("EQButton5").Checked)
        Assert.Equal(2, Ctl(Of GFEffectPanel)("GfEffectPanel1").SelectedButtonIndex)
    End Sub

    <Fact>
    Public Sub InsertMenu_AddsTheBuiltInEffectAndOpensItsEditor()
        Dim C = Chn(1)
        PickFromInsertMenu(C, "Reverb")
        Dim Fx As VSTFx = C.AudioEngineChannel.FXList.Single()
        Assert.Equal("gf:reverb", LCase(Fx.Info.dllPath))
        Assert.True(Fx.EditorForm IsNot Nothing AndAlso Fx.EditorForm.Visible)
    End Sub

    <Fact>
    Public Sub SavedProject_ReloadsItsBuiltInEffectsWithTheirSettings()
        Dim C = Chn(0)
        CallHandler("GfEffectPanel1_ButtonClicked", Ctl(Of GFEffectPanel)("GfEffectPanel3"), 0)
        C.AudioEngineChannel.FXList(0).Program_SetParameter(2, 0.75)
        Assert.True(SaveFileManager.SaveProject(Frm.Project, False))
        Dim Loaded As ProjectClass = SaveFileManager.LoadProject(Folder & "\fx.eamixer")
        Dim Fx As VSTFx = Loaded.AudioChannels(0).AudioEngineChannel.FXList.Single()
        Assert.Equal("gf:delay", LCase(Fx.Info.dllPath))
        Assert.Equal(0.75, Fx.Program_GetParamValue(2), 3)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub EffectTemplate_SavedFromOneChannel_LoadsOnAnother()
        Dim First = Chn(0)
        CallHandler("GfEffectPanel1_ButtonClicked", Ctl(Of GFEffectPanel)("GfEffectPanel1"), 0)
        First.AudioEngineChannel.FXList(0).Program_SetParameter(1, 0.25)
        Dim Name As String = "tests\fx " & Guid.NewGuid().ToString("N")
        TextAnswer = Name
        CallHandler("btnSaveEffects_Click", Ctl(Of Button)("btnSaveEffects"), EventArgs.Empty)
        Assert.True(File.Exists(Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\" & Name & ".xml", False)))

        Dim Other = Chn(1)
        Dim Tree As TreeView = Ctl(Of TreeView)("FxTreeView")
        Tree.SelectedNode = Tree.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "tests").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = Path.GetFileName(Name))
        CallHandler("FxTreeView_DoubleClick", Tree, EventArgs.Empty)
        Assert.Equal(New String() {"gf:compressor"}, BuiltIns(Other))
        Assert.Equal(0.25, Other.AudioEngineChannel.FXList(0).Program_GetParamValue(1), 3)
        Directory.Delete(Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\tests", False), True)
    End Sub
#End Region

#Region "VST instruments"
    <Fact>
    Public Sub Instruments_NoDllLoads_ListAndCurrentInstrumentStayEmpty()
        ' A DLL in the VST folder that does not load here is found, but listed as invalid and not
        ' as an instrument, so Instruments > Load offers nothing, as on a machine without one.
        Dim VstFolder As String = Folder & "\vst"
        Directory.CreateDirectory(VstFolder)
        File.WriteAllBytes(VstFolder & "\synth.dll", New Byte(99) {})
        Dim Dll As String = Directory.GetFiles(VstFolder).Single()
        GlobalSettings.VSTPath.Add(VstFolder)
        Try
            VSTManager.ScanVSTs()
        Finally
            GlobalSettings.VSTPath.Remove(VstFolder)
        End Try
        Assert.False(VSTManager.GetVstInfo(Dll).Valid)
        Assert.Empty(Ctl(Of ToolStripMenuItem)("mnuInst_Load").DropDownItems)

        ' Loading it as the Load menu's items do adds no instrument.
        Frm.VSTLoadInstrument_Click(New ToolStripMenuItem("synth") With {.Tag = Dll}, EventArgs.Empty)
        Assert.Empty(Frm.Project.VSTi.VSTInstrumentList)

        Ctl(Of ToolStripMenuItem)("mnuViewCurrentVstI").PerformClick()
        Dim View As frmVSTinstruments = Application.OpenForms.OfType(Of frmVSTinstruments)().Single()
        Assert.Equal(0, CType(View.Controls.Find("ListView1", True)(0), ListView).Items.Count)
        VSTManager.ScanVSTs()
    End Sub
#End Region

#Region "Export"
    <Fact>
    Public Sub ExportMenu_WritesTheWavMixdown_SilencedEvery15Seconds()
        AddTone(16.5)
        Dim Target As String = Folder & "\mix.wav"
        ExportFromMenu(Target, 1)
        Assert.Contains(Messages, Function(m) m.Contains("muted every 15 seconds"))
        Assert.Contains(Messages, Function(m) m.Contains("Done"))
        Dim Mix() As Single = ReadWav(Target)
        Assert.InRange(Mix.Length / 44100.0, 16.4, 17.5)
        Assert.InRange(Peak(Mix, 1, 2), 0.2, 1)
        ' The unregistered version's silencing.
        Assert.Equal(0, Peak(Mix, 15.1, 15.3))
        Assert.InRange(Peak(Mix, 16, 16.4), 0.2, 1)
    End Sub

    <Fact>
    Public Sub EffectEditor_ChangesTheExportedSound()
        AddTone(2)
        ExportFromMenu(Folder & "\dry.wav", 1)
        Dim C = Chn(0)
        PickFromInsertMenu(C, "Delay")
        Dim Fx As VSTFx = C.AudioEngineChannel.FXList.Single()
        ' The editor's two mix knobs at their top.
        Fx.Program_SetParameter(2, 1)
        Fx.Program_SetParameter(5, 1)
        ExportFromMenu(Folder & "\wet.wav", 1)
        Dim Dry() As Single = ReadWav(Folder & "\dry.wav"), Wet() As Single = ReadWav(Folder & "\wet.wav")
        Assert.True(Math.Abs(Peak(Dry, 0.5, 1.5) - Peak(Wet, 0.5, 1.5)) > 0.01, "dry " & Peak(Dry, 0.5, 1.5) & " wet " & Peak(Wet, 0.5, 1.5))
    End Sub

    <Fact>
    Public Sub ExportMenu_WmaAndMp3_OfferedAndEncoded()
        ' MP3 is offered: the encoder named by the MPEEncoder setting and lame are both here.
        Assert.Equal("{AppEXE}\MP3Encoder.exe", EncoderSetting)
        Assert.True(GFEnvironment.IsLAMEPresent())
        AddTone(1)
        ExportFromMenu(Folder & "\mix.wma", 2)
        Assert.InRange(Peak(ReadWav(Folder & "\mix.wma"), 0.2, 0.8), 0.2, 1)
        ' The file dialog gives the encoder (and lame) a path of this system.
        ExportFromMenu(Path.Combine(Folder, "mix.mp3"), 3)
        Dim Mp3() As Byte = File.ReadAllBytes(Folder & "\mix.mp3")
        Assert.True(Mp3.Length > 1000, Mp3.Length & " " & String.Join("|", Messages))
        ' An ID3 tag or an MPEG frame header.
        Assert.True((Mp3(0) = &H49 AndAlso Mp3(1) = &H44) OrElse (Mp3(0) = &HFF AndAlso (Mp3(1) And &HE0) = &HE0))
    End Sub
#End Region

End Class
