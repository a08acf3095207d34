' Hosts one VSTFx plugin in a form. For plugins without an editor, CreateGUI builds a row per
' parameter (name label, scroll bar, value label), all tied together by the parameter index in
' Tag. Scroll events push values to the plugin, and UpdateParameter reads them back. The preset
' drop-down is rebuilt each time it opens from the plugin's built-in programs and the .preset
' files under VST.PresetsPath. Closing the form by the user only hides it, so the same instance
' and its controls stay alive.
Imports System.Windows.Forms
Imports System

Public Class frmVSTHolder
    ''' <summary>
    ''' Pairs a program name with its original plugin program number, so the list can be sorted by
    ''' name and still select the right program.
    ''' </summary>
    Private Class VstProgramNameClass
        Implements IComparable(Of VstProgramNameClass)

        Public ProgramName As String
        Public Index As Integer
        Public Sub New(ByVal ProgramName As String, ByVal index As Integer)
            Me.ProgramName = ProgramName
            Me.Index = index
        End Sub
        Public Function CompareTo(ByVal other As VstProgramNameClass) As Integer Implements System.IComparable(Of VstProgramNameClass).CompareTo
            ' Sorting is by name only; duplicate names stay as separate entries, each with its own
            ' Index.
            Return Me.ProgramName.CompareTo(other.ProgramName)
        End Function
    End Class

    Public WithEvents VST As VSTFx
    ''' <summary>
    ''' Set once ScaleToDPI has run, so repeated calls do not scale sizes and images again.
    ''' </summary>
    Private Scaled As Boolean

    Public ReadOnly Property ToolStrip1_Height As Integer
        Get
            Return ToolStrip1.Height
        End Get
    End Property

    ''' <summary>
    ''' The menu is rebuilt from scratch on every opening, so new or deleted preset files show up
    ''' without any other refresh.
    ''' </summary>
    Private Sub BtnPreset_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPreset.DropDownOpening
        'este evento construye el menú que muestra los presets disponibles.
        BtnPreset.DropDownItems.Clear()

        Dim DefaultProgramItem As New ToolStripMenuItem("Default")
        DefaultProgramItem.Font = ToolStripLabel2.Font

        'cargamos los presets por defecto del plugin
        If VST.Program_Count > 0 Then
            Dim DefaultPrograms As New List(Of VstProgramNameClass)
            For i As Integer = 0 To VST.Program_Count - 1
                DefaultPrograms.Add(New VstProgramNameClass(VST.Program_GetProgramName(i), i))
            Next

            DefaultPrograms.Sort()

            For i As Integer = 0 To DefaultPrograms.Count - 1
                Dim NewProgramItem As ToolStripMenuItem = DefaultProgramItem.DropDownItems.Add(DefaultPrograms(i).ProgramName, Nothing, AddressOf Preset_Click)
                ' The "//" prefix marks built-in programs so Preset_Click can tell them from the
                ' file paths stored in user items; for example, program 5 gets Tag "//5".
                NewProgramItem.Tag = "//" & DefaultPrograms(i).Index
            Next

            BtnPreset.DropDownItems.Add(DefaultProgramItem)
        End If

        'cargamos los presets de usuario.
        If System.IO.Directory.Exists(VST.PresetsPath) Then
            Dim PresetFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            Try
                ' Any failure while listing files leaves PresetFiles as Nothing, and the user
                ' section is then skipped instead of raising.
                PresetFiles = My.Computer.FileSystem.GetFiles(VST.PresetsPath, FileIO.SearchOption.SearchAllSubDirectories, "*.preset")
            Catch ex As Exception
                PresetFiles = Nothing
            End Try

            If Not PresetFiles Is Nothing Then
                If PresetFiles.Count > 0 Then
                    ' The separator is added only when at least one .preset file exists.
                    BtnPreset.DropDownItems.Add("-")
                    For Each ThisPreset As String In PresetFiles
                        Dim TSMi As ToolStripMenuItem = BtnPreset.DropDownItems.Add(System.IO.Path.GetFileNameWithoutExtension(ThisPreset), Nothing, AddressOf Preset_Click)
                        TSMi.Font = ToolStripLabel2.Font
                        TSMi.Tag = ThisPreset
                    Next
                End If
            End If
        End If

    End Sub

    Private Sub Preset_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim TSMI As ToolStripMenuItem = sender
        If Strings.Left(TSMI.Tag, 2) = "//" Then
            'el preset seleccionado es uno de los presets "internos", es decir, uno de aquellos que se
            'suministran con el plugin.
            Dim presetIndex As Integer = Replace(TSMI.Tag, "//", "")
            BtnSave.ToolTipText = "Save to " & TSMI.Text
            BtnPreset.Text = TSMI.Text
            ' Reloads the state from the temp file, switches to the chosen program, and writes the
            ' result back, so the temp file holds the current program afterwards.
            VST.Program_LoadFromFile(VST.TmpFilePath)
            VST.Program_SetProgram(presetIndex)
            VST.Program_SaveToFile(VST.TmpFilePath)
            ' Plugins with their own editor have no generated controls, so only generated sliders
            ' need refreshing.
            If Not VST.Info.HasEditor Then UpdateAllParameters()
        ElseIf InStr(TSMI.Tag, ".preset", CompareMethod.Text) > 0 Then
            'el preset seleccionado es uno de usuario.
            Dim presetName As String = System.IO.Path.GetFileNameWithoutExtension(TSMI.Tag)
            BtnSave.ToolTipText = "Save to " & TSMI.Text
            BtnPreset.Text = TSMI.Text
            ' Tag holds the full path of the user preset file.
            VST.Program_LoadFromFile(TSMI.Tag)
            If Not VST.Info.HasEditor Then UpdateAllParameters()
        End If
    End Sub

    Private Sub BtnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSaveAs.Click
        Dim dialog As New frmVSTSaveDialog
        dialog.PresetsPath = VST.PresetsPath
        ' The dialog is prefilled with the current preset name; nothing is saved unless it returns
        ' OK.
        dialog.PresetName = BtnPreset.Text
        If dialog.ShowDialog() = DialogResult.OK Then
            If Not VST.Program_SaveToFile(VST.PresetsPath & "\" & dialog.PresetName & ".preset") Then
                MsgBox("Error saving preset")
            End If
        End If
    End Sub

    Private Sub BtnSave_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.ButtonClick
        ' Overwrites or creates PresetsPath\<current preset label>.preset; for a built-in program
        ' this writes a user file named after that program.
        If Not VST.Program_SaveToFile(VST.PresetsPath & "\" & BtnPreset.Text & ".preset") Then
            MsgBox("Error saving preset")
        End If
    End Sub

    Private Sub btnBypass_Click(sender As Object, e As EventArgs) Handles btnBypass.Click
        VST.Bypass = Not VST.Bypass
    End Sub

    ''' <summary>
    ''' The button mirrors the plugin's state whenever the plugin raises BypassChanged, not only
    ''' after clicks here.
    ''' </summary>
    Private Sub VST_BypassChanged(Sender As VSTFx) Handles VST.BypassChanged
        btnBypass.Checked = Sender.Bypass
    End Sub

    Private Sub frmVSTHolder_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'cuando se desea cerrar el formulario, lo que realmente hacemos es ocultarlo y cancelar el cierre.
        If e.CloseReason = CloseReason.UserClosing Then
            Me.Hide()
            e.Cancel = True
        End If
    End Sub

    'Esta rutina rellena el contenedor de parámetros con los controles típicos para los parámetros: una ScrollBar:
    'un Label a la izquierda, con el nombre del parámetro; y otro a la derecha con el valor actual.
    Public Sub CreateGUI(ByVal VST As VSTFx)
        ' Plugins that supply an editor get no generated controls.
        If VST.Info.HasEditor = True Then Exit Sub
        Dim X, Y As Integer
        For i As Integer = 0 To VST.Program_TotalParams - 1
            ' Rows are 36 units apart, starting at 4, so at 96 DPI parameter 2 starts at Y = 76.
            Y = DPI.ScaleY(36 * i + 4)

            Dim lblName As New Label
            lblName.AutoSize = True
            lblName.BackColor = Color.Transparent
            Dim ParamLabel As String = VST.Program_GetParamLabel(i)
            Dim ParamName As String = VST.Program_GetParamName(i)
            ' The label in brackets is shown only when it differs from the name.
            If ParamName <> ParamLabel Then lblName.Text = ParamName & " (" & ParamLabel & ")" Else lblName.Text = ParamName
            lblName.Left = DPI.ScaleX(4)
            lblName.Top = Y

            Dim hsBar As New HScrollBar
            ' The highest value a user can reach is Maximum - LargeChange + 1, so this makes the
            ' usable range 0..100.
            hsBar.Maximum = 100 + hsBar.LargeChange - 1
            hsBar.Left = DPI.ScaleX(4)
            hsBar.Top = Y + DPI.ScaleY(14)
            hsBar.Width = DPI.ScaleX(200)
            hsBar.Height = DPI.ScaleY(16)

            Dim lblValue As New Label
            lblValue.AutoSize = True
            lblValue.BackColor = Color.Transparent
            lblValue.Left = hsBar.Right + DPI.ScaleX(4)
            lblValue.Top = Y + DPI.ScaleY(14)
            lblValue.Text = VST.Program_GetParamDisplay(i)

            ' The shared index in Tag lets UpdateParameter find this row's bar and value label;
            ' the name label has no Tag, so it is never overwritten.
            lblValue.Tag = i
            hsBar.Tag = i

            CtrlContainer1.Controls.Add(lblValue)
            CtrlContainer1.Controls.Add(lblName)
            CtrlContainer1.Controls.Add(hsBar)

            AddHandler hsBar.Scroll, AddressOf HScrollBar_Scroll

            ' Sets the bar's starting position and value text from the plugin's current parameter.
            UpdateParameter(i)

            If lblValue.Right > X Then X = lblValue.Right

            ' Puts the bar at the top of the z-order, above the labels of its row.
            hsBar.BringToFront()
        Next

        Dim NewClientSize As Size = ClientSize
        ' Y is the top of the last row, so one more row height fits it; with no parameters Y stays
        ' 0 and the height is toolbar + 36.
        NewClientSize.Height = ToolStrip1.Height + Y + DPI.ScaleY(36)
        ' The width only grows, to fit the rightmost value label.
        If X > NewClientSize.Width Then NewClientSize.Width = X
        ClientSize = NewClientSize
    End Sub

    Private Sub HScrollBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        If sender Is Nothing Then Exit Sub

        If TypeOf sender Is HScrollBar Then
            Dim HSB As HScrollBar = sender
            Dim Index As Integer = HSB.Tag
            ' Maps the 0..100 bar to the plugin's 0..1 range; for example, Value 37 sends 0.37.
            VST.Program_SetParameter(Index, HSB.Value / 100)
            UpdateParameter(Index)
        End If
    End Sub

    Private Sub UpdateParameter(ByVal Index As Integer)
        For Each ctrl As Control In CtrlContainer1.Controls
            If TypeOf ctrl Is Label AndAlso ctrl.Tag IsNot Nothing Then
                Dim LBL As Label = ctrl
                Dim TagIndex As Integer = LBL.Tag
                ' Shows the plugin's own display text for the value rather than the raw number.
                If TagIndex = Index Then LBL.Text = VST.Program_GetParamDisplay(TagIndex)
            ElseIf TypeOf ctrl Is HScrollBar AndAlso ctrl.Tag IsNot Nothing Then
                Dim HSB As HScrollBar = ctrl
                Dim TagIndex As Integer = HSB.Tag
                ' Converts back to the bar scale; for example, 0.37 becomes 37.
                If TagIndex = Index Then HSB.Value = VST(TagIndex) * 100
            End If
        Next
    End Sub

    Private Sub UpdateAllParameters()
        For i As Integer = 0 To VST.Program_TotalParams
            UpdateParameter(i)
        Next
    End Sub

    Protected Sub ScaleToDPI()
        ' At 96 DPI no scaling is needed.
        If DPI.GetDpiX = 96 Then Exit Sub
        If Scaled = False Then
            Me.Width = DPI.ScaleX(Me.Width)
            Me.Height = DPI.ScaleY(Me.Height)

            Dim size As Size = ToolStrip1.ImageScalingSize
            size.Width = DPI.ScaleX(size.Width)
            size.Height = DPI.ScaleY(size.Height)
            ToolStrip1.ImageScalingSize = size

            For Each ctrl As Object In ToolStrip1.Items
                If TypeOf ctrl Is ToolStripItem Then
                    Dim tsItem As ToolStripItem = ctrl
                    If tsItem.Image IsNot Nothing Then
                        ' Each toolbar image is resampled into a new Bitmap at the scaled size,
                        ' matching the scaled ImageScalingSize.
                        Dim bmp As New Bitmap(tsItem.Image, DPI.ScaleX(tsItem.Image.Width), DPI.ScaleY(tsItem.Image.Height))
                        tsItem.Image = bmp
                    End If
                End If
            Next

            Scaled = True
        End If
    End Sub

End Class
