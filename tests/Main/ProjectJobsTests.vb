Imports System.Reflection
Imports System.Threading
Imports AudioEngine
Imports Main

''' <summary>
''' Jobs 1, 2, 3 and 14 from the main window: new project from the start menu, open and save,
''' an older project converted, and the Project tools, Options and Help menus.
''' </summary>
<Collection(MainWindowFixture.Name)>
Public Class ProjectJobsTests

    ''' <summary>
    ''' The one main window shared by the collection; xUnit builds this class anew for each Fact, so
    ''' the constructor's Reset gives every test a new Folder and Tone, no leftover answers or
    ''' messages, and only the main window and track editor open.
    ''' </summary>
    Private ReadOnly Fx As MainWindowFixture

    Public Sub New(ByVal Fx As MainWindowFixture)
        Me.Fx = Fx
        Fx.Reset()
    End Sub

    ''' <summary>Each channel in order: name, type, mix, events, effects and automation.</summary>
    Private Shared Function Describe(ByVal P As ProjectClass) As String()
        ' Each channel ID maps to one line joined by " | ", so two projects compare equal only
        ' when channel order and every listed value match; each channel is read through
        ' AudioChannel, and effects show as name=parameter 0, automation as its type with
        ' beat=value points.
        Return P.ChannelsOrder.Select(Function(ID As Long) As String
                                          Dim C As Main.AudioChannel = P.AudioChannel(ID)
                                          ' Only the file name of an event's path goes in, so a
                                          ' project read back from another folder, such as a Save
                                          ' as copy, still gives the same lines.
                                          Return String.Join(" | ", C.ChannelName, C.Type, C.IsMusicChannel, C.Volume, C.Pan, C.Mute,
                                              String.Join(",", C.AudioEngineEvents.EventsList.Select(Function(Ev) Ev.Title & "@" & Ev.BeatPos & " " & Path.GetFileName(Ev.FilePath))),
                                              String.Join(",", C.AudioEngineChannel.FXList.Select(Function(F) F.DisplayName & "=" & F.Program_GetParamValue(0))),
                                              String.Join(",", C.Automation.Select(Function(A) A.AutomationType.ToString() & ":" & String.Join(";", A.Points.Select(Function(Pt) Pt.BeatN & "=" & Pt.Value)))))
                                      End Function).ToArray()
    End Function

    ''' <summary>Project > New: fills the start menu as a user does and presses Create.</summary>
    Private Sub CreateFromStartMenu(ByVal Template As String, ByVal Name As String, Optional ByVal Check As Action(Of Form) = Nothing)
        ' The answer is set before the menu handler runs, and the fixture's timer passes it each
        ' newly shown window; any window that isn't the start menu is left as it is by this
        ' answer.
        Fx.Answer = Sub(Menu)
                        If TypeOf Menu IsNot frmEAMStartMenu Then Exit Sub
                        ' Check runs before the fields are filled, so it sees the values the menu
                        ' proposed itself.
                        If Check IsNot Nothing Then Check(Menu)
                        Dim Templates = MainWindowFixture.Find(Of ListBox)(Menu, "ListBox1")
                        ' IndexOf gives -1 for a template that isn't listed, which leaves no
                        ' template selected.
                        Templates.SelectedIndex = Templates.Items.IndexOf(Template)
                        MainWindowFixture.Find(Of TextBox)(Menu, "TextBox1").Text = Name
                        ' The folder is Fx.Folder joined with the project's name, which is where
                        ' the callers look for Name.eamixer afterwards.
                        MainWindowFixture.Find(Of TextBox)(Menu, "TextBox2").Text = Path.Combine(Fx.Folder, Name)
                        MainWindowFixture.Find(Of Button)(Menu, "btnCreateNew").PerformClick()
                    End Sub
        ' Handler goes through Run, so this returns only after the handler and the start menu it
        ' opens have finished, or fails after 60 seconds if a window stays open.
        Fx.Handler("NewToolStripMenuItem_Click")
    End Sub

    <Fact>
    Public Sub NewProject_StartMenuMakesFolderFileAndDefaultChannels_EmptyOrFromTemplate()
        ' The template setting is global to the process, so it is pointed at this test's own
        ' folder, letting the menu list only templates made here, and put back in Finally even
        ' when an assertion fails.
        Dim Templates As String = Path.Combine(Fx.Folder, "Projects")
        Directory.CreateDirectory(Templates)
        Dim Setting As String = GlobalSettings.ProjectsTemplatePath
        GlobalSettings.ProjectsTemplatePath = Templates
        Try
            NewProject_FromStartMenu(Templates)
        Finally
            GlobalSettings.ProjectsTemplatePath = Setting
        End Try
    End Sub

    Private Sub NewProject_FromStartMenu(ByVal Templates As String)
        ' The check runs on the menu as first shown, before CreateFromStartMenu overwrites its
        ' name and folder.
        CreateFromStartMenu("2 Channels - No effects", "Song",
                            Sub(Menu)
                                ' The proposed folder is under My Documents, named after the project.
                                Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\Easy audio mixer 2\Project 1",
                                             MainWindowFixture.Find(Of TextBox)(Menu, "TextBox2").Text)
                                ' Typing a name that starts with a space renames that last folder, key after key.
                                MainWindowFixture.Find(Of TextBox)(Menu, "TextBox1").Text = " Mi"
                                ' Each Text assignment raises the box's change event once,
                                ' standing for one key press, so the second one acts on the folder
                                ' name the first already changed.
                                MainWindowFixture.Find(Of TextBox)(Menu, "TextBox1").Text = " Mix"
                                ' Separators are made uniform before comparing, so only the folder
                                ' names matter.
                                Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "/Easy audio mixer 2/Mix",
                                             MainWindowFixture.Find(Of TextBox)(Menu, "TextBox2").Text.Replace("\", "/"))
                            End Sub)
        ' Song is the folder CreateFromStartMenu typed into TextBox2; the file and its Audio and
        ' undo folders are expected inside it.
        Dim Song As String = Path.Combine(Fx.Folder, "Song")
        Assert.True(File.Exists(Path.Combine(Song, "Song.eamixer")))
        Assert.True(Directory.Exists(Path.Combine(Song, "Audio")))
        Assert.True(Directory.Exists(Path.Combine(Song, "undo")))
        Assert.Equal("Song.eamixer", Fx.Frm.Project.FileName)
        ' The track editor must show the same project object as the main window, not another one.
        Assert.Same(Fx.Frm.Project, Fx.Frm.TrackEditor.Project)
        ' The channels this template gives, in channel order.
        Assert.Equal(New String() {"Channel 1", "Music 1", "Main 1"}, Fx.Frm.Project.ChannelsOrder.Select(Function(ID) Fx.Frm.Project.AudioChannel(ID).ChannelName).ToArray())

        ' A template is a folder of the Projects folder holding a project of its own name.
        Fx.Run(Sub()
                   ' Renaming the first channel marks this project, so a project made from the
                   ' template can be told apart from one made from the empty template.
                   Fx.Frm.Project.AudioChannel(Fx.Frm.Project.ChannelsOrder(0)).ChannelName = "Voice"
                   ' The rename is written to Song.eamixer before the folder is copied below.
                   Assert.True(SaveFileManager.SaveProject(Fx.Frm.Project, False))
               End Sub)
        Dim Podcast As String = Path.Combine(Templates, "Podcast")
        My.Computer.FileSystem.CopyDirectory(Song, Podcast)
        File.Move(Path.Combine(Podcast, "Song.eamixer"), Path.Combine(Podcast, "Podcast.eamixer"))
        ' The effect data folder carries the project's name as well, so it is renamed together
        ' with the file.
        Directory.Move(Path.Combine(Podcast, "FxData", "Song"), Path.Combine(Podcast, "FxData", "Podcast"))

        ' The new folder is listed under its folder name; the project made from it is called Show.
        CreateFromStartMenu("Podcast", "Show")
        Dim Show As String = Path.Combine(Fx.Folder, "Show")
        Assert.True(File.Exists(Path.Combine(Show, "Show.eamixer")))
        ' Creating from a template renames both the file and the effect data folder to the new
        ' name, and no file keeps the template's name.
        Assert.False(File.Exists(Path.Combine(Show, "Podcast.eamixer")))
        Assert.True(Directory.Exists(Path.Combine(Show, "FxData", "Show")))
        Assert.Equal("Show.eamixer", Fx.Frm.Project.FileName)
        ' MainPath goes through GetFullPath before the comparison, so only the folder it names is
        ' compared.
        Assert.Equal(Show, Path.GetFullPath(Fx.Frm.Project.Paths.MainPath))
        ' The renamed first channel carried over from the template; the other two keep their
        ' default names.
        Assert.Equal(New String() {"Voice", "Music 1", "Main 1"}, Fx.Frm.Project.ChannelsOrder.Select(Function(ID) Fx.Frm.Project.AudioChannel(ID).ChannelName).ToArray())
    End Sub

    <Fact>
    Public Sub SaveThenEachOpen_ReadsBackChannelsEventsEffectsAndAutomation()
        Dim Mix As String = Path.Combine(Fx.Folder, "Mix", "Mix.eamixer")
        Dim Saved() As String = Nothing
        Fx.Run(Sub()
                   Assert.True(Fx.Frm.CreateNewProject(Mix, True))
                   Dim P As ProjectClass = Fx.Frm.Project
                   ' The music channel's event list is locked while the tone is added at beat 2
                   ' and unlocked after; the event's title then shows in Describe as Intro@2.
                   Dim Music As Main.AudioChannel = P.AudioChannels.First(Function(c) c.IsMusicChannel)
                   Music.AudioEngineEvents.LockEventList()
                   P.Edit.Events.AddAudioEvent(Music.ID, 2, New AudioFileInfo(Fx.Tone), True).Title = "Intro"
                   Music.AudioEngineEvents.UnLockEventList()
                   Music.Volume = -3
                   Music.Pan = 0.25
                   Music.Mute = True
                   ' The effect named gf:Reverb is made at the engine's sample rate; parameter 0
                   ' set to 0.75 is what Describe reads, so the saved file must keep that value.
                   Dim Reverb As VSTFx = VSTManager.GetVSTObj("gf:Reverb", AE.SampleRate, P.AudioEngine.MidiClock)
                   Assert.True(Reverb.LoadVST("gf:Reverb"))
                   Reverb.Program_SetParameter(0, 0.75)
                   Music.AddVstToChannel(Reverb, "gf:Reverb", False)
                   ' IDCounter supplies the automation's IDs and each point's ID; the loop adds
                   ' volume points at beat 1 with 0.1 and beat 5 with 0.5, from Beat / 10.
                   Dim Auto As New AutomationClass(P.IDCounter, P.IDCounter)
                   Auto.AutomationType = AutomationClass.AutomationType_ENUM.Volume
                   Auto.DestinationID = Music.ID
                   For Each Beat As Integer In {1, 5}
                       Auto.Points.Add(New AutomationClass.AutomationPointClass With {.ID = P.IDCounter, .BeatN = Beat, .Value = Beat / 10})
                   Next
                   Music.Automation.Add(Auto)
                   ' The snapshot is taken on the window thread after every edit, and each
                   ' reopening below must give exactly these lines.
                   Saved = Describe(P)
               End Sub)
        Fx.Handler("btnSave_Click")
        ' The event's file was copied into the project, and the effect's settings kept beside it.
        Assert.True(File.Exists(Path.Combine(Fx.Folder, "Mix", "Audio", "tone.wav")))
        ' The effect settings land in a folder named after the project under FxData.
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(Fx.Folder, "Mix", "FxData", "Mix")))
        Assert.Contains("Reverb", Saved(1))
        ' Besides the two added points, the assertion expects points at beats -1 and 0, both 0.5,
        ' ahead of them, so the channel holds four points in beat order.
        Assert.Contains("Volume:-1=0.5;0=0.5;1=0.1;5=0.5", Saved(1))

        ' The start menu's recent list.
        Dim Before As ProjectClass = Fx.Frm.Project
        ' (Shown without its modal loop: Mono closes no window while another thread's modal window,
        ' such as a start menu left by an earlier test, is open.)
        Fx.Run(Sub()
                   ' A fresh start menu; its recent list is expected to hold an entry that begins
                   ' with Mix, three spaces and a bracket for the project just saved.
                   Dim Menu As New frmEAMStartMenu
                   Menu.Show()
                   Dim Recent = MainWindowFixture.Find(Of ListBox)(Menu, "ListBox2")
                   Recent.SelectedItem = Recent.Items.Cast(Of Object)().First(Function(i) i.ToString().StartsWith("Mix   ("))
                   ' OnDoubleClick is protected on Control, so reflection raises the list's
                   ' DoubleClick as a user's double click would, and the menu opens the selected
                   ' project.
                   GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Recent, New Object() {EventArgs.Empty})
               End Sub)
        ' A different project object shows the file was read again instead of the open project
        ' being kept.
        Assert.NotSame(Before, Fx.Frm.Project)
        Assert.Equal(Saved, Describe(Fx.Frm.Project))

        ' Project > Recent: each item's text is the file it opens.
        Before = Fx.Frm.Project
        ' A menu item is made on the spot whose text is the first recent file, the one just
        ' opened, because the handler opens the file its item's text names.
        Fx.Run(Sub() Fx.Frm.MRUItem_Click(New ToolStripMenuItem(GlobalSettings.MRUList.Files(0)), EventArgs.Empty))
        Assert.NotSame(Before, Fx.Frm.Project)
        Assert.Equal(Saved, Describe(Fx.Frm.Project))

        ' Project > Open, through its file dialog.
        Before = Fx.Frm.Project
        ' The dialog is found by its title and filled through FileDialog's private
        ' fileNameComboBox and openSaveButton, typing the path and pressing the button as a user
        ' would.
        Fx.Answer = Sub(F)
                        If F.Text <> "Open project" Then Exit Sub
                        Dim Dialog As Object = GetType(frmMain).GetProperty("OpenFileDialog1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Fx.Frm)
                        CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialog), ComboBox).Text = Mix
                        CType(GetType(FileDialog).GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialog), Button).PerformClick()
                    End Sub
        Fx.Handler("mnuOpen_Click")
        Assert.NotSame(Before, Fx.Frm.Project)
        Assert.Equal(Saved, Describe(Fx.Frm.Project))

        ' Project > Save as: a copy of the project folder under the new name, saved there.
        Fx.Answer = Sub(F)
                        ' TextBox1 takes the new name and TextBox2 the folder that will hold it,
                        ' so the copy goes to Folder\Mix copy.
                        If TypeOf F IsNot frmSaveAs Then Exit Sub
                        MainWindowFixture.Find(Of TextBox)(F, "TextBox1").Text = "Mix copy"
                        MainWindowFixture.Find(Of TextBox)(F, "TextBox2").Text = Fx.Folder
                        MainWindowFixture.Find(Of Button)(F, "OK_Button").PerformClick()
                    End Sub
        Fx.Handler("mnuSaveAs_Click")
        Dim Copy As String = Path.Combine(Fx.Folder, "Mix copy")
        Assert.Equal("Mix copy.eamixer", Fx.Frm.Project.FileName)
        Assert.True(File.Exists(Path.Combine(Copy, "Audio", "tone.wav")))
        ' The copy's effect data folder is renamed to the new name too.
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(Copy, "FxData", "Mix copy")))
        Fx.Run(Sub() Fx.Frm.LoadProject(Path.Combine(Copy, "Mix copy.eamixer")))
        Assert.Equal(Saved, Describe(Fx.Frm.Project))
        ' The event's path must lie inside the copy's own Audio folder, so the copy doesn't depend
        ' on the original's files.
        Assert.StartsWith(Path.Combine(Copy, "Audio"), Path.GetFullPath(Fx.Frm.Project.AudioChannels.First(Function(c) c.IsMusicChannel).AudioEngineEvents.EventsList(0).FilePath))
        ' The original stays as it was saved.
        Fx.Run(Sub() Fx.Frm.LoadProject(Mix))
        ' Saving as left the original file unchanged.
        Assert.Equal(Saved, Describe(Fx.Frm.Project))
    End Sub

    <Fact>
    Public Sub ProjectWithASubgroup_OpensAgain_OnlyTheInputChannelTakesTheDefaultInput()
        ' NewProject saves nothing yet; the file Folder\Groups.eamixer is written by the save
        ' below.
        Dim Saved As ProjectClass = Fx.NewProject("Groups")
        ' Adds one sub group channel to the default channels.
        Fx.Handler("mnuAddSubGroup_Click")
        Fx.Handler("btnSave_Click")
        ' The recording input that the program asked for at its start.
        Assert.NotEqual(-1L, Saved.Audio.GetInputDeviceID_by_Name(GlobalSettings.Engine.DefaultInput))
        ' Reopening the saved file builds a new project and connects each channel's inputs again.
        Fx.Run(Sub() Fx.Frm.LoadProject(Path.Combine(Fx.Folder, "Groups.eamixer")))
        Dim P As ProjectClass = Fx.Frm.Project
        Assert.NotSame(Saved, P)
        ' DeviceInputs counts the device inputs over every channel of one type, leaving out music
        ' channels; after reopening, the input channel is expected to hold one and the sub group
        ' none.
        Dim DeviceInputs = Function(Type As Main.AudioChannel.AudioChannelType) P.AudioChannels.Where(Function(C) C.Type = Type AndAlso Not C.IsMusicChannel).SelectMany(Function(C) C.AudioEngineChannel.Inputs.OfType(Of DeviceInput)()).Count()
        Assert.Equal(1, DeviceInputs(Main.AudioChannel.AudioChannelType.Input))
        Assert.Equal(0, DeviceInputs(Main.AudioChannel.AudioChannelType.SubGroup))
    End Sub

    ''' <summary>
    ''' A project of the first version: its file, in the XML its reader reads ("type: value"
    ''' elements, no empty elements), and the audio folder beside it.
    ''' </summary>
    Private Shared Sub WriteOldProject(ByVal FileName As String, ByVal Tone As String)
        ' The audio folder sits beside the file under the file's name followed by " - Audio
        ' files", and holds the clip as take.wav.
        Dim Audio As String = Path.Combine(Path.GetDirectoryName(FileName), Path.GetFileNameWithoutExtension(FileName) & " - Audio files")
        Directory.CreateDirectory(Audio)
        File.Copy(Tone, Path.Combine(Audio, "take.wav"))
        ' Channel builds one Channel_Class element with each value written as "type: value";
        ' TotalFx is 0 when Fx is empty and 1 otherwise.
        Dim Channel = Function(Title As String, Mode As Integer, Volume As Integer, Pan As Integer, Fx As String, Events As String) _
            "<Channel_Class><Title>str: " & Title & "</Title><Comment/><Volume>int: " & Volume & "</Volume><Pan>int: " & Pan & "</Pan>" &
            "<Mute>bool: false</Mute><ChannelMode>int: " & Mode & "</ChannelMode><FX><FX_ChainList><TotalN>int: 1</TotalN>" &
            "<FxChain item=""1""><FX_Chain_Class><TotalFx>int: " & If(Fx = "", 0, 1) & "</TotalFx>" & Fx & "</FX_Chain_Class></FxChain></FX_ChainList></FX>" &
            "<Events><ChannelDataClass>" & Events & "</ChannelDataClass></Events></Channel_Class>"
        ' A reverb with a reverb time of 2000; the flanger below stores a wet/dry mix of 30,
        ' checked later as 0.3.
        Dim Reverb As String = "<Fx item=""0""><Enabled>bool: true</Enabled><Data><Fx_Data_Class><FxType>str: Reverb</FxType>" &
            "<fReverbTime>float: 2000</fReverbTime></Fx_Data_Class></Data></Fx>"
        Dim Flanger As String = "<Fx item=""0""><Enabled>bool: true</Enabled><Data><Fx_Data_Class><FxType>str: Flanger</FxType>" &
            "<fFrecuency>float: 1</fFrecuency><fDelay>float: 2</fDelay><fWetDryMix>float: 30</fWetDryMix></Fx_Data_Class></Data></Fx>"
        ' One clip at TimePos 2000 ms, playing 0 to 1000 ms of take.wav; at 60 BPM 2000 ms is beat
        ' 2, giving Take 1@2.
        Dim Take As String = "<EventsA_Size>int: 0</EventsA_Size><EventData item=""0""><EventType>int: 0</EventType><TimePos>float: 2000</TimePos>" &
            "<EventOBJData><Event_Wave_Class><FilePath>str: take.wav</FilePath><Title>str: Take 1</Title><StartMS>float: 0</StartMS>" &
            "<EndMS>float: 1000</EndMS></Event_Wave_Class></EventOBJData></EventData>"
        ' The file holds the music channel Backing (mode 0, volume 50, pan 50, reverb, one clip)
        ' and the voice channel Vocals (mode 1, volume 100, pan 0, flanger, no clip), with no main
        ' channel.
        File.WriteAllText(FileName, "<?xml version=""1.0""?>" & vbCrLf & "<AudioProject><FileVersion>1.0</FileVersion><Data><ProjectFile_Class>" &
            "<Marks><MarkList_Class><TotalN>int: -1</TotalN></MarkList_Class></Marks>" &
            "<Metronome><Metronome_Class><wMetronome_TimeMs>int: 500</wMetronome_TimeMs></Metronome_Class></Metronome>" &
            "<MusicChannelArray_C>int: 1</MusicChannelArray_C><MusicChannel item=""0"">" & Channel("Backing", 0, 50, 50, Reverb, Take) & "</MusicChannel>" &
            "<VoiceChannelArray_C>int: 1</VoiceChannelArray_C><VoiceChannel item=""0"">" & Channel("Vocals", 1, 100, 0, Flanger, "<EventsA_Size>int: -1</EventsA_Size>") & "</VoiceChannel>" &
            "</ProjectFile_Class></Data></AudioProject>")
    End Sub

    <Fact>
    Public Sub OlderProject_IsConvertedIntoItsOwnFolderAndShown()
        ' The old file sits straight in the test's folder, not in a folder of its own.
        Dim Old As String = Path.Combine(Fx.Folder, "Old.audioproj")
        WriteOldProject(Old, Fx.Tone)
        ' What Project > Open does with the file it is given.
        Fx.Run(Sub() Fx.Frm.LoadProject(Old))
        ' The converted project is expected in a new folder beside the old file, both named after
        ' it.
        Dim Converted As String = Path.Combine(Fx.Folder, "Old", "Old.eamixer")
        ' The fixture answers the conversion's message box and keeps its text in Messages.
        Assert.Contains(Fx.Messages, Function(m) m.StartsWith("The project has been converted"))
        Assert.True(File.Exists(Converted))
        Assert.Equal("Old.eamixer", Fx.Frm.Project.FileName)
        Assert.Same(Fx.Frm.Project, Fx.Frm.TrackEditor.Project)
        Dim Shown() As String = Describe(Fx.Frm.Project)
        ' Two channels from the old file plus a main channel.
        Assert.Equal(3, Shown.Length)
        ' Music first; volume 50 % is -6 dB and pan 50 is half right; positions in ms become beats at 60 BPM.
        Assert.StartsWith("Backing | Input | True | -6 | 0.5 | False | Take 1@2 take.wav | Reverb=", Shown(0))
        ' Volume 100 gives 0 dB; Vocals has no clip, so its event part is empty between two
        ' separators.
        Assert.StartsWith("Vocals | Input | False | 0 | 0 | False |  | Flanger=", Shown(1))
        ' The flanger keeps its stored mix: 30 % is 0.3.
        Assert.Equal(0.3, Fx.Frm.Project.AudioChannel(Fx.Frm.Project.ChannelsOrder(1)).AudioEngineChannel.FXList(0).Program_GetParamValue(2), 4)
        ' The main channel, which the old file lacks, comes last.
        Assert.StartsWith("Main 1 | Main", Shown(2))
        ' The clip's file is copied into the new project.
        Assert.True(File.Exists(Path.Combine(Fx.Folder, "Old", "Audio", "take.wav")))
        ' It was saved in the new format: opening the new file shows the same project.
        Fx.Run(Sub() Fx.Frm.LoadProject(Converted))
        ' The same lines after reading the converted file show the conversion saved everything it
        ' shows.
        Assert.Equal(Shown, Describe(Fx.Frm.Project))
    End Sub

    <Fact>
    Public Sub CleanUp_SendsOnlyUnusedAudioFilesAway_AndClearsUndo()
        ' Used takes the path AddAudioEvent returns, so it names the tone's copy in the project's
        ' Audio folder.
        Dim Used As String = Nothing
        Dim Unused As String = Path.Combine(Fx.Folder, "Clean", "Audio", "unused.wav")
        Fx.Run(Sub()
                   Assert.True(Fx.Frm.CreateNewProject(Path.Combine(Fx.Folder, "Clean", "Clean.eamixer"), True))
                   Dim P As ProjectClass = Fx.Frm.Project
                   Dim ID As Long = P.ChannelsOrder(0)
                   P.AudioChannel(ID).AudioEngineEvents.LockEventList()
                   Used = P.Edit.Events.AddAudioEvent(ID, 0, New AudioFileInfo(Fx.Tone), True).FilePath
                   P.AudioChannel(ID).AudioEngineEvents.UnLockEventList()
                   ' An undo step is added so that the clean up's clearing of undo can be seen.
                   P.Undo.AddUndo(New UndoClass("add file", ID, UndoState.UndoStateTypeENUM.ChannelCopy, 0))
               End Sub)
        ' Copied straight into the Audio folder, this file is referred to by no event.
        File.Copy(Fx.Tone, Unused)
        ' Yes answers the clean up's message boxes, so it goes ahead.
        Fx.Reply = "Yes"
        Fx.Handler("mnuCleanUp_Click")
        Assert.Contains("Clean up complete !", Fx.Messages)
        Assert.True(File.Exists(Used))
        Assert.False(File.Exists(Unused))
        ' An empty caption means no undo step is left.
        Assert.Equal("", Fx.Frm.Project.Undo.UndoCaption)
        ' The main window must be enabled again and the clean up window gone once the work ends.
        Assert.True(Fx.Frm.Enabled)
        Assert.Empty(Application.OpenForms.OfType(Of frmCleanUp)().Where(Function(f) f.Visible))
    End Sub

    <Fact>
    Public Sub Configuration_ChosenDevicesAreKeptAcrossStarts()
        Dim EngineXml As String = Util.GetAbsolutePath("{CommonApplicationData}\Easy audio mixer 2\Settings\Engine.xml", True)
        ' The engine settings file is read first and written back in Finally, only when it existed
        ' before.
        Dim Kept As String = If(File.Exists(EngineXml), File.ReadAllText(EngineXml), Nothing)
        Dim Input As String = Nothing, Output As String = Nothing
        Try
            Fx.Answer = Sub(F)
                            If TypeOf F IsNot frmEAMConfig Then Exit Sub
                            Dim Inputs = MainWindowFixture.Find(Of ListBox)(F, "ListBox1")
                            ' The last input and the first output are chosen, and their names kept
                            ' for the comparison after reloading.
                            Inputs.SelectedIndex = Inputs.Items.Count - 1
                            Input = Inputs.SelectedItem.ToString()
                            Dim Outputs = MainWindowFixture.Find(Of ListBox)(F, "ListBox2")
                            Outputs.SelectedIndex = 0
                            Output = Outputs.SelectedItem.ToString()
                            MainWindowFixture.Find(Of Button)(F, "btnOK").PerformClick()
                        End Sub
            Fx.Handler("ConfigurationToolStripMenuItem_Click")
            Assert.NotNull(Output)
            ' What the window's closing keeps, and the next start reads.
            Fx.Run(Sub()
                       ' Saving, then replacing Engine with a new object and loading again, makes
                       ' the values below come from the file and not from memory.
                       Assert.True(GlobalSettings.SaveSettings())
                       GlobalSettings.Engine = New GlobalSettings.EngineSettings
                       Assert.True(GlobalSettings.LoadSettings())
                   End Sub)
            Assert.Equal(Input, GlobalSettings.Engine.DefaultInput)
            Assert.Equal(Output, GlobalSettings.Engine.WDM.DeviceName)
            ' The output is chosen from the WDM device names, and WDM is the mode expected after
            ' reloading.
            Assert.Equal(AE.DriverMode_Enum.WDM, GlobalSettings.Engine.AudioMode)
        Finally
            If Kept IsNot Nothing Then File.WriteAllText(EngineXml, Kept)
        End Try
    End Sub

    <Fact>
    Public Sub Help_StartsHelpViewerBesideMain_ThroughTheHelpAppSetting()
        ' The viewer must be built beside Main.exe, in the folder the setting will name.
        Dim Viewer As String = Path.Combine(Path.GetDirectoryName(GetType(frmMain).Assembly.Location), "HelpViewer.exe")
        Assert.True(File.Exists(Viewer), "HelpViewer.exe is built beside Main.exe")
        ' Running lists the numeric /proc entries (process IDs) whose command line holds the
        ' viewer's path; an entry that can't be read, such as one whose process has ended, counts
        ' as no match.
        Dim Running = Function() Directory.GetDirectories("/proc").Select(Function(d) Path.GetFileName(d)).Where(Function(d) d.All(AddressOf Char.IsDigit)).
                          Where(Function(d)
                                    Try
                                        Return File.ReadAllText("/proc/" & d & "/cmdline").Contains(Viewer)
                                    Catch ex As Exception
                                        Return False
                                    End Try
                                End Function).Select(Function(d) CInt(d)).ToList()
        ' Viewers already running are recorded so only one this test starts counts.
        Dim Earlier = Running()
        ' Here the program running is the test runner, so the setting names the folder that
        ' "{AppEXE}\HelpViewer.exe" names when Main.exe runs.
        Dim Settings As Object = MainWindowFixture.Settings
        Dim Setting As String = Settings("HelpApp")
        Assert.Equal("{AppEXE}\HelpViewer.exe", Setting)
        ' The setting is pointed at the real folder for the one call and put back in Finally.
        Settings("HelpApp") = Path.GetDirectoryName(Viewer) & "\HelpViewer.exe"
        Try
            Fx.Handler("mnuHelp_Click")
        Finally
            Settings("HelpApp") = Setting
        End Try
        Dim Started As New List(Of Integer)
        ' Polls up to 50 times at 100 ms, about five seconds, since the viewer starts as its own
        ' process.
        For i As Integer = 1 To 50
            Started = Running().Except(Earlier).ToList()
            If Started.Count > 0 Then Exit For
            Thread.Sleep(100)
        Next
        ' Exactly one new viewer process is expected.
        Assert.Single(Started)
        ' It finds its own libraries and keeps running.
        Thread.Sleep(4000)
        ' After four seconds the process must still be running; it is killed so it doesn't outlive
        ' the test.
        Dim Viewer_Process As Process = Process.GetProcessById(Started(0))
        Assert.False(Viewer_Process.HasExited)
        Viewer_Process.Kill()
    End Sub

    <Fact>
    Public Sub ShortcutsWebsiteBuyAndAbout()
        ' Shortcuts lists every shortcut key of the main menu.
        Dim Listed As New List(Of String)
        ' Every listed item's text is recorded before OK closes the window.
        Fx.Answer = Sub(F)
                        If TypeOf F IsNot frmShortCuts Then Exit Sub
                        For Each Item As ListViewItem In MainWindowFixture.Find(Of ListView)(F, "ListView1").Items
                            Listed.Add(Item.Text)
                        Next
                        MainWindowFixture.Find(Of Button)(F, "OK_Button").PerformClick()
                    End Sub
        Fx.Handler("mnuShortCuts_Click")
        Dim MenuKeys As New List(Of String)
        ' The program's own items: not the system menu that Windows Forms merges in for the maximized track editor.
        Dim Walk As Action(Of ToolStripItemCollection) = Sub(Items)
                                                              ' The exact type check leaves out subclasses of
                                                              ' ToolStripMenuItem, and Walk recurses into each
                                                              ' item's drop down.
                                                              For Each Mi As ToolStripMenuItem In Items.OfType(Of ToolStripMenuItem)().Where(Function(m) m.GetType() Is GetType(ToolStripMenuItem))
                                                                  ' Only the Control modifier is written, as "Ctrl+"
                                                                  ' before the key code's name: Control with S gives
                                                                  ' "Ctrl+S"; other modifiers are dropped.
                                                                  If Mi.ShortcutKeys <> Keys.None Then MenuKeys.Add(If((Mi.ShortcutKeys And Keys.Control) = Keys.Control, "Ctrl+", "") & (Mi.ShortcutKeys And Keys.KeyCode).ToString())
                                                                  Walk(Mi.DropDownItems)
                                                              Next
                                                          End Sub
        Walk(Fx.Frm.Controls.OfType(Of MenuStrip)().First().Items)
        Assert.NotEmpty(MenuKeys)
        ' Every menu key must be in the window's list; the list may hold more.
        Assert.Empty(MenuKeys.Except(Listed))

        ' The website and Buy links go to the browser (here a script the browser setting names).
        Dim Opened As String = Path.Combine(Fx.Folder, "opened.txt")
        ' xdg-open takes the browser setting as a command: a path without spaces.
        Dim Browser As String = Path.Combine(Path.GetTempPath(), "eam-browser-" & Guid.NewGuid().ToString("N") & ".sh")
        ' The script appends its first argument as a line to opened.txt; BROWSER is set for the
        ' whole process and cleared in Finally.
        File.WriteAllText(Browser, "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & Opened & """" & vbLf)
        ' chmod makes the script executable, or it couldn't be run as the browser.
        Process.Start("chmod", "+x """ & Browser & """").WaitForExit()
        Environment.SetEnvironmentVariable("BROWSER", Browser)
        Try
            Fx.Handler("mnuForum_Click")
            Fx.Handler("mnuBuy_Click")
        Finally
            Environment.SetEnvironmentVariable("BROWSER", Nothing)
        End Try
        ' Waits up to about five seconds for both lines, since each link opens in its own process.
        For i As Integer = 1 To 50
            If File.Exists(Opened) AndAlso File.ReadAllLines(Opened).Length = 2 Then Exit For
            Thread.Sleep(100)
        Next
        ' Sorting by length makes the order of the two launches irrelevant; the shorter line is
        ' expected to be the website and the longer RegLink.
        Assert.Equal(New String() {"http://www.dalnezo.com", CheckRegistrationClass.RegLink}, File.ReadAllLines(Opened).OrderBy(Function(l) l.Length).ToArray())

        ' About shows the unregistered state: no registration file, the licence check in force.
        Dim Shown As String = Nothing
        Fx.Answer = Sub(F)
                        If TypeOf F IsNot frmEAMAbout Then Exit Sub
                        Shown = MainWindowFixture.Find(Of Label)(F, "LabelUserName").Text
                        MainWindowFixture.Find(Of Button)(F, "OKButton").PerformClick()
                    End Sub
        Fx.Handler("mnuAbout_Click")
        ' The licence check reports the program as not registered, matching the name shown in
        ' About.
        Assert.False(CheckRegistrationClass.IsFullVersion)
        Assert.Equal("Shareware version", Shown)
    End Sub

End Class
