Imports System.Reflection
Imports AudioEngine
Imports Main

''' <summary>
''' Effects, VST instruments, export and video of the main window, through frmMain's own handlers on
''' a project made as the start menu makes it.
''' </summary>
<Collection(MainWindowFixture.Name)>
Public Class EffectExportVideoTests

    Private ReadOnly Fx As MainWindowFixture
    ''' <summary>
    ''' Cached from the fixture after NewProject, so every helper and test reaches the window and
    ''' the project it now holds through this one reference.
    ''' </summary>
    Private ReadOnly Frm As frmMain
    Private ReadOnly Folder As String
    ''' <summary>Texts of the message boxes answered, in order.</summary>
    Private ReadOnly Messages As List(Of String)
    ''' <summary>What the next file dialog answers: a file name and the filter's position (1-based).</summary>
    Private FileAnswer As String, FileTypeAnswer As Integer = 1
    ''' <summary>What the next text input box answers.</summary>
    Private TextAnswer As String

    ''' <summary>Each test gets a new project; its windows are answered by AnswerForm.</summary>
    Public Sub New(ByVal Fx As MainWindowFixture)
        Me.Fx = Fx
        ' Reset runs before NewProject, so each test's project is created on a cleared fixture
        ' rather than on whatever state an earlier test in the collection left.
        Fx.Reset()
        Fx.NewProject("fx")
        ' Set before any test body runs, so every window the code under test opens is passed to
        ' AnswerForm. Tests steer its replies only through FileAnswer, FileTypeAnswer and
        ' TextAnswer.
        Fx.Answer = AddressOf AnswerForm
        Frm = Fx.Frm
        Folder = Fx.Folder
        Messages = Fx.Messages
    End Sub

    ''' <summary>
    ''' File dialogs and input boxes with the answers set, the export window with "Export audio".
    ''' </summary>
    Private Sub AnswerForm(ByVal F As Form)
        ' OfType on F.Controls looks only at the form's direct children, so a button nested inside
        ' a panel would not be in this list.
        Dim Buttons As List(Of Button) = F.Controls.OfType(Of Button)().ToList()
        ' Forms are matched by the simple name of their runtime type, so the file dialog and the
        ' export window are recognised without referencing their types.
        Select Case F.GetType().Name
            Case "DialogForm"
                ' In the file dialog, the first combo box is taken as the filter list and the
                ' second as the file-name box.
                Dim Combos = F.Controls.OfType(Of ComboBox)().ToList()
                ' FileTypeAnswer is 1-based: ExportFromMenu with Type 3 sets it to 3, which
                ' selects index 2.
                Combos(0).SelectedIndex = FileTypeAnswer - 1
                Combos(1).Text = FileAnswer
                Buttons.First(Function(b) b.Text = "Save").PerformClick()
            Case "frmEAMExport"
                MainWindowFixture.Find(Of Button)(F, "btnExpAudio").PerformClick()
            Case Else
                ' Any other form is answered only when a text answer is set and the form has a
                ' text box. Otherwise it gets no reply, so an effect editor, for example, is left
                ' as it opened.
                If TextAnswer IsNot Nothing AndAlso F.Controls.OfType(Of TextBox)().Any() Then
                    F.Controls.OfType(Of TextBox)().First().Text = TextAnswer
                    ' Ampersands are removed before comparing, so a caption with a mnemonic such
                    ' as &OK still matches.
                    Buttons.First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Selecting the channel is a side effect that later steps rely on. Handlers that act on the
    ''' selected channel, such as the insert menu and the channel tab, then act on this one.
    ''' </summary>
    Private Function Chn(ByVal Index As Integer) As Main.AudioChannel
        Dim C As Main.AudioChannel = Frm.Project.AudioChannels(Index)
        C.Selected = True
        Return C
    End Function

    ''' <summary>A control of the window (its WithEvents property).</summary>
    Private Function Ctl(Of T)(ByVal Name As String) As T
        ' The control is read by its field name, so a renamed control in the window fails here
        ' rather than at compile time.
        Return MainWindowFixture.Field(Of T)(Frm, Name)
    End Function

    Private Function BuiltIns(ByVal C As Main.AudioChannel) As String()
        ' Lists the loaded effects in FXList order, each by its lower-cased dllPath. Built-in
        ' effects appear as gf: names, which the tests compare against.
        Return C.AudioEngineChannel.FXList.Select(Function(fx) LCase(fx.Info.dllPath)).ToArray()
    End Function

    ''' <summary>
    ''' A context menu as the program shows it (Show opens it over the owner form); a click on
    ''' Folder > Item comes through the window's message queue while the menu is open.
    ''' </summary>
    Private Sub PickFromMenu(ByVal Shown As ContextMenu, ByVal Item As String, ByVal Show As Action(Of Form))
        ' A separate form owns the menu, so it opens over a window other than the main one. The
        ' form is closed once Show returns.
        Dim Owner As New Form
        Owner.Show()
        ' Show does not return while the context menu is being tracked, so the click has to come
        ' from another thread. That thread waits half a second for the menu to open, then moves
        ' the work onto the owner's thread with BeginInvoke.
        Dim Clicker As New Threading.Thread(Sub()
                                                 Threading.Thread.Sleep(500)
                                                 Owner.BeginInvoke(CType(Sub()
                                                                             ' The item is looked for one level down, among the
                                                                             ' submenus of the top-level items, matching the
                                                                             ' Folder > Item layout. First throws if no item has
                                                                             ' that text.
                                                                             Dim Found As MenuItem = Shown.MenuItems.Cast(Of MenuItem)().SelectMany(Function(m) m.MenuItems.Cast(Of MenuItem)()).First(Function(m) m.Text = Item)
                                                                             Found.PerformClick()
                                                                             ' Tracker is read through reflection because it is
                                                                             ' not public. Calling its Deactivate after the click
                                                                             ' ends the menu's tracking, so Show can return.
                                                                             Dim Tracker As Object = GetType(Menu).GetProperty("Tracker", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Shown)
                                                                             Tracker.GetType().GetMethod("Deactivate", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Tracker, Nothing)
                                                                         End Sub, MethodInvoker))
                                             End Sub)
        ' The thread is started before Show, because Show only returns after the thread's click
        ' has closed the menu.
        Clicker.Start()
        Show(Owner)
        Owner.Close()
    End Sub

    Private Sub PickFromInsertMenu(ByVal C As Main.AudioChannel, ByVal Item As String)
        PickFromMenu(VSTManager.VstFXContextMenu, Item, Sub(Owner) C.ShowInsertWorkAreaContextMenu(Owner, 10, 10))
    End Sub

    ''' <summary>Seconds of a 440 Hz tone at half scale, 16-bit stereo at 44100 Hz, on the first channel at beat 0.</summary>
    Private Sub AddTone(ByVal Seconds As Double)
        ' The shared tone file is rewritten at the requested length before it is added, so the
        ' event's length follows Seconds.
        MainWindowFixture.WriteTone(Fx.Tone, Seconds)
        Dim ID As Long = Frm.Project.AudioChannels(0).ID
        ' Locked around the insertion, as the start menu does.
        Frm.Project.AudioChannel(ID).AudioEngineEvents.LockEventList()
        Frm.Project.Edit.Events.AddAudioEvent(ID, 0, New AudioFileInfo(Fx.Tone), False)
        Frm.Project.AudioChannel(ID).AudioEngineEvents.UnLockEventList()
    End Sub

    ''' <summary>The first channel of a 16-bit or float WAV file, scaled to -1..1.</summary>
    Private Shared Function ReadWav(ByVal FileName As String) As Single()
        Using R As New BinaryReader(File.OpenRead(FileName))
            ' Skips the 12-byte RIFF header (chunk id, size and WAVE tag), then walks the chunks
            ' one by one until it reaches data.
            R.ReadBytes(12)
            Dim Format, Channels, Bits As Integer
            Do
                Dim Id As New String(R.ReadChars(4)), Size As Integer = R.ReadInt32()
                If Id = "fmt " Then
                    Dim Fmt() As Byte = R.ReadBytes(Size)
                    ' These are the standard fmt chunk offsets: format tag at 0, channel count at
                    ' 2 and bits per sample at 14.
                    Format = BitConverter.ToInt16(Fmt, 0) : Channels = BitConverter.ToInt16(Fmt, 2) : Bits = BitConverter.ToInt16(Fmt, 14)
                ElseIf Id = "data" Then
                    Dim Data() As Byte = R.ReadBytes(Size)
                    ' Frame is the byte count of one sample frame. For 16-bit stereo it is 2 * 16
                    ' \ 8 = 4 bytes.
                    Dim Frame As Integer = Channels * Bits \ 8
                    ' Only the first sample of each frame is read, which gives the first channel.
                    ' Format 3 is IEEE float and is taken as is. Anything else is read as 16-bit
                    ' and divided by 32768, so -32768 maps to -1.0.
                    Return Enumerable.Range(0, Data.Length \ Frame).Select(Function(I) If(Format = 3, BitConverter.ToSingle(Data, I * Frame), BitConverter.ToInt16(Data, I * Frame) / 32768.0F)).ToArray()
                Else
                    ' Any other chunk, such as LIST, is skipped by its stated size.
                    R.ReadBytes(Size)
                End If
            Loop
        End Using
    End Function

    Private Shared Function Peak(ByVal Samples() As Single, ByVal FromSec As Double, ByVal ToSec As Double) As Single
        ' Works on sample indices at 44100 per second. For example, 0.5 to 1.5 seconds skips 22050
        ' samples and takes 44100. Max throws on an empty range, so the window must lie inside the
        ' file.
        Return Samples.Skip(CInt(FromSec * 44100)).Take(CInt((ToSec - FromSec) * 44100)).Select(Function(S) Math.Abs(S)).Max()
    End Function

    ''' <summary>Project > Export... > Export audio, saving as FileName with the dialog's filter at Type.</summary>
    Private Sub ExportFromMenu(ByVal FileName As String, ByVal Type As Integer)
        ' Both answers are set before the click because the dialog opens modally inside
        ' PerformClick, and AnswerForm reads them at that moment.
        FileAnswer = FileName
        FileTypeAnswer = Type
        ' AnswerForm first picks Export audio in the export window and then fills the file dialog
        ' that follows.
        Ctl(Of ToolStripMenuItem)("mnuExportTo").PerformClick()
    End Sub

#Region "Effects"
    <Fact>
    Public Sub QuickEffectPanel_LoadsTheBuiltInEffect_CustomOpensItsEditor_OffRemovesIt()
        Fx.Run(Sub()
                   Dim C = Chn(0)
                   Dim Panel As GFEffectPanel = Ctl(Of GFEffectPanel)("GfEffectPanel3")
                   ' Calls the window's own handler with the third panel as sender. Button 0 loads
                   ' gf:delay, button 3 opens the loaded effect's editor and button 4 removes it,
                   ' leaving no button selected.
                   Fx.Handler("GfEffectPanel1_ButtonClicked", Panel, 0)
                   Assert.Equal(New String() {"gf:delay"}, BuiltIns(C))
                   Assert.Empty(Messages)
                   Fx.Handler("GfEffectPanel1_ButtonClicked", Panel, 3)
                   ' Single also checks that the editor button loaded no second effect.
                   Dim Editor As Form = C.AudioEngineChannel.FXList.Single().EditorForm
                   Assert.True(Editor IsNot Nothing AndAlso Editor.Visible)
                   Fx.Handler("GfEffectPanel1_ButtonClicked", Panel, 4)
                   Assert.Empty(C.AudioEngineChannel.FXList)
                   Assert.Equal(-1, Panel.SelectedButtonIndex)
               End Sub)
    End Sub

    <Fact>
    Public Sub EqAndNoiseGateButtons_LoadAndRemoveTheirBuiltIns_UndoRestores()
        Fx.Run(Sub()
                   Dim C = Chn(0)
                   Ctl(Of RadioButton)("EQButton2").PerformClick()
                   Ctl(Of RadioButton)("NoiseGateButton2").PerformClick()
                   ' Sorted because only which effects are loaded is checked, not their order in
                   ' FXList.
                   Assert.Equal(New String() {"gf:graphic eq", "gf:noise gate"}, BuiltIns(C).OrderBy(Function(s) s).ToArray())
                   Ctl(Of RadioButton)("EQButton1").PerformClick()
                   Assert.Equal(New String() {"gf:noise gate"}, BuiltIns(C))
                   ' One undo step brings back the EQ that EQButton1 removed, so the count returns
                   ' to two.
                   Frm.Project.Undo.DoUndo()
                   Assert.Equal(2, Frm.Project.AudioChannels(0).AudioEngineChannel.FXList.Count)
                   Assert.Empty(Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub QuickPresets_LoadTheirSettings_TheChannelTabShowsThemAgain()
        Fx.Run(Sub()
                   Dim C = Chn(0)
                   Ctl(Of RadioButton)("EQButton5").PerformClick()
                   Fx.Handler("GfEffectPanel1_ButtonClicked", Ctl(Of GFEffectPanel)("GfEffectPanel1"), 2)
                   Dim Compressor As VSTFx = C.AudioEngineChannel.FXList.Single(Function(fx) LCase(fx.Info.dllPath) = "gf:compressor")
                   ' A new Compressor at 44100 Hz supplies the default value; parameter 2 must
                   ' differ from it, showing that the preset changed it.
                   Dim Fresh As VSTFx = DrateRix.FxList.GetNewFxObj("Compressor", 44100, Nothing)
                   Assert.NotEqual(Fresh.Program_GetParamValue(2), Compressor.Program_GetParamValue(2))
                   ' Moving the tab to channel 1 and back makes it read channel 0's effects again,
                   ' so the checks below test that read and not leftover control state.
                   Frm.UpdateChannelTab(Chn(1).ID)
                   Frm.UpdateChannelTab(Chn(0).ID)
                   Assert.True(Ctl(Of RadioButton)("EQButton5").Checked)
                   Assert.Equal(2, Ctl(Of GFEffectPanel)("GfEffectPanel1").SelectedButtonIndex)
               End Sub)
    End Sub

    <Fact>
    Public Sub InsertMenu_AddsTheBuiltInEffectAndOpensItsEditor()
        Fx.Run(Sub()
                   Dim C = Chn(1)
                   ' Reverb is picked inside a submenu of the insert context menu, as PickFromMenu
                   ' expects.
                   PickFromInsertMenu(C, "Reverb")
                   Dim Effect As VSTFx = C.AudioEngineChannel.FXList.Single()
                   Assert.Equal("gf:reverb", LCase(Effect.Info.dllPath))
                   Assert.True(Effect.EditorForm IsNot Nothing AndAlso Effect.EditorForm.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub SavedProject_ReloadsItsBuiltInEffectsWithTheirSettings()
        Fx.Run(Sub()
                   Dim C = Chn(0)
                   Fx.Handler("GfEffectPanel1_ButtonClicked", Ctl(Of GFEffectPanel)("GfEffectPanel3"), 0)
                   C.AudioEngineChannel.FXList(0).Program_SetParameter(2, 0.75)
                   Assert.True(SaveFileManager.SaveProject(Frm.Project, False))
                   ' The constructor named the project fx, so this is the file SaveProject just
                   ' wrote. The load builds a separate project rather than reusing the open one.
                   Dim Loaded As ProjectClass = SaveFileManager.LoadProject(Folder & "\fx.eamixer")
                   Dim Effect As VSTFx = Loaded.AudioChannels(0).AudioEngineChannel.FXList.Single()
                   Assert.Equal("gf:delay", LCase(Effect.Info.dllPath))
                   Assert.Equal(0.75, Effect.Program_GetParamValue(2), 3)
                   Assert.Empty(Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub EffectTemplate_SavedFromOneChannel_LoadsOnAnother()
        Fx.Run(Sub()
                   Dim First = Chn(0)
                   Fx.Handler("GfEffectPanel1_ButtonClicked", Ctl(Of GFEffectPanel)("GfEffectPanel1"), 0)
                   First.AudioEngineChannel.FXList(0).Program_SetParameter(1, 0.25)
                   ' A GUID name under a tests subfolder keeps each run's template distinct. The
                   ' tree later shows it as a tests node containing the file name.
                   Dim Name As String = "tests\fx " & Guid.NewGuid().ToString("N")
                   TextAnswer = Name
                   ' The save handler asks for a name in an input box, which AnswerForm fills with
                   ' TextAnswer.
                   Fx.Handler("btnSaveEffects_Click", Ctl(Of Button)("btnSaveEffects"), EventArgs.Empty)
                   Assert.True(File.Exists(Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\" & Name & ".xml", False)))

                   Dim Other = Chn(1)
                   Dim Tree As TreeView = Ctl(Of TreeView)("FxTreeView")
                   Tree.SelectedNode = Tree.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "tests").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = Path.GetFileName(Name))
                   ' The double-click handler loads the selected template onto the channel now
                   ' selected, which is Other.
                   Fx.Handler("FxTreeView_DoubleClick", Tree, EventArgs.Empty)
                   Assert.Equal(New String() {"gf:compressor"}, BuiltIns(Other))
                   Assert.Equal(0.25, Other.AudioEngineChannel.FXList(0).Program_GetParamValue(1), 3)
                   ' The whole tests template folder is deleted, but only after the asserts pass.
                   ' A failing assert leaves it in place.
                   Directory.Delete(Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\tests", False), True)
               End Sub)
    End Sub
#End Region

#Region "VST instruments"
    <Fact>
    Public Sub Instruments_NoDllLoads_ListAndCurrentInstrumentStayEmpty()
        Fx.Run(Sub()
                   ' A DLL in the VST folder that does not load here is found, but listed as invalid and not
                   ' as an instrument, so Instruments > Load offers nothing, as on a machine without one.
                   Dim VstFolder As String = Folder & "\vst"
                   Directory.CreateDirectory(VstFolder)
                   File.WriteAllBytes(VstFolder & "\synth.dll", New Byte(99) {})
                   Dim Dll As String = Directory.GetFiles(VstFolder).Single()
                   ' The folder is on the VST path only for this scan, and Finally removes it even
                   ' if the scan throws.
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
                   ' Scanning again without the test folder rebuilds the VST list from the
                   ' remaining paths for later tests.
                   VSTManager.ScanVSTs()
               End Sub)
    End Sub
#End Region

#Region "Export"
    <Fact>
    Public Sub ExportMenu_WritesTheWavMixdown_SilencedEvery15Seconds()
        Fx.Run(Sub()
                   ' The tone must run past 15 seconds so the export reaches the first muted
                   ' stretch and sound after it.
                   AddTone(16.5)
                   Dim Target As String = Folder & "\mix.wav"
                   ExportFromMenu(Target, 1)
                   Assert.Contains(Messages, Function(m) m.Contains("muted every 15 seconds"))
                   Assert.Contains(Messages, Function(m) m.Contains("Done"))
                   Dim Mix() As Single = ReadWav(Target)
                   Assert.InRange(Mix.Length / 44100.0, 16.4, 17.5)
                   ' The tone is at half scale, so its peak is about 0.5, well inside 0.2 to 1.
                   Assert.InRange(Peak(Mix, 1, 2), 0.2, 1)
                   ' The unregistered version's silencing.
                   Assert.Equal(0, Peak(Mix, 15.1, 15.3))
                   ' Sound comes back after the muted stretch, which shows that only a short span
                   ' is silenced.
                   Assert.InRange(Peak(Mix, 16, 16.4), 0.2, 1)
               End Sub)
    End Sub

    <Fact>
    Public Sub EffectEditor_ChangesTheExportedSound()
        Fx.Run(Sub()
                   AddTone(2)
                   ' This export, made before any effect is added, is the reference the wet export
                   ' is compared with.
                   ExportFromMenu(Folder & "\dry.wav", 1)
                   Dim C = Chn(0)
                   PickFromInsertMenu(C, "Delay")
                   Dim Effect As VSTFx = C.AudioEngineChannel.FXList.Single()
                   ' The editor's two mix knobs turned to their top, each dragged upwards as a user does.
                   Dim Knobs As Control = MainWindowFixture.Find(Of Control)(Effect.EditorForm, "GfControlContainer1")
                   ' The knobs titled Mix are collected with ToList before the loop, so the drags
                   ' below run over a fixed list.
                   For Each Mix As GUIControls.GFControlClass In CType(Knobs, GUIControls.GFControlContainer).ChildControls.OfType(Of GUIControls.GFPotParameter)().Where(Function(k) k.Title = "Mix").ToList()
                       Dim X As Integer = Mix.Rect.X + Mix.Rect.Width \ 2, Y As Integer = Mix.Rect.Y + Mix.Rect.Height \ 2
                       ' Calls the non-public Control.OnMouse methods on the container, at the
                       ' knob's centre X and the given Y, as a real mouse event would.
                       Dim Raise = Sub(E As String, B As MouseButtons, At As Integer) GetType(Control).GetMethod("On" & E, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Knobs, New Object() {New MouseEventArgs(B, 1, X, At, 0)})
                       Raise("MouseMove", MouseButtons.None, Y)
                       Raise("MouseDown", MouseButtons.Left, Y)
                       ' A 200-pixel drag upward, which the checks below confirm has moved
                       ' parameters 2 and 5 to 1.0.
                       Raise("MouseMove", MouseButtons.Left, Y - 200)
                       Raise("MouseUp", MouseButtons.Left, Y - 200)
                   Next
                   Assert.Equal(1.0, Effect.Program_GetParamValue(2), 3)
                   Assert.Equal(1.0, Effect.Program_GetParamValue(5), 3)
                   ExportFromMenu(Folder & "\wet.wav", 1)
                   Dim Dry() As Single = ReadWav(Folder & "\dry.wav"), Wet() As Single = ReadWav(Folder & "\wet.wav")
                   ' Both peaks are taken between 0.5 and 1.5 seconds, inside the 2-second tone. A
                   ' difference above 0.01 counts as a changed sound, and the message shows both
                   ' values.
                   Assert.True(Math.Abs(Peak(Dry, 0.5, 1.5) - Peak(Wet, 0.5, 1.5)) > 0.01, "dry " & Peak(Dry, 0.5, 1.5) & " wet " & Peak(Wet, 0.5, 1.5))
               End Sub)
    End Sub

    <Fact>
    Public Sub AuxMenu_InsertsASendThatFeedsTheAux()
        Fx.Run(Sub()
                   AddTone(2)
                   ExportFromMenu(Folder & "\dry.wav", 1)
                   Ctl(Of ToolStripMenuItem)("mnuAddAuxiliar").PerformClick()
                   Dim Aux = Frm.Project.AudioChannels.Single(Function(a) a.Type = Main.AudioChannel.AudioChannelType.Aux)
                   Dim C = Chn(0)
                   ' The aux's context menu is read from Project.Audio by field name, and the aux
                   ' is picked by its channel name in a submenu.
                   PickFromMenu(MainWindowFixture.Field(Of ContextMenu)(Frm.Project.Audio, "AuxWorkAreaContextMenu"), Aux.ChannelName, Sub(Owner) C.ShowAuxWorkAreaContextMenu(Owner, 10, 10))
                   Assert.Equal(Aux.ID, C.Sends.Single().AuxID)
                   ExportFromMenu(Folder & "\sent.wav", 1)
                   ' The aux mixes the channel in a second time, at the send's 0 dB.
                   Dim Dry() As Single = ReadWav(Folder & "\dry.wav"), Sent() As Single = ReadWav(Folder & "\sent.wav")
                   ' The channel is heard directly and again through the aux, so a dry peak of
                   ' about 0.5 becomes about 1.0, a ratio near 2.
                   Assert.InRange(Peak(Sent, 0.5, 1.5) / Peak(Dry, 0.5, 1.5), 1.9, 2.1)
               End Sub)
    End Sub

    <Fact>
    Public Sub ExportMenu_WmaAndMp3_OfferedAndEncoded()
        Fx.Run(Sub()
                   ' MP3 is offered: the encoder named by the MPEEncoder setting and lame are both here.
                   Assert.Equal("{AppEXE}\MP3Encoder.exe", Fx.Shipped("MPEEncoder"))
                   Assert.True(GFEnvironment.IsLAMEPresent())
                   AddTone(1)
                   ' Filter position 2 is the WMA choice. The result is read back with ReadWav, so
                   ' this test relies on the written file having the WAV chunk layout.
                   ExportFromMenu(Folder & "\mix.wma", 2)
                   Assert.InRange(Peak(ReadWav(Folder & "\mix.wma"), 0.2, 0.8), 0.2, 1)
                   ' The file dialog gives the encoder (and lame) a path of this system.
                   Messages.Clear()
                   ExportFromMenu(Path.Combine(Folder, "mix.mp3"), 3)
                   Assert.Contains(Messages, Function(m) m.Contains("Done"))
                   Dim Mp3() As Byte = File.ReadAllBytes(Folder & "\mix.mp3")
                   ' More than 1000 bytes means the encoder wrote real output; on failure the
                   ' message shows the size and every message box text.
                   Assert.True(Mp3.Length > 1000, Mp3.Length & " " & String.Join("|", Messages))
                   ' An ID3 tag or an MPEG frame header.
                   Assert.True((Mp3(0) = &H49 AndAlso Mp3(1) = &H44) OrElse (Mp3(0) = &HFF AndAlso (Mp3(1) And &HE0) = &HE0))
               End Sub)
    End Sub
#End Region

End Class
