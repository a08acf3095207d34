' Exports the project held in wProject in one of three ways: to an audio file picked in a save
' dialog, to a video made from a still image plus the project's mixed audio, or to the project's
' own video file with the mixed audio. Both video paths first render the mix to a temporary WAV
' with Export.ExportToAudio and serialize a vtParameters object to a temporary file. They then
' start the VideoTools executable with that file's path and poll until it exits. Afterwards they
' read the same file back to keep the play-video option, delete their temporary files and close
' the form.
Option Explicit On

Public Class frmEAMExport

#Region "PUBLIC PROPERTIES"
    ''' <summary>
    ''' Must be set before the form is shown, since Load and every export handler dereference it.
    ''' </summary>
    Public wProject As ProjectClass
#End Region
#Region "FORM EVENTS"
    ''' <summary>
    ''' Escape closes the form; the same check in PreviewKeyDown catches the key at the preview
    ''' stage as well.
    ''' </summary>
    Private Sub frmEAMExport_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyValue = Keys.Escape Then Me.Close()
    End Sub
    Private Sub frmEAMExport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Habilito/inhabilito la opcion de exportar a video con el mix si el audio no tiene video
        btnExpVideoMix.Enabled = wProject.Video.HasVideoFile
    End Sub
    Private Sub frmEAMExport_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        If e.KeyValue = Keys.Escape Then Me.Close()
    End Sub
#End Region
#Region "EXPORT AUDIO"
    Private Sub btnExpAudio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpAudio.Click
        If GFEnvironment.IsLAMEPresent() Then
            ' InStr returns 0 when the filter is absent, so the MP3 entry is appended only once
            ' even if the button is clicked again.
            If InStr(ExportDialog.Filter, "*.mp3", CompareMethod.Text) < 1 Then
                ExportDialog.Filter += "|MP3 file|*.mp3"
            End If
            ' The last used filter index is restored only when LAME is present; without it the MP3
            ' entry does not exist.
            ExportDialog.FilterIndex = GlobalSettings.MainWindow.LastSelectedExportFilter
        End If
        If ExportDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            GlobalSettings.MainWindow.LastSelectedExportFilter = ExportDialog.FilterIndex
            ' FilterIndex (1-based) is cast straight to AudioFormatEnum, so the order of filter
            ' entries must match the enum values. The form closes only on a successful export; on
            ' failure it stays open for another try.
            If Export.ExportToAudio(wProject, ExportDialog.FileName, CType(ExportDialog.FilterIndex, Export.AudioFormatEnum), Me, True) = True Then
                Me.Close()
            End If
        End If
    End Sub
#End Region
#Region "EXPORT VIDEO STILL IMAGE"
    Private Sub btnBrowseImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseImage.Click
        If ImageDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            LoadVideoImage(ImageDialog.FileName)
        End If
    End Sub
    ''' <summary>
    ''' On a load failure the previous preview and the Create button state are left unchanged.
    ''' </summary>
    Private Sub LoadVideoImage(ByVal ImagePath As String)
        Dim img As Image
        Try
            img = Image.FromFile(ImagePath)
        Catch ex As Exception
            MsgBox("Error loading image", MsgBoxStyle.Exclamation, "Error")
            Exit Sub
        End Try
        picPreview.Image = img
        btnCreateStillVideo.Enabled = True
    End Sub
    Private Sub Panel1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Panel1.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim MyFiles() As String
            MyFiles = CType(e.Data.GetData(DataFormats.FileDrop), String())
            ' Only the first dropped file is used; any others are ignored.
            LoadVideoImage(MyFiles(0))
        End If
    End Sub
    Private Sub Panel1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Panel1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Only file drops get the Copy effect, so DragDrop fires only for file data.
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub btnExpVideoStill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpVideoStill.Click
        ' Stretches Panel1 over the whole client area, laying the still-image controls over the
        ' export buttons.
        Panel1.Top = 0
        Panel1.Left = 0
        Panel1.Width = Me.ClientRectangle.Width
        Panel1.Height = Me.ClientRectangle.Height
        Panel1.Visible = True
    End Sub
    Private Sub btnCreateStillVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateStillVideo.Click
        If picPreview.Image Is Nothing Then
            MsgBox("Please load an image", MsgBoxStyle.Exclamation, "Create video")
            Exit Sub
        End If
        ' Appending an extension to the GetTempFileName path gives each file a .bmp or .wav name
        ' that matches its content.
        Dim videofile As String = System.IO.Path.GetTempFileName & ".bmp"
        Dim savedAudio As String = System.IO.Path.GetTempFileName & ".wav"
        Try
            picPreview.Image.Save(videofile, Imaging.ImageFormat.Bmp)
        Catch ex As Exception
            MsgBox("Error creating temporary image", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End Try
        'exporto el audio
        If Export.ExportToAudio(wProject, savedAudio, Export.AudioFormatEnum.Wave, Me, False) Then
            Dim VideoToolsFile As String = System.IO.Path.GetTempFileName 'armo la ruta del archivo de datos
            'armo los datos que voy a pasar en el archivo
            Dim pars As New vtParameters
            pars.Mode = vtParameters.ModeEnum.Encode
            With pars.EncodeOptions
                .GetBitrateFromSource = False
                .OutputFile = ""
                .ReadOnlyTextBoxes = True
                .SourceAudio = savedAudio
                .SourceVideo = videofile
                .BrowseOutputFileOnLoad = True
                .StartWhenLoaded = False
                .CloseWhenFinished = True
                .OptionPlayVideoFile = GlobalSettings.MainWindow.Encode_CheckPlayVideo
            End With
            ' A failed serialization only shows a message; VideoTools is still started with the
            ' same file path.
            If Util.SerializeOBJ_ToFile(VideoToolsFile, pars) = False Then
                MsgBox("Error passing parameters", MsgBoxStyle.Critical, "Create video files")
            End If

            Dim ejecutable As New Process()
            Dim ReadResults As Boolean = True
            Try
                'creo el proceso y ejecuto
                ejecutable.StartInfo.UseShellExecute = False
                ejecutable.StartInfo.FileName = System.IO.Path.GetFullPath(Util.GetAbsolutePath(My.Settings.VideoTools, False))
                ejecutable.StartInfo.CreateNoWindow = True
                ' The path is quoted so that a temp path containing spaces reaches VideoTools as a
                ' single argument.
                ejecutable.StartInfo.Arguments = String.Concat("""", VideoToolsFile, """")
                ejecutable.Start()
                'Deshabilito el formulario
                Me.Enabled = False 'desactivo el form
                ' Polls every 100 ms with no timeout. DoEvents keeps the window repainting while
                ' it is disabled, and the disabled form blocks a second export from being started
                ' meanwhile.
                Do Until ejecutable.HasExited = True 'espero a que termine el process
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                Loop
                Me.Enabled = True
                Try
                    ' Focus errors are swallowed so they cannot reach the outer catch and skip
                    ' reading the results.
                    Me.Focus()
                Catch
                End Try
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "VideoTools app")
                ReadResults = False
            End Try
            If ReadResults = True Then
                'levanto los parametros que vinieron del video tools para actualizar las propiedades
                If Util.DeSerializeOBJ_FromFile(VideoToolsFile, pars) = True Then
                    With pars.Result
                        GlobalSettings.MainWindow.Encode_CheckPlayVideo = pars.Result.OptionPlayVideoFile
                    End With
                End If
            End If
            Try
                System.IO.File.Delete(VideoToolsFile)
            Catch
            End Try

        End If
        ' Each delete has its own Try so that one failed delete does not stop the others.
        Try
            System.IO.File.Delete(videofile) 'borro el archivo de imagen temporal
        Catch
        End Try
        Try
            System.IO.File.Delete(savedAudio)
        Catch
        End Try

        ' Closes whether or not the encode succeeded.
        Me.Close()
    End Sub
#End Region
#Region "EXPORT VIDEO AND PROJECT AUDIO"
    ''' <summary>
    ''' Same flow as the still-image export, but the source video is the project's own video file
    ''' and no image is written. Load enables this button only when the project has a video file.
    ''' </summary>
    Private Sub btnExpVideoMix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpVideoMix.Click
        Dim savedAudio As String = System.IO.Path.GetTempFileName & ".wav"

        If Export.ExportToAudio(wProject, savedAudio, Export.AudioFormatEnum.Wave, Me, False) Then
            Dim VideoToolsFile As String = System.IO.Path.GetTempFileName 'armo la ruta del archivo de datos
            'armo los datos que voy a pasar en el archivo
            Dim pars As New vtParameters
            pars.Mode = vtParameters.ModeEnum.Encode
            With pars.EncodeOptions
                .GetBitrateFromSource = False
                .OutputFile = ""
                .ReadOnlyTextBoxes = True
                .SourceAudio = savedAudio
                ' The project's video file is passed by path as it stands; unlike the still-image
                ' case, no temporary copy is made, so only the WAV is deleted afterwards.
                .SourceVideo = wProject.Video.VideoFile
                .BrowseOutputFileOnLoad = True
                .StartWhenLoaded = False
                .CloseWhenFinished = True
                .OptionPlayVideoFile = GlobalSettings.MainWindow.Encode_CheckPlayVideo
            End With
            If Util.SerializeOBJ_ToFile(VideoToolsFile, pars) = False Then
                MsgBox("Error passing parameters", MsgBoxStyle.Critical, "Create video files")
            End If

            Dim ejecutable As New Process()
            Dim ReadResults As Boolean = True
            Try
                'creo el proceso y ejecuto
                ejecutable.StartInfo.UseShellExecute = False
                ejecutable.StartInfo.FileName = System.IO.Path.GetFullPath(Util.GetAbsolutePath(My.Settings.VideoTools, False))
                ejecutable.StartInfo.CreateNoWindow = True
                ejecutable.StartInfo.Arguments = String.Concat("""", VideoToolsFile, """")
                ejecutable.Start()
                'Deshabilito el formulario
                Me.Enabled = False 'desactivo el form
                Do Until ejecutable.HasExited = True 'espero a que termine el process
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                Loop
                Me.Enabled = True
                Try
                    Me.Focus()
                Catch
                End Try
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "VideoTools app")
                ReadResults = False
            End Try
            If ReadResults = True Then
                'levanto los parametros que vinieron del video tools para actualizar las propiedades
                If Util.DeSerializeOBJ_FromFile(VideoToolsFile, pars) = True Then
                    With pars.Result
                        GlobalSettings.MainWindow.Encode_CheckPlayVideo = pars.Result.OptionPlayVideoFile
                    End With
                End If
            End If
            Try
                System.IO.File.Delete(VideoToolsFile)
            Catch
            End Try
        End If
        Try
            System.IO.File.Delete(savedAudio)
        Catch
        End Try
        ' Closes whether or not the export or encode succeeded.
        Me.Close()
    End Sub
#End Region

End Class
