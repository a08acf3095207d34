' Stand-in for the sound card behind bass.dll. The device is not rebuilt: there is one output device
' (BASS device 1; device 0 is the library's "no sound" device) whose own thread takes the queued data
' of every playing stream at the stream's real sample rate and discards it, and one input device
' (record device 0) that records silence at the real rate (RecordChannel in BassChannels.vb).
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace AudioEngine.Bass

    Friend NotInheritable Class BassDevice

        ''' <summary>How often the output device takes data from the playing streams.</summary>
        Public Const PeriodMS As Integer = 10
        Public Const DefaultOutput As Integer = 1

        Private Shared ReadOnly OutputNames As IntPtr() = {Marshal.StringToHGlobalAnsi("No sound"), Marshal.StringToHGlobalAnsi("Stand-in output")}
        Private Shared ReadOnly InputNames As IntPtr() = {Marshal.StringToHGlobalAnsi("Stand-in input")}

        Private Shared ReadOnly StateLock As New Object
        Private Shared ReadOnly OutputsInitialized As New HashSet(Of Integer)
        Private Shared ReadOnly InputsInitialized As New HashSet(Of Integer)
        Public Shared CurrentOutput As Integer
        Public Shared CurrentInput As Integer

        Private Shared ReadOnly Playing As New List(Of PushChannel)
        Private Shared DeviceThread As Thread

        Public Shared Function IsOutputDevice(ByVal device As Integer) As Boolean
            Return device >= 0 AndAlso device < OutputNames.Length
        End Function

        Public Shared Function IsInputDevice(ByVal device As Integer) As Boolean
            Return device >= 0 AndAlso device < InputNames.Length
        End Function

        Public Shared Function OutputName(ByVal device As Integer) As IntPtr
            Return OutputNames(device)
        End Function

        Public Shared Function InputName(ByVal device As Integer) As IntPtr
            Return InputNames(device)
        End Function

        Public Shared Function IsOutputInitialized(ByVal device As Integer) As Boolean
            SyncLock StateLock
                Return OutputsInitialized.Contains(device)
            End SyncLock
        End Function

        Public Shared Function IsInputInitialized(ByVal device As Integer) As Boolean
            SyncLock StateLock
                Return InputsInitialized.Contains(device)
            End SyncLock
        End Function

        ''' <summary>Opens the output device and makes it current; False when it is open already.</summary>
        Public Shared Function InitOutput(ByVal device As Integer) As Boolean
            SyncLock StateLock
                If Not OutputsInitialized.Add(device) Then Return False
                CurrentOutput = device
                Return True
            End SyncLock
        End Function

        Public Shared Sub FreeOutput(ByVal device As Integer)
            SyncLock StateLock
                OutputsInitialized.Remove(device)
            End SyncLock
        End Sub

        Public Shared Function InitInput(ByVal device As Integer) As Boolean
            SyncLock StateLock
                If Not InputsInitialized.Add(device) Then Return False
                CurrentInput = device
                Return True
            End SyncLock
        End Function

        Public Shared Sub FreeInput(ByVal device As Integer)
            SyncLock StateLock
                InputsInitialized.Remove(device)
            End SyncLock
        End Sub

        ''' <summary>Starts taking data from the stream; starts the device thread when it is idle.</summary>
        Public Shared Sub Play(ByVal ch As PushChannel)
            SyncLock Playing
                If Not Playing.Contains(ch) Then
                    ch.DueFrames = 0
                    Playing.Add(ch)
                End If
                If DeviceThread Is Nothing Then
                    DeviceThread = New Thread(AddressOf ThreadProc)
                    DeviceThread.IsBackground = True
                    DeviceThread.Name = "Stand-in output device"
                    DeviceThread.Start()
                End If
            End SyncLock
        End Sub

        Public Shared Sub Halt(ByVal ch As PushChannel)
            SyncLock Playing
                Playing.Remove(ch)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Each period, every playing stream gives up the frames that the elapsed time played at its
        ''' rate. A stream that runs dry plays silence meanwhile: what it owes is not carried over.
        ''' The thread ends once nothing plays.
        ''' </summary>
        Private Shared Sub ThreadProc()
            Dim clock As Stopwatch = Stopwatch.StartNew()
            Dim last As Double = 0
            Dim scratch As Byte() = New Byte(-1) {}
            Do
                Thread.Sleep(PeriodMS)
                Dim now As Double = clock.Elapsed.TotalSeconds
                Dim elapsed As Double = now - last
                last = now
                Dim list As PushChannel()
                SyncLock Playing
                    If Playing.Count = 0 Then
                        DeviceThread = Nothing
                        Exit Do
                    End If
                    list = Playing.ToArray()
                End SyncLock
                For Each ch As PushChannel In list
                    ch.DueFrames += elapsed * ch.Freq
                    Dim frames As Integer = CInt(Math.Floor(ch.DueFrames))
                    ch.DueFrames -= frames
                    Dim count As Integer = frames * ch.FrameBytes
                    If scratch.Length < count Then scratch = New Byte(count - 1) {}
                    Dim taken As Integer = ch.Read(scratch, count)
                    If taken < count Then ch.DueFrames = 0
                Next
            Loop
        End Sub

    End Class

End Namespace
