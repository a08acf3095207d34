''' <summary>
''' Renders a project offline through the engine's fast-bounce mode into a wave file, showing
''' frmExport while it runs. For WMA or MP3 it bounces to a temporary wave and then converts that
''' into the requested file. The bounce length is the project length turned into samples. It returns
''' True only after a finished export; a failed temporary file, a failed engine start, an encoder
''' that won't open, or a bounce dialog not closed with OK all give False.
''' </summary>
Public Class Export

    Public Enum AudioFormatEnum
        Wave = 1
        Wma = 2
        Mp3 = 3
    End Enum

    Public Shared Function ExportToAudio(ByVal Project As ProjectClass, ByVal FilePath As String, ByVal wFormat As AudioFormatEnum, ByVal OwnerForm As Form, ByVal ShowDoneDialog As Boolean) As Boolean
        Dim wExportForm As frmExport

        ' Set to the final target first, then replaced by a temporary file for any format above
        ' Wave, that is Wma and Mp3.
        Project.AudioEngine.FastBounceObj.FilePath = FilePath

        If wFormat > AudioFormatEnum.Wave Then
            Try
                Project.AudioEngine.FastBounceObj.FilePath = System.IO.Path.GetTempFileName
            Catch ex As Exception
                MsgBox("Error creating temporary wave file", MsgBoxStyle.Critical)
                Return False
            End Try
        End If

        With Project
            ' The project length in beats is converted to a sample count, so the bounce stops at
            ' the project's end.
            .AudioEngine.FastBounceObj.TotalSamples = .AudioEngine.MidiClock.GetSample_From_BeatN(.Util.GetProjectLength, 0)
        End With

        If Project.AudioEngine.Init(AudioEngine.AE.EngineRunMode_ENUM.FastBounce, 0) Then

            wExportForm = New frmExport
            ' Output is silenced unless the registration check reports a full version.
            Project.AudioEngine.FastBounceObj.SilenceSamples = Not CheckRegistrationClass.IsFullVersion

            wExportForm.FastBounceObj = Project.AudioEngine.FastBounceObj
            wExportForm.AudioEngineOBJ = Project.AudioEngine

            If wExportForm.ShowDialog(OwnerForm) = DialogResult.OK Then

                ' The engine is stopped and freed before any encoder reads the bounced wave.
                Project.AudioEngine.Stop()
                Project.AudioEngine.Free(False, True)

                If wFormat = AudioFormatEnum.Wave Then

                    If ShowDoneDialog Then MsgBox("Done !", MsgBoxStyle.Information, "Export")
                    Return True

                ElseIf wFormat = AudioFormatEnum.Wma Then

                    Dim NewEncoder As AudioEngine.WmaEncoder = New AudioEngine.WmaEncoder
                    NewEncoder.SourceWAVE_File = Project.AudioEngine.FastBounceObj.FilePath
                    NewEncoder.OutputWMA_File = FilePath
                    If NewEncoder.OpenFiles Then
                        Dim frmwm As New frmExport
                        frmwm.wmaEncoder = NewEncoder
                        frmwm.workMode = frmExport.formMode.ConvertToWMA
                        frmwm.ShowDialog(OwnerForm)
                        If ShowDoneDialog Then MsgBox("Done !", MsgBoxStyle.Information, "Export")
                        Return True
                    Else
                        MsgBox(NewEncoder.errorString, MsgBoxStyle.Critical, "Export")
                        Return False
                    End If

                Else

                    ' Builds the arguments for the external encoder named in settings: source
                    ' wave, target file, bitrate from the main window and a start flag. Each is
                    ' quoted so that paths with spaces stay whole.
                    Dim options As String = """" & Project.AudioEngine.FastBounceObj.FilePath & """ """ & FilePath & """ ""-bitrate:" & GlobalSettings.MainWindow.MP3ExportBitrate & """ ""-start"""
                    Dim pProcess As Process = Process.Start(Util.GetAbsolutePath(My.Settings.MPEEncoder, True), options)
                    ' Blocking wait, so the temporary wave is deleted only after the encoder
                    ' process has exited.
                    pProcess.WaitForExit()
                    Application.DoEvents()

                    System.IO.File.Delete(Project.AudioEngine.FastBounceObj.FilePath)
                    If ShowDoneDialog Then MsgBox("Done !", MsgBoxStyle.Information, "Export")
                    Return True

                End If

            End If

        Else
            MsgBox("Error: " & Project.AudioEngine.ErrorString, MsgBoxStyle.Exclamation, "Export")
            Return False
        End If

    End Function

End Class
