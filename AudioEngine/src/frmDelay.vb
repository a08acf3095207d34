' Editor window for the delay effect, with left and right knobs for time, feedback and mix plus a
' link toggle. Knob changes are sent to VSTDelay in knob units through
' Program_SetDeNormalizedParameter at indices 0 to 5, and the link button writes parameter 6
' directly. In the other direction, VSTDelay's evUpdateControls makes the form read all seven
' values back and repaint. VSTDelay must be assigned before the knobs are moved or the effect
' raises updates.
Partial Public Class frmDelay

    ''' <summary>
    ''' Declared WithEvents so the form receives evUpdateControls; every knob handler dereferences
    ''' it.
    ''' </summary>
    Public WithEvents VSTDelay As DrateRix.FxDelay
    ''' <summary>
    ''' Each knob's MinValue and MaxValue are assigned in LoadGFControls from FxDelay's shared range
    ''' tables, using the same parameter index its ValueChanged handler writes.
    ''' </summary>
    Private WithEvents DelayTimeL As GUIControls.GFPotParameter = New GUIControls.GFPotParameter("Time", "ms", 32, 32)
    Private WithEvents DelayFeedBackL As GUIControls.GFPotParameter = New GUIControls.GFPotParameter("Feedback", "", 32, 32)
    Private WithEvents DelayMixL As GUIControls.GFPotParameter = New GUIControls.GFPotParameter("Mix", "", 32, 32)

    Private WithEvents DelayTimeR As GUIControls.GFPotParameter = New GUIControls.GFPotParameter("Time", "ms", 32, 32)
    Private WithEvents DelayFeedBackR As GUIControls.GFPotParameter = New GUIControls.GFPotParameter("Feedback", "", 32, 32)
    Private WithEvents DelayMixR As GUIControls.GFPotParameter = New GUIControls.GFPotParameter("Mix", "", 32, 32)
    Private WithEvents LinkButton As GUIControls.GFButton = New GUIControls.GFButton("Link", "Link both channels")

    ''' <summary>
    ''' Pen width scales with DPI so the separator lines keep their thickness on high-DPI displays.
    ''' </summary>
    Dim LinePen As New Pen(Color.Gray, DPI.ScaleY(2))
    ''' <summary>
    ''' Set only after all seven controls have been positioned and added.
    ''' </summary>
    Dim Loaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmDelay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The container is attached and DPI scaling applied before the controls are laid out and
        ' added.
        CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        LoadGFControls()
    End Sub

    ''' <summary>
    ''' The left channel's knobs sit under the left separator lines (x 16 to 216), the right
    ''' channel's under the right ones (x 280 to 480), each 60 wide at a step of 70, and the link
    ''' button between the two groups.
    ''' </summary>
    Private Sub LoadGFControls()
        Me.GfControlContainer1.BackColor = Color.WhiteSmoke

        Dim Rec As New Rectangle(16, 24, 60, 70)
        Me.DelayTimeL.Rect = Rec
        Rec.Offset(70, 0)
        Me.DelayFeedBackL.Rect = Rec
        Rec.Offset(70, 0)
        Me.DelayMixL.Rect = Rec
        Rec.X = 280
        Me.DelayTimeR.Rect = Rec
        Rec.Offset(70, 0)
        Me.DelayFeedBackR.Rect = Rec
        Rec.Offset(70, 0)
        Me.DelayMixR.Rect = Rec
        Me.LinkButton.Rect = New Rectangle(222, 47, 52, 24)

        ' Ranges come from the same indices the handlers below write, so a knob's travel maps onto
        ' that parameter's range; feedback and mix display as percentages.
        Me.DelayTimeL.MinValue = DrateRix.FxDelay.MinValues(0)
        Me.DelayTimeL.MaxValue = DrateRix.FxDelay.MaxValues(0)
        Me.DelayTimeL.FormatString = "#0"
        Me.DelayFeedBackL.MinValue = DrateRix.FxDelay.MinValues(1)
        Me.DelayFeedBackL.MaxValue = DrateRix.FxDelay.MaxValues(1)
        Me.DelayFeedBackL.FormatString = "#0%"
        Me.DelayMixL.MinValue = DrateRix.FxDelay.MinValues(2)
        Me.DelayMixL.MaxValue = DrateRix.FxDelay.MaxValues(2)
        Me.DelayMixL.FormatString = "#0%"
        Me.DelayTimeR.MinValue = DrateRix.FxDelay.MinValues(3)
        Me.DelayTimeR.MaxValue = DrateRix.FxDelay.MaxValues(3)
        Me.DelayTimeR.FormatString = "#0"
        Me.DelayFeedBackR.MinValue = DrateRix.FxDelay.MinValues(4)
        Me.DelayFeedBackR.MaxValue = DrateRix.FxDelay.MaxValues(4)
        Me.DelayFeedBackR.FormatString = "#0%"
        Me.DelayMixR.MinValue = DrateRix.FxDelay.MinValues(5)
        Me.DelayMixR.MaxValue = DrateRix.FxDelay.MaxValues(5)
        Me.DelayMixR.FormatString = "#0%"

        Me.GfControlContainer1.AddControl(Me.DelayTimeL)
        Me.GfControlContainer1.AddControl(Me.DelayFeedBackL)
        Me.GfControlContainer1.AddControl(Me.DelayMixL)
        Me.GfControlContainer1.AddControl(Me.DelayTimeR)
        Me.GfControlContainer1.AddControl(Me.DelayFeedBackR)
        Me.GfControlContainer1.AddControl(Me.DelayMixR)
        Me.GfControlContainer1.AddControl(Me.LinkButton)
        Me.Loaded = True
    End Sub

    '-------------------------------------
    '-------------- Graphics -------------
    '-------------------------------------
    Private Sub GfControlContainer1_Post_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GfControlContainer1.Post_Paint
        ' Draws four separators at one DPI-scaled height, over x 16 to 80 and 160 to 216 for the
        ' left group and 280 to 344 and 430 to 480 for the right, leaving gaps between each pair.
        Dim Y As Integer = DPI.ScaleY(16)
        e.Graphics.DrawLine(LinePen, DPI.ScaleX(16), Y, DPI.ScaleX(80), Y)
        e.Graphics.DrawLine(LinePen, DPI.ScaleX(160), Y, DPI.ScaleX(216), Y)
        e.Graphics.DrawLine(LinePen, DPI.ScaleX(280), Y, DPI.ScaleX(344), Y)
        e.Graphics.DrawLine(LinePen, DPI.ScaleX(430), Y, DPI.ScaleX(480), Y)
    End Sub

    '-------------------------------------
    '--------------  Logic  --------------
    '-------------------------------------
    Private Sub VSTDelay_evUpdateControls() Handles VSTDelay.evUpdateControls

        With VSTDelay
            ' Values are read back in knob units, matching the MinValue and MaxValue set in
            ' LoadGFControls.
            Me.DelayTimeL.CurValue = .Program_GetDeNormalizedParamValue(0)
            Me.DelayFeedBackL.CurValue = .Program_GetDeNormalizedParamValue(1)
            Me.DelayMixL.CurValue = .Program_GetDeNormalizedParamValue(2)
            Me.DelayTimeR.CurValue = .Program_GetDeNormalizedParamValue(3)
            Me.DelayFeedBackR.CurValue = .Program_GetDeNormalizedParamValue(4)
            Me.DelayMixR.CurValue = .Program_GetDeNormalizedParamValue(5)
            ' Parameter 6 is treated as a flag: above 0.5 counts as linked and turns the button
            ' green, otherwise red.
            If .Program_GetDeNormalizedParamValue(6) > 0.5 Then
                Me.LinkButton.SetColor(GUIControls.GFButton.GFButtonColor.Green)
            Else
                Me.LinkButton.SetColor(GUIControls.GFButton.GFButtonColor.Red)
            End If

            ' Repaints the form, including the separator lines.
            Me.Refresh()
        End With

    End Sub


    Private Sub LinkButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LinkButton.MouseUp
        ' Reads the normalized link value through VSTDelay's default property. Turning link on
        ' writes 1 and then writes the left channel's three normalized values back, so the effect
        ' receives them again while linked; turning it off only writes 0.
        If VSTDelay(6) > 0.5 Then
            VSTDelay.Program_SetParameter(6, 0)
        Else
            VSTDelay.Program_SetParameter(6, 1)
            VSTDelay.Program_SetParameter(0, VSTDelay(0))
            VSTDelay.Program_SetParameter(1, VSTDelay(1))
            VSTDelay.Program_SetParameter(2, VSTDelay(2))
        End If
    End Sub

    ''' <summary>
    ''' NewValue arrives in knob units, the same units as the ranges taken from FxDelay.MinValues
    ''' and MaxValues.
    ''' </summary>
    Private Sub DelayTimeL_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayTimeL.ValueChanged
        VSTDelay.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    Private Sub DelayFeedBackL_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayFeedBackL.ValueChanged
        VSTDelay.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

    Private Sub DelayMixL_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayMixL.ValueChanged
        VSTDelay.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub

    Private Sub DelayTimeR_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayTimeR.ValueChanged
        ' Right-channel knobs write parameters 3 to 5, mirroring the left channel's 0 to 2.
        VSTDelay.Program_SetDeNormalizedParameter(3, NewValue)
    End Sub


    Private Sub DelayFeedBackR_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayFeedBackR.ValueChanged
        VSTDelay.Program_SetDeNormalizedParameter(4, NewValue)
    End Sub

    Private Sub DelayMixR_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayMixR.ValueChanged
        VSTDelay.Program_SetDeNormalizedParameter(5, NewValue)
    End Sub


End Class
