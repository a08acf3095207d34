Imports System.Xml 'importa el namespace System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports Main.GlobalModule
Namespace SaveFiles
Public Class EAMFormat1

    Public Class AudioChannel
        Public ID As Long
        Public Name As String
        Public OutputID As Long
        Public InputID As Long
        Public OutputName As String
        Public InputName As String
        Public Type As Integer
        Public Pan As Double
        Public Trim As Double
        Public Volume As Double
        Public VoiceRemoval As Double
        Public ChannelHeight As Integer
        Public EventsColorRGB As Integer
        Public TitleColorIndex As Integer
        Public Muted As Boolean
        Public Solo As Boolean
        Public Record As Boolean
        Public MonitorInput As Boolean
        Public IsMusicChannel As Boolean
        Public IsVideoAudio As Boolean
        Public FXList As New List(Of FxInfo)
        Public EventsList As New List(Of AudioEngine.WaveEventClass)
        Public AutomationList As New List(Of AudioEngine.AutomationClass)
    End Class


    Public Class FxInfo
        Public bypass As Boolean
        Public dllPath As String
        Public displayName As String
        Public effectVersion As Integer
        Public ID As Long

        Public Function GetVstStatusPath(ByVal wProject As ProjectClass, ByVal ProjectFile As String) As String
            Dim FxFolder As String = wProject.Paths.FXDataPath & "\" & IO.Path.GetFileNameWithoutExtension(ProjectFile)

            If Not IO.Directory.Exists(FxFolder) Then
                Return ""
            End If

            Return FxFolder & "\" & IO.Path.GetFileNameWithoutExtension(dllPath) & "." & ID
        End Function

        Public Shared Function GetWorkFolder(ByVal wProject As ProjectClass, ByVal ProjectFile As String) As String
            Dim FxFolder As String = wProject.Paths.FXDataPath & "\" & IO.Path.GetFileNameWithoutExtension(ProjectFile)

            If Not IO.Directory.Exists(FxFolder) Then
                Try
                    IO.Directory.CreateDirectory(FxFolder)
                Catch ex As Exception
                    Return ""
                End Try
            End If
            Return FxFolder
        End Function
    End Class
    Public Class VideoInfo_SaveData
        Public wVideoFile As String
        Public wTotalSnapshots As Integer
        Public wSnapshotsIntervalSecs As Double
        Public wSnapshotCurrentRatio As Double
        Public SnapshotPrefix As String
    End Class

    Protected Class NewID_Class
        Public OldID As Long
        Public NewID As Long
        Public Sub New(ByVal OldID As Long, ByVal NewID As Long)
            'esta info es necesaria para reeemplazar las id's usadas en qqier parte del proyecto durante la grabacion
            Me.OldID = OldID
            Me.NewID = NewID
        End Sub
    End Class
    Protected Structure NewChannelIDs
        'esta info es necesaria para reeemplazar las id's usadas en qqier parte del proyecto durante la grabacion
        Dim OldID As Long
        Dim NewID As Long
    End Structure

    Public VideoInfo As VideoInfo_SaveData
    Protected NewIDsArray() As NewChannelIDs
    Protected NewVstIDs As New List(Of NewID_Class)
    Protected FileLoaded As Boolean
    Public Shared Format As String = "EAMFormat01"

    Public ChannelsOrder As New List(Of Long)  'contiene las ID de los audio channels en el orden en que se muestran
    Public IDCounter As Long = 100
    Public BPM As Double
    Public TimeSignature As Double
    Public AudioChannelsList As New List(Of AudioChannel)
    Public MidiChannelsList As New List(Of AudioChannel)  'los midi channels (sus IDs tambien estan en ChannelsOrder)
    Public ProjectSettings As Project_Settings
    Public SavePath As String
    Public TrackEditorAlign As Double
    Public SaveFileDPI As Integer

    Public Function SaveToFile(ByVal FilePath As String, ByVal Project As ProjectClass) As Boolean
        'FilePath: path donde guardar el file de proyecto
        Try
            If Not System.IO.Directory.Exists(Project.Paths.FXDataPath) Then
                IO.Directory.CreateDirectory(Project.Paths.FXDataPath)
            End If
        Catch ex As Exception
            MsgBox("Error creating FX Data folder. Fx status won't be saved", , "Save")
        End Try
        Me.SavePath = FilePath
        Me.CreateFileData(Project, FilePath)

        Dim writer As Xml.XmlWriter
        Try
            'configurar opciones de texto
            Dim TextOptions As New XmlWriterSettings
            TextOptions.Indent = True
            TextOptions.Encoding = System.Text.Encoding.UTF8
            'iniciar el escritor del file XML
            writer = Xml.XmlWriter.Create(FilePath, TextOptions)
            'escribir data general del proyecto
            writer.WriteStartDocument()
            writer.WriteStartElement("DalneZo_Project")
            writer.WriteElementString("Format", If(TypeOf Me Is EAMFormat2, EAMFormat2.Format, Format))
            'crear el objecto para serializar el objecto del proyecto
            Dim s As New Serialization.XmlSerializer(Me.GetType)
            'escribir todo el objecto
            s.Serialize(writer, Me)
            writer.Close() 'close the writer
            Project.FileChanged = False
            Return True

        Catch ex As Exception
            If Not writer Is Nothing Then writer.Close()
            Return False
        End Try
    End Function

    Public Shared Function LoadFromFile(ByVal FilePath As String) As EAMFormat1
        'FilePath: path del file desde donde hay q leer el proyecto
        'retorna la data del proyecto
        Dim DestObj As EAMFormat1 = Nothing
        Dim reader As XmlTextReader = Nothing

        Try
            'crear el lector del file
            reader = New XmlTextReader(FilePath)
            reader.XmlResolver = Nothing

            Do Until reader.IsStartElement("DalneZo_Project") Or reader.EOF
                reader.Read()
            Loop

            'leer el formato
            reader.Read()
            'leer todos los datos del proyecto
            Do Until reader.NodeType <> Xml.XmlNodeType.Whitespace Or reader.EOF
                reader.Read()
            Loop
            If reader.EOF Then
                Return Nothing
            End If
            If reader.NodeType = Xml.XmlNodeType.Element Then
                Dim Format As String = reader.ReadString
                If Format <> EAMFormat1.Format Then
                    MsgBox("Invalid format: " & Format, MsgBoxStyle.Critical, "Error")
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
            reader.Read()

            'create the serialization object
            Dim s As New XmlSerializer(GetType(EAMFormat1))
            'read the whole project object
            DestObj = s.Deserialize(reader)
            reader.Close() 'close the reader
            DestObj.FileLoaded = True
            DestObj.ProjectFilePath = FilePath

            Return DestObj

        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Function

    Protected Function GetIDCounter() As Long
        Me.IDCounter += 1
        Return Me.IDCounter
    End Function

    Protected Overridable Sub CreateFileData_CopySettings(ByVal Project As ProjectClass)
        'Copiar las configuraciones del proyecto a alguna estructura de data para guardarse. Los objectos overrides pueden
        'usado para add funcionalidad adicional.
    End Sub
    Protected Sub CreateFileData(ByVal Project As ProjectClass, ByVal FilePath As String)

        Me.BPM = Project.AudioEngine.MidiClock.BPM
        Me.TimeSignature = Project.TimeSignatureList(0).Data(0)
        Me.ProjectSettings = Project.Settings
        Me.TrackEditorAlign = frmMainObj.TrackEditor.AlignXValue
        Me.SaveFileDPI = GUIControls.DPI.GetDpiX
        CreateFileData_CopySettings(Project)

        Me.VideoInfo = Project.Video.GetSaveData1

        'crear el array para guardar las nuevas id's
        ReDim NewIDsArray(Project.AudioChannels.Count + Project.MidiChannels.Count)
        Dim X As Integer = 0
        'para id cada canal del proyecto, crear un canal de grabacion
        Dim FxFolder As String = FxInfo.GetWorkFolder(Project, FilePath)
        If FxFolder <> "" Then
            Dim Files() As String = IO.Directory.GetFiles(FxFolder)
            For Each sFile As String In Files
                Try
                    IO.File.Delete(sFile)
                Catch ex As Exception
                    'don't do anything
                End Try
            Next
        Else
            MsgBox("Error saving effects settings", , "Save")
        End If

        For Each wChn As Main.AudioChannel In Project.AudioChannels
            Dim savechn As New AudioChannel
            'asigar los ID's
            savechn.ID = Me.GetIDCounter
            Me.NewIDsArray(X).NewID = savechn.ID
            Me.NewIDsArray(X).OldID = wChn.ID

            'copiar todos los eventos del canal
            For Each wEvent As AudioEngine.WaveEventClass In wChn.AudioEngineEvents.EventsList
                Dim SavedEvent As AudioEngine.WaveEventClass = wEvent.Clone
                SavedEvent.ID = Me.GetIDCounter
                savechn.EventsList.Add(SavedEvent)
            Next

            If FxFolder <> "" Then
                Dim ErrorList As String = ""
                For Each wVstfx As AudioEngine.VSTFx In wChn.AudioEngineChannel.FXList
                    Dim TempFx As FxInfo = New FxInfo
                    TempFx.displayName = wVstfx.DisplayName
                    TempFx.dllPath = wVstfx.Info.dllPath
                    TempFx.effectVersion = wVstfx.Info.effectVersion
                    TempFx.ID = wVstfx.ObjectID
                    TempFx.bypass = wVstfx.Bypass
                    savechn.FXList.Add(TempFx)
                    Dim VstStatusPath As String = TempFx.GetVstStatusPath(Project, FilePath)

                    If VstStatusPath <> "" Then
                        'salvar el fx si hay un folder valido
                        wVstfx.Program_SaveToFile(VstStatusPath)
                    Else
                        'error salvando el fx status
                        ErrorList = ErrorList & TempFx.displayName & vbCrLf
                    End If

                    If ErrorList <> "" Then
                        MsgBox("Error saving effects settings: " & vbCrLf & ErrorList, Microsoft.VisualBasic.MsgBoxStyle.Critical, "Error")
                    End If
                Next
            End If

            'copiar la data de automation
            For Each wAuto As AudioEngine.AutomationClass In wChn.AudioEngineChannel.AutomationObjs
                Dim Auto As AudioEngine.AutomationClass = wAuto.Clone
                Auto.ID = Me.GetIDCounter
                For Each wPt As AudioEngine.AutomationClass.AutomationPointClass In Auto.Points
                    wPt.ID = Me.GetIDCounter
                Next

                'fix destination id
                Select Case Auto.AutomationType
                    Case Is = AudioEngine.AutomationClass.AutomationType_ENUM.VST_Param, AudioEngine.AutomationClass.AutomationType_ENUM.VST_Program
                        Auto.DestinationID = Me.utilGetNewID(wAuto.DestinationID)
                End Select

                Auto.HTMLColor = System.Drawing.ColorTranslator.ToHtml(wAuto.Color)
                savechn.AutomationList.Add(Auto)
            Next

            With savechn
                'el resto de la info
                .InputID = wChn.InputDeviceID
                .InputName = wChn.FullInputName
                .IsMusicChannel = wChn.IsMusicChannel
                .IsVideoAudio = wChn.IsVideoAudio
                .Name = wChn.ChannelName
                .OutputID = wChn.OutputDeviceID
                .OutputName = wChn.FullOutputName
                .Pan = wChn.Pan
                .Trim = wChn.Trim
                .Type = wChn.Type
                .Volume = wChn.Volume
                .VoiceRemoval = wChn.VoiceRemoval
                .EventsColorRGB = wChn.EventsColorRGB
                .TitleColorIndex = wChn.TitleColorIndex
                .ChannelHeight = wChn.HeightPixels
                .Muted = wChn.Mute
                .Solo = wChn.Solo
                .Record = wChn.Record
                .MonitorInput = wChn.MonitorInput
            End With

            Me.AudioChannelsList.Add(savechn)
            X += 1

        Next
        For Each wMidi As Main.MidiChannel In Project.MidiChannels
            Me.MidiChannelsList.Add(New AudioChannel With {.ID = Me.GetIDCounter, .Name = wMidi.ChannelName, .Pan = wMidi.Pan, .Volume = wMidi.Volume, .Muted = wMidi.Mute, .EventsColorRGB = wMidi.EventsColorRGB, .TitleColorIndex = wMidi.TitleColorIndex, .ChannelHeight = wMidi.HeightPixels})
            Me.NewIDsArray(X).NewID = Me.MidiChannelsList(Me.MidiChannelsList.Count - 1).ID
            Me.NewIDsArray(X).OldID = wMidi.ID
            X += 1
        Next

        'crear una lista temporal para almacenar el new channel order
        For pChn As Integer = 0 To Project.ChannelsOrder.Count - 1
            Dim OldID As Long = Project.ChannelsOrder(pChn)
            Me.ChannelsOrder.Add(Me.utilGetNewID(OldID))
        Next

        'fix all the output id's
        For Each wChn As AudioChannel In Me.AudioChannelsList
            If (wChn.OutputID And Project_Audio.SubgroupFlag) > 0 Then
                Dim OldID As Long = wChn.OutputID And Project_Audio.IDMask

                wChn.OutputID = (utilGetNewID(OldID) + Project_Audio.SubgroupFlag)
            End If
        Next
    End Sub
    Protected Function utilGetNewID(ByVal OldID As Long) As Long
        For nID As Integer = 0 To NewIDsArray.GetUpperBound(0) - 1
            If NewIDsArray(nID).OldID = OldID Then
                Return NewIDsArray(nID).NewID
            End If
        Next
        Throw New Exception("ID not found")
    End Function
    Protected Function GetChannel(ByVal ID As Long) As AudioChannel
        For Each wChn As AudioChannel In Me.AudioChannelsList
            If wChn.ID = ID Then
                Return wChn
            End If
        Next

        Return Nothing
    End Function
    Protected Sub FixAudioPath(ByVal chn As AudioChannel)
        Dim CurrDir As String = IO.Path.GetDirectoryName(ProjectFilePath)
        Dim AudioDir As String = CurrDir & "\" & Project_Paths.AudioPathAppend


Startover:
        For Each wEvent As AudioEngine.WaveEventClass In chn.EventsList
            If StrComp(IO.Path.GetDirectoryName(wEvent.FilePath), AudioDir, CompareMethod.Text) = 0 Then
                Continue For
            End If
            Dim NewFilePath As String = AudioDir & "\" & IO.Path.GetFileName(wEvent.FilePath)
            If IO.File.Exists(NewFilePath) Then
                wEvent.FilePath = NewFilePath
                Continue For
            End If
            If IO.File.Exists(wEvent.FilePath) Then
                Continue For
            Else
                'audio file not found, delete event
                chn.EventsList.Remove(wEvent)
                GoTo Startover
            End If
        Next
    End Sub

    Public Function LoadDataToProject(ByVal Project As ProjectClass) As Boolean

        If Project Is Nothing Then
            Throw New Exception("Project is empty")
        End If
        frmMainObj.TrackEditor.AlignXValue = Me.TrackEditorAlign

        Me.wProject = Project
        Me.wProject.Paths.SetMainPath(IO.Path.GetDirectoryName(Me.ProjectFilePath), False)

        If Me.ProjectSettings IsNot Nothing Then
            ProjectSettings.Project = wProject
            wProject.Settings = ProjectSettings
        End If
        If Me.BPM <> 0 Then
            wProject.AudioEngine.MidiClock.BPM = Me.BPM
            wProject.TimeSignatureList(0).Data(0) = Me.TimeSignature
        End If
        Dim DpiFactor As Double = 1
        If Me.SaveFileDPI = 0 Then
            Me.SaveFileDPI = 96
        End If
        DpiFactor = GUIControls.DPI.GetDpiX / Me.SaveFileDPI


        For Each Chn As AudioChannel In AudioChannelsList
            Dim NewCHNID As Long = Project.Edit.Track.AddNewAudioTrack
            Dim NewChn As Main.AudioChannel = Project.AudioChannel(NewCHNID)
            With Chn
                NewChn.ID = .ID
                NewChn.ChannelName = .Name
                NewChn.InputDeviceID = Me.pvGetMatchingInputDevice(.InputID, .InputName)
                NewChn.Type = .Type
                NewChn.Pan = .Pan
                NewChn.Trim = .Trim
                NewChn.Volume = .Volume
                NewChn.VoiceRemoval = .VoiceRemoval
                NewChn.IsVideoAudio = .IsVideoAudio
                NewChn.EventsColorRGB = .EventsColorRGB
                NewChn.TitleColorIndex = .TitleColorIndex
                NewChn.IsMusicChannel = .IsMusicChannel
                FixAudioPath(Chn)
                NewChn.AudioEngineEvents.EventsList = .EventsList
            End With
            LoadChannelFX(Chn, NewChn, Project)
            LoadChannelAutomation(Chn, NewChn, Project)
            NewChn.SetHeight(Chn.ChannelHeight * DpiFactor)
        Next
        For Each Chn As AudioChannel In MidiChannelsList
            Dim NewMidi As Main.MidiChannel = Project.MidiChannel(Project.Edit.Track.AddNewMidiTrack)
            NewMidi.ID = Chn.ID : NewMidi.ChannelName = Chn.Name : NewMidi.Pan = Chn.Pan : NewMidi.Volume = CInt(Chn.Volume) : NewMidi.Mute = Chn.Muted
            NewMidi.EventsColorRGB = Chn.EventsColorRGB : NewMidi.TitleColorIndex = Chn.TitleColorIndex : NewMidi.SetHeight(CInt(Chn.ChannelHeight * DpiFactor))
        Next


        Project.SetIDCounter(IDCounter + 1)
        Project.ChannelsOrder = Me.ChannelsOrder
        'load the rest of channel data
        For Each Chn As Main.AudioChannel In Project.AudioChannels
            Dim wSaveChn As AudioChannel = GetChannel(Chn.ID)

            Chn.OutputDeviceID = Me.pvGetMatchingOutputDevice(wSaveChn.OutputID, wSaveChn.OutputName)
            Chn.AudioEngineEvents.LockEventList()
            Chn.AudioEngineEvents.UnLockEventList()
            Chn.Mute = wSaveChn.Muted
            If wSaveChn.Solo Then
                Chn.Solo = wSaveChn.Solo
            End If
            Chn.Record = wSaveChn.Record
            Chn.MonitorInput = wSaveChn.MonitorInput

        Next
        If Me.VideoInfo IsNot Nothing Then
            Project.Video.LoadData1(Me.VideoInfo)
        End If

        Me.wProject = Nothing
        Return True
    End Function
    Protected Sub LoadChannelAutomation(ByVal saveChn As AudioChannel, ByVal projectChn As Main.AudioChannel, ByVal Project As ProjectClass)
        'carga la automation del canal
        For Each sAuto As AudioEngine.AutomationClass In saveChn.AutomationList
            If sAuto.HTMLColor <> "" Then
                sAuto.Color = ColorTranslator.FromHtml(sAuto.HTMLColor)
            Else
                sAuto.Color = Color.Blue
            End If
            If sAuto.AutomationType = AudioEngine.AutomationClass.AutomationType_ENUM.VSTFx_Param Then

                'fix los id's
                sAuto.DestinationID = Me.UtilGetVstID(sAuto.DestinationID)

                If sAuto.DestinationID <> -1 Then
                    projectChn.Automation.Add(sAuto)
                End If
            Else
                projectChn.Automation.Add(sAuto)
            End If
        Next
    End Sub
    Protected Function UtilGetVstID(ByVal OldID As Long) As Long
        For Each wObj As NewID_Class In Me.NewVstIDs
            If wObj.OldID = OldID Then
                Return wObj.NewID
            End If
        Next
        Return -1
    End Function
    Protected Sub LoadChannelFX(ByVal saveChn As AudioChannel, ByVal projectChn As Main.AudioChannel, ByVal Project As ProjectClass)
        'carga los efectos
        Dim ErrorList As String = ""
        For Each sVst As FxInfo In saveChn.FXList
            Dim sPath As String = sVst.dllPath

            If StrComp(Left(sPath, 3), "gf:") = 0 Then
                sPath = Replace(sPath, "gf:", "gf\", 1, -1, CompareMethod.Text)
            End If


            Dim NewVst As AudioEngine.VSTFx = VSTManager.GetVSTObj(sPath, AudioEngine.AE.SampleRate, Project.AudioEngine.MidiClock)
            If Not NewVst Is Nothing Then
                If NewVst.LoadVST(sPath) Then
                    If sVst.effectVersion <> NewVst.Info.effectVersion Then
                        MsgBox("Invalid fx version: " & vbCrLf & sPath, , "Load effect")
                    Else

                        'obtener la info del fx
                        Dim vstInfo As VSTManager.VstInfo = VSTManager.GetVstInfo(sPath)

                        If vstInfo IsNot Nothing Then
                            NewVst.DisplayName = sVst.displayName
                            'show presets path like the old fxs
                            NewVst.workMode = AudioEngine.VSTFx.workMode_Enum.PresetsPath_Fixed
                            'agregar el nuevo fx al canal
                            projectChn.AudioEngineChannel.FXList.Add(NewVst)

                            'tratar de cargar los program file
                            VSTManager.SetupVSTPresetsPath(NewVst, vstInfo)

                            If Not NewVst.Program_LoadFromFile(sVst.GetVstStatusPath(Project, Me.ProjectFilePath)) Then
                                ErrorList = ErrorList & NewVst.DisplayName & vbCrLf
                            Else
                                Me.NewVstIDs.Add(New NewID_Class(sVst.ID, NewVst.ObjectID))
                                NewVst.Bypass = sVst.bypass
                            End If

                            projectChn.util_AddVstEvents(NewVst)

                        End If

                    End If
                End If
            End If
        Next

        If ErrorList <> "" Then
            MsgBox("Error loading fx settings: " & vbCrLf & ErrorList, MsgBoxStyle.Exclamation, "Error")
        End If
    End Sub
    Protected Function pvGetMatchingInputDevice(ByVal DeviceID As Long, ByVal DeviceName As String) As Long
        'si no hay device, no importa poner -1
        If DeviceID = -1 Then
            Return DeviceID
        End If
        '*******************************************

        'buscar el nombre del device
        Dim ID As Long = DeviceID And Project_Audio.IDMask
        For Each wDevice As AudioEngine.DeviceID In AudioEngine.AE.ASIOInputs
            'si el ID el mismo y nombre sin ASIO puts o gets
            If wDevice.ID = ID Then
                If wProject.Audio.GetInputName(DeviceID) = DeviceName Then
                    Return DeviceID
                End If
            End If
        Next
        'buscar el nombre del device (incluyendo ASIO duplicados)
        For X As Integer = 0 To AudioEngine.AE.ASIOInputs.Count - 1
            Dim wDevice As AudioEngine.DeviceID = AudioEngine.AE.ASIOInputs(X)
            If DeviceID And Project_Audio.StereoFlag Then
                'si el device contiene el bit ASIO duplicado, puede ser una device grabando o reproduciendo
                If X Mod 2 = 0 Then
                    'si la posicion X es par, el device es una device de ASIO input
                    If wProject.Audio.GetInputName(wDevice.ID Or Project_Audio.StereoFlag) = DeviceName Then
                        Return wDevice.ID Or Project_Audio.StereoFlag
                    End If
                End If
            Else
                'no tiene el bit, el device es una grabacion
                If wProject.Audio.GetInputName(wDevice.ID) = DeviceName Then
                    Return wDevice.ID
                End If
            End If
        Next
        '*******************************************

        'no hays nada buscar el device con el mismo nombre asi este en distinta posicion, ignorar input ASIO
        'no hacer nada, ya que el objecto resetea su data, queremos que se limpie el proyecto
        '*******************************************

        'ningun device compatible, ningun device (sets data to empty)
        Return -1
    End Function
    Protected Function pvGetMatchingOutputDevice(ByVal DeviceID As Long, ByVal DeviceName As String) As Long
        If (DeviceID And Project_Audio.SubgroupFlag) <> 0 Then
            Return DeviceID
        End If
        '*******************************************

        'buscar el nombre del device
        Dim ID As Long = DeviceID And Project_Audio.IDMask
        For Each wDevice As AudioEngine.DeviceID In AudioEngine.AE.ASIOOutputs
            'si el ID el mismo y nombre sin ASIO puts o gets
            If wDevice.ID = ID Then
                If wProject.Audio.GetOutputName(DeviceID) = DeviceName Then
                    Return DeviceID
                End If
            End If
        Next
        'buscar el nombre del device (incluyendo ASIO duplicados)
        For X As Integer = 0 To AudioEngine.AE.ASIOOutputs.Count - 1
            Dim wDevice As AudioEngine.DeviceID = AudioEngine.AE.ASIOOutputs(X)

            If DeviceID And Project_Audio.StereoFlag Then
                'si el device contiene el bit ASIO duplicado, puede ser una device grabando o reproduciendo
                If X Mod 2 = 0 Then
                    If wProject.Audio.GetOutputName(wDevice.ID Or Project_Audio.StereoFlag) = DeviceName Then
                        Return wDevice.ID Or Project_Audio.StereoFlag
                    End If
                End If
            Else
                If wProject.Audio.GetOutputName(wDevice.ID) = DeviceName Then
                    Return wDevice.ID
                End If
            End If
        Next
        '*******************************************

        'no hay nada buscar el device con el mismo nombre asi este en distinta posicion, ignorar input ASIO
        'no hacer nada, ya que el objecto resetea su data, queremos que se limpie el proyecto
        '*******************************************

        If DeviceID And Project_Audio.StereoFlag Then
            'si el device original es un asio device, retornar el default asio device, path id 1
            Return Project_Audio.StereoFlag
        End If

        'ningun device compatible, ningun device (sets data to empty)
        Return 0
    End Function

    Protected wProject As ProjectClass
    Protected ProjectFilePath As String
End Class

Public Class EAMFormat2 : Inherits EAMFormat1

    Public Shared Shadows Format As String = "EAMFormat02"

    Protected Overrides Sub CreateFileData_CopySettings(ByVal Project As ProjectClass)
    End Sub

    Public Shared Shadows Function LoadFromFile(ByVal FilePath As String) As EAMFormat2
        'FilePath: path del file desde donde hay q leer el proyecto
        'retorna la data del proyecto
        Dim DestObj As EAMFormat2 = Nothing
        Dim reader As XmlTextReader = Nothing

        Try
            'crear el lector del file
            reader = New XmlTextReader(FilePath)
            reader.XmlResolver = Nothing

            Do Until reader.IsStartElement("DalneZo_Project") Or reader.EOF
                reader.Read()
            Loop

            'leer el formato
            reader.Read()
            'leer todos los datos del proyecto
            Do Until reader.NodeType <> Xml.XmlNodeType.Whitespace Or reader.EOF
                reader.Read()
            Loop
            If reader.EOF Then
                Return Nothing
            End If
            If reader.NodeType = Xml.XmlNodeType.Element Then
                Dim Format As String = reader.ReadString
                If Format <> EAMFormat2.Format Then
                    MsgBox("Invalid format: " & Format, MsgBoxStyle.Critical, "Error")
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
            reader.Read()

            'create the serialization object
            Dim s As New XmlSerializer(GetType(EAMFormat2))
            'read the whole project object
            DestObj = s.Deserialize(reader)
            reader.Close() 'close the reader
            DestObj.FileLoaded = True
            DestObj.ProjectFilePath = FilePath

            Return DestObj

        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Function

End Class
End Namespace
