''' <summary>
''' Editor of FxBandTest: the Q knob, and one bar per analysed band showing its level from -60 dB
''' (empty) to 0 dB (full height). The effect reports levels from the audio thread; the form keeps
''' the latest list and redraws it on its timer.
''' </summary>
Partial Public Class frmBandTest

    Public WithEvents VSTBandTest As AudioEngine.DrateRix.FxBandTest

    Private WithEvents QCtrl As New GUIControls.GFPotParameter("Q", "", 32, 32)
    Private Levels As List(Of DrateRix.FxBandTest.BandLevelClass)
    Private LevelsChanged As Boolean
    Private LevelsRect As New Rectangle(90, 8, 204, 70)
    Private BarBrush As New SolidBrush(Color.SteelBlue)
    Private Loaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub LoadGFControls()
        Me.GfControlContainer1.BackColor = Color.WhiteSmoke
        Me.QCtrl.Rect = New Rectangle(16, 4, 60, 70)
        Me.QCtrl.MinValue = DrateRix.FxBandTest.MinValues(0)
        Me.QCtrl.MaxValue = DrateRix.FxBandTest.MaxValues(0)
        Me.QCtrl.FormatString = "#0.0"
        Me.GfControlContainer1.AddControl(Me.QCtrl)
        Me.Loaded = True
        Me.Timer1.Start()
    End Sub

    Private Sub frmBandTest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        Me.ScaleToDPI()
        Me.LoadGFControls()
    End Sub

    Private Sub VSTBandTest_evUpdateControls() Handles VSTBandTest.evUpdateControls
        If Me.Loaded = True Then
            Me.QCtrl.CurValue = Me.VSTBandTest.Program_GetDeNormalizedParamValue(0)
            Me.GfControlContainer1.Refresh()
        End If
    End Sub

    Private Sub QCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles QCtrl.ValueChanged
        Me.VSTBandTest.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    ''' <summary>
    ''' Raised on the audio thread: only the list is kept here.
    ''' </summary>
    Private Sub VSTBandTest_BandLevelsUpdated(ByVal NewLevels As List(Of DrateRix.FxBandTest.BandLevelClass)) Handles VSTBandTest.BandLevelsUpdated
        Me.Levels = NewLevels
        Me.LevelsChanged = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Me.LevelsChanged Then
            Me.LevelsChanged = False
            Me.GfControlContainer1.Invalidate()
        End If
    End Sub

    Private Sub GfControlContainer1_Post_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GfControlContainer1.Post_Paint
        Dim R As New Rectangle(DPI.ScaleX(LevelsRect.X), DPI.ScaleY(LevelsRect.Y), DPI.ScaleX(LevelsRect.Width), DPI.ScaleY(LevelsRect.Height))
        e.Graphics.DrawRectangle(Pens.Gray, R)
        Dim L As List(Of DrateRix.FxBandTest.BandLevelClass) = Me.Levels
        If L Is Nothing OrElse L.Count = 0 Then Return
        Dim BarWidth As Single = R.Width / L.Count
        For Each B As DrateRix.FxBandTest.BandLevelClass In L
            If B.Level <= 0 Then Continue For
            ' -60 dB and below draws nothing, 0 dB fills the height.
            Dim Fraction As Double = Math.Min(1, Math.Max(0, (20 * Math.Log10(B.Level) + 60) / 60))
            Dim H As Single = CSng(Fraction * R.Height)
            e.Graphics.FillRectangle(BarBrush, R.X + B.BandNumber * BarWidth, R.Bottom - H, Math.Max(1.0F, BarWidth - 1), H)
        Next
    End Sub

End Class
