''' <summary>
''' Progress window of an export. In Bounce mode it runs the engine's fast bounce, which must be
''' initialised already, and returns OK when the whole project is rendered. In ConvertToWMA mode it
''' encodes the bounced wave file with the opened WmaEncoder.
''' </summary>
Public Class frmExport

    Public Enum formMode
        Bounce
        ConvertToWMA
    End Enum

    Public workMode As formMode = formMode.Bounce

    Public WithEvents FastBounceObj As AudioEngine.AE_FastBounce
    Public AudioEngineOBJ As AudioEngine.AE
    Public wmaEncoder As AudioEngine.WmaEncoder

    Private Working As Boolean

    Private Sub frmExport_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The result is set only after Working is cleared, because setting DialogResult closes the
        ' window and FormClosing refuses while Working is set.
        Dim Result As DialogResult = DialogResult.Cancel
        Working = True
        Application.DoEvents()

        Try
            If workMode = formMode.ConvertToWMA Then
                lblStatus.Text = "Converting to WMA..."
                Dim CurPercentage As Double
                ' Encode handles one second of audio per call and returns True at the end of the file.
                Do Until wmaEncoder.Encode(CurPercentage)
                    ProgressBar1.Value = FixBound(CInt(CurPercentage * 100), 0, 100)
                    Application.DoEvents()
                Loop
                Result = DialogResult.OK
            Else
                lblStatus.Text = "Exporting..."
                ' Start renders the whole project before it returns, reporting through UpdateStatus.
                If AudioEngineOBJ.Start() Then
                    Result = DialogResult.OK
                Else
                    MsgBox("Error: " & AudioEngineOBJ.ErrorString, MsgBoxStyle.Exclamation, "Export")
                End If
            End If
        Finally
            Working = False
            Me.DialogResult = Result
        End Try
    End Sub

    Private Sub FastBounceObj_UpdateStatus(ByVal Percentage As Integer) Handles FastBounceObj.UpdateStatus
        ' 1000 marks the end of the render.
        If Percentage = 1000 Then Percentage = 100
        ProgressBar1.Value = FixBound(Percentage, 0, 100)
        lblStatus.Text = "Exporting... " & ProgressBar1.Value & "%"
    End Sub

    Private Sub frmExport_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The render cannot be stopped half way, so the window stays until it ends.
        If Working Then e.Cancel = True
    End Sub

End Class
