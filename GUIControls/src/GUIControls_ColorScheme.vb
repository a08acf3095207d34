''' <summary>
''' The colour palettes shared by the strips and the host program. Types declared here are also
''' reachable without the module name, as members of GUIControls.
''' </summary>
Public Module GUIControls_ColorScheme

    ''' <summary>
    ''' A title bar colour pair: Color1 is the light end of the gradient, Color2 the full colour.
    ''' </summary>
    Public Class GFColor
        Public Color1 As Color
        Public Color2 As Color

        Private Shared ColorList() As Color = {Color.SteelBlue, Color.CadetBlue, Color.Peru, Color.SeaGreen,
                                               Color.IndianRed, Color.MediumPurple, Color.Goldenrod, Color.SlateGray}

        Public Sub New(ByVal Color1 As Color, ByVal Color2 As Color)
            Me.Color1 = Color1
            Me.Color2 = Color2
        End Sub

        ''' <summary>
        ''' Any index is valid: it wraps round the palette, so 8 gives the same pair as 0.
        ''' </summary>
        Public Shared Function GetColorObj(ByVal Index As Integer) As GFColor
            Dim i As Integer = ((Index Mod ColorList.Length) + ColorList.Length) Mod ColorList.Length
            Return New GFColor(ColorsUtil.MergeColors(ColorList(i), Color.White, 0.5), ColorList(i))
        End Function
    End Class

    Public Class ColorSettings
        ''' <summary>
        ''' ARGB values offered to new audio channels for their events.
        ''' </summary>
        Public Shared AudioChn_ColorList() As Integer = {Color.SteelBlue.ToArgb, Color.SeaGreen.ToArgb, Color.Peru.ToArgb, Color.IndianRed.ToArgb,
                                                         Color.MediumPurple.ToArgb, Color.CadetBlue.ToArgb, Color.Goldenrod.ToArgb, Color.OliveDrab.ToArgb}

        Private Shared MidiEventColors() As Color = {Color.LightSkyBlue, Color.LightGreen, Color.Khaki, Color.LightSalmon, Color.Plum, Color.PaleTurquoise}

        ''' <summary>
        ''' Event colour of the Index-th MIDI track; it wraps round the list.
        ''' </summary>
        Public Shared Function MidiEventColor(ByVal Index As Integer) As Color
            Return MidiEventColors(((Index Mod MidiEventColors.Length) + MidiEventColors.Length) Mod MidiEventColors.Length)
        End Function
    End Class

End Module
