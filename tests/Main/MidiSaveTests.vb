Imports Main

''' <summary>
''' Job 2 with a MIDI channel: Channel > Add > Midi Channel, then the undo backup (each 11th undo
''' step) and Project > Save write it, and Open reads it back in its place among the channels.
''' </summary>
<Collection(MainWindowFixture.Name)>
Public Class MidiSaveTests

    Private ReadOnly Fx As MainWindowFixture

    Public Sub New(ByVal Fx As MainWindowFixture)
        Me.Fx = Fx
        Fx.Reset()
    End Sub

    <Fact>
    Public Sub MidiChannel_SavedByBackupAndSave_ReadsBack()
        Dim Song As String = Path.Combine(Fx.Folder, "Song", "Song.eamixer")
        Dim Saved() As String = Nothing
        Fx.Run(Sub() Assert.True(Fx.Frm.CreateNewProject(Song, True)))
        ' Eleven added channels are eleven undo steps: the eleventh runs the backup save.
        For i As Integer = 1 To 11
            Fx.Handler("mnuAddMidiChannel_Click")
        Next
        Assert.True(File.Exists(Path.Combine(Fx.Folder, "Song", "Song-backup.eamixer")))
        Fx.Run(Sub()
                   Dim M As Main.MidiChannel = Fx.Frm.Project.MidiChannels(0)
                   M.ChannelName = "Keys" : M.Volume = 90 : M.Pan = -20 : M.Mute = True
                   Saved = Describe(Fx.Frm.Project)
               End Sub)
        Fx.Handler("btnSave_Click")
        Fx.Run(Sub() Fx.Frm.LoadProject(Song))
        Assert.Equal(Saved, Describe(Fx.Frm.Project))
        Assert.Contains("midi Keys 90 -20 True", Saved)
        Fx.Run(Sub() Fx.Frm.LoadProject(Path.Combine(Fx.Folder, "Song", "Song-backup.eamixer")))
        Assert.Equal(11, Fx.Frm.Project.MidiChannels.Count)
    End Sub

    ''' <summary>The project's channels in their order, each with what the file keeps of it.</summary>
    Private Shared Function Describe(ByVal P As ProjectClass) As String()
        Return P.ChannelsOrder.Select(Function(ID)
                                          Dim C As Object = P.Channel(ID)
                                          If TypeOf C Is Main.MidiChannel Then
                                              Dim M As Main.MidiChannel = CType(C, Main.MidiChannel)
                                              Return "midi " & M.ChannelName & " " & M.Volume & " " & M.Pan & " " & M.Mute
                                          End If
                                          Return "audio " & CType(C, Main.AudioChannel).ChannelName
                                      End Function).ToArray()
    End Function
End Class
