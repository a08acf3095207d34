''' <summary>
''' Shows and edits one aux send as a title, a level pot with a dB readout, pre-fader and mute
''' buttons, and a pan bar inside a box with cut corners. Update copies the AuxData object into the
''' child controls. The child event handlers write user changes back into that same AuxData and
''' raise SettingsChanged with its ID, so AuxData must be assigned before either runs. Children are
''' built in the constructor at 96-dpi positions but attached only in Created, and the border path
''' is rebuilt from Rect when the panel is scaled.
''' </summary>
Public Class GFAuxPanel
    Inherits GFControlClass

    ''' <summary>
    ''' Read and written without a null check by Update and by every child event handler.
    ''' </summary>
    Public AuxData As iAudioChannelDefinitions.AuxDataClass
    Public ReadOnly minLevel As Double
    Public ReadOnly maxLevel As Double
    Public BackBrush As SolidBrush
    Private CurValue As Double

    Private WithEvents lblTitle As GFLabel
    Private WithEvents Pot As GFPotCtrl
    Private WithEvents btnPRE As GFButton
    Private WithEvents lblLevel As GFLabel
    Private WithEvents PanCtrl As GFPanControl
    Private WithEvents btnMute As GFButton
    ''' <summary>
    ''' Rebuilt from Rect by CreateShapePath and drawn on each paint.
    ''' </summary>
    Private BorderPath As System.Drawing.Drawing2D.GraphicsPath

    Public Event SettingsChanged(AuxID As Object)

    Public Sub New()
        MyBase.New()
        ' Send levels run from -42 to +6 dB, the range of the send automation lane.
        minLevel = -42
        maxLevel = 6
        ' Default size, read by the strip to stack the panels before they are added.
        Rect = New Rectangle(0, 0, 102, 60)
        BackBrush = New SolidBrush(Color.WhiteSmoke)

        Dim SmallFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
        lblTitle = New GFLabel
        ' Child rectangles sit inside the 102x60 box: the title across the top, the pot at left
        ' with the level label and both buttons beside it, and the pan bar along the bottom.
        lblTitle.Rect = New Rectangle(3, 1, 96, 14)
        lblTitle.Font = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
        Pot = New GFPotCtrl
        Pot.Rect = New Rectangle(4, 16, 28, 28)
        lblLevel = New GFLabel
        lblLevel.Rect = New Rectangle(34, 16, 64, 14)
        lblLevel.TextAlign = ContentAlignment.MiddleRight
        btnPRE = New GFButton("PRE", "Send before the channel fader")
        btnPRE.Rect = New Rectangle(34, 31, 30, 14)
        btnPRE.Font = SmallFont
        btnMute = New GFButton("M", "Mute this send")
        btnMute.Rect = New Rectangle(68, 31, 30, 14)
        btnMute.Font = SmallFont
        PanCtrl = New GFPanControl
        PanCtrl.Rect = New Rectangle(4, 46, 94, 12)
    End Sub

    Public Sub SetColor(ByVal Index As Integer)
        Pot.SetColorByIndex(Index)
    End Sub
    Protected Overrides Sub Created()
        AddControl(lblTitle, False)
        AddControl(Pot, False)
        AddControl(lblLevel, False)
        AddControl(btnPRE, False)
        AddControl(btnMute, False)
        AddControl(PanCtrl, False)
        CreateShapePath()
    End Sub

    Public Overrides Sub Handler_Click(sender As Object, X As Integer, Y As Integer, Button As KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(sender As Object, e As MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseMove(sender As Object, e As MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseUp(sender As Object, e As MouseEventArgs)
    End Sub

    ''' <summary>
    ''' No value is assigned, so the function returns False; only the background and border are
    ''' drawn here.
    ''' </summary>
    Public Overrides Function Handler_Paint(sender As Object, e As PaintEventArgs) As Boolean
        With e.Graphics
            .ResetTransform()
            .FillRectangle(BackBrush, Rect)
            .DrawPath(Pens.Gray, BorderPath)
        End With
    End Function

    Protected Overrides Sub ScaleByDPI(Optional KeepPosition As Boolean = False)
        ' With KeepPosition only the size scales; e.g. at 144 dpi the 102x60 default becomes
        ' 153x90.
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)

        ' Rebuilt after the resize because GetPoint reads Rect.
        CreateShapePath()

        ' Handle evtl. Child-Controls
        For Each ctrl In GetChildControls()
            ctrl.addControl_ScaleByDPI(False)
        Next

    End Sub

    Public Overrides Sub Handler_OffsetRectangle(addX As Integer, addY As Integer)
        CreateShapePath()
        MyBase.Handler_OffsetRectangle(addX, addY)
    End Sub

    Public Sub Update()
        lblTitle.Text = AuxData.Name

        ' Maps the level to 0..1 along the -42..+6 range as (level-min)/(max-min); e.g. -18 dB
        ' gives -24/-48 = 0.5. Levels outside the range are not clamped.
        Dim pos As Double = (minLevel - AuxData.Level) / (minLevel - maxLevel)

        Pot.Value = pos
        ' Turns the position back into dB rounded to 0.1, the same rounding Pot_ValueChanged uses:
        ' 48*0.5-42 = -18, shown as -18.0 dB.
        Dim lvl As Double = Math.Round(Math.Abs(minLevel - maxLevel) * pos + minLevel, 1)

        'Level setzen
        lblLevel.Text = Format(lvl, "#0.0 dB")

        'Pan
        PanCtrl.Value = AuxData.Pan
        SetColor(AuxData.AuxNumber)

        ' The button colour doubles as the stored state, because the click handlers read
        ' UsingDefaultColor to decide the new value.
        If AuxData.isPreFader Then
            btnPRE.SetColor(GFButton.GFButtonColor.SkyBlue)
        Else
            btnPRE.SetColor(GFButton.GFButtonColor.Default)
        End If

        If AuxData.Muted Then
            btnMute.SetColor(GFButton.GFButtonColor.Yellow)
            lblTitle.ForegroundColor = Color.DimGray
            lblLevel.ForegroundColor = Color.DimGray
            PanCtrl.BackBrush = Brushes.DimGray
            Pot.Grayed = True
        Else
            btnMute.SetColor(GFButton.GFButtonColor.Default)
            lblTitle.ForegroundColor = Color.Black
            lblLevel.ForegroundColor = Color.Black
            PanCtrl.SetDefaultColors()
            Pot.Grayed = False
        End If


    End Sub

    '#################################################

    Private Sub CreateShapePath()

        ' The path is built in a temporary object and swapped in afterwards, so BorderPath always
        ' refers to a complete path and the old one is disposed only once it has been replaced.
        Dim tmpBorderPath As New Drawing2D.GraphicsPath
        ' Corner points sit 2% in from each edge, and each short two-point curve joins one edge to
        ' the next, cutting the corners.
        Dim pNW As PointF = GetPoint(0.02, 0)
        Dim pNE As PointF = GetPoint(0.98, 0)
        Dim pNEE As PointF = GetPoint(1, 0.02)
        Dim pSEE As PointF = GetPoint(1, 0.98)
        Dim pSE As PointF = GetPoint(0.98, 1)
        Dim pSW As PointF = GetPoint(0.02, 1)
        Dim pSWW As PointF = GetPoint(0, 0.98)
        Dim pNWW As PointF = GetPoint(0, 0.02)

        tmpBorderPath.AddLine(pNW, pNE)
        tmpBorderPath.AddCurve({pNE, pNEE})
        tmpBorderPath.AddLine(pNEE, pSEE)
        tmpBorderPath.AddCurve({pSEE, pSE})
        tmpBorderPath.AddLine(pSE, pSW)
        tmpBorderPath.AddCurve({pSW, pSWW})
        tmpBorderPath.AddLine(pSWW, pNWW)
        tmpBorderPath.AddCurve({pNWW, pNW})
        Dim oldBorderPath As Drawing2D.GraphicsPath = BorderPath
        BorderPath = tmpBorderPath
        If oldBorderPath IsNot Nothing Then oldBorderPath.Dispose()

    End Sub

    Private Function GetPoint(Xpos As Double, Ypos As Double) As PointF
        ' Turns fractions of the size into absolute coordinates; for a 102-wide Rect at X=0, 0.98
        ' gives 99.96.
        Return New PointF(Rect.Width * Xpos + Rect.Left, Rect.Height * Ypos + Rect.Top)
    End Function

    Private Sub PanCtrl_ValueChanged(NewValue As Double) Handles PanCtrl.ValueChanged
        AuxData.Pan = NewValue
        RaiseEvent SettingsChanged(AuxData.ID)
    End Sub

    Private Sub Pot_ValueChanged(NewValue As Double) Handles Pot.ValueChanged
        ' Inverse of the Update mapping: NewValue 0.75 gives 48*0.75-42 = -6.0 dB.
        Dim level As Double = Math.Round(Math.Abs(minLevel - maxLevel) * NewValue + minLevel, 1)
        CurValue = level
        AuxData.Level = level
        RaiseEvent SettingsChanged(AuxData.ID)
    End Sub

    Private Sub btnMute_Click(Button As KeyEventArgs) Handles btnMute.Click
        ' This is True while the button still shows the default, unmuted colour, so each click
        ' flips the stored mute state; Update then sets the colour again from AuxData.
        AuxData.Muted = btnMute.UsingDefaultColor
        RaiseEvent SettingsChanged(AuxData.ID)
    End Sub

    Private Sub btnPRE_Click(Button As KeyEventArgs) Handles btnPRE.Click
        ' Same toggle for pre-fader, keyed off the colour that Update gives the button.
        AuxData.isPreFader = btnPRE.UsingDefaultColor
        RaiseEvent SettingsChanged(AuxData.ID)
    End Sub

End Class
