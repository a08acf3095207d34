''' <summary>
''' Program entry point. If the first command-line argument names an XML file that loads into
''' vtParameters, it opens the encode or extract form with those parameters and then writes the
''' object back to the same file. With no argument or a failed load, it opens the encode form
''' without parameters. In every case it frees the BASS audio library before exiting.
''' </summary>
Module mainModule

    Dim AppParameters As New vtParameters

    Public Sub Main()

        Application.EnableVisualStyles()

        Dim args() As String = System.Environment.GetCommandLineArgs()
        Dim ParametersFile As String
        If args.Count > 1 Then
            ParametersFile = args(1)
            If Not Util.DeSerializeOBJ_FromFile(ParametersFile, AppParameters) Then
                AppParameters = Nothing
            End If
        Else
            AppParameters = Nothing
        End If

        If AppParameters IsNot Nothing Then
            Select Case AppParameters.Mode
                Case vtParameters.ModeEnum.Encode
                    Dim frm As New frmVideoMix3
                    frm.LoadParameters(AppParameters)
                    frm.ShowDialog()
                Case vtParameters.ModeEnum.Extract
                    Dim frm As New frmVideoExtract
                    frm.LoadParameters(AppParameters)
                    frm.ShowDialog()
            End Select
            Util.SerializeOBJ_ToFile(args(1), AppParameters)
        Else
            Dim frm As New frmVideoMix3
            frm.ShowDialog()
        End If
        Bass.BassModule.BASS_Free()

    End Sub

End Module
