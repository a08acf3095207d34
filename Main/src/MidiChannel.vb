' Routes this MIDI channel's output to a VST instrument chosen from a popup menu, and records undo
' snapshots of its signal settings. A menu click passes the item's instrument ID to the
' OutputInstrumentID setter, which unregisters the channel from the old instrument and adds it to
' the new one's MIDI inputs. ShowOutputDeviceMenu compares the stored ID before and after the menu
' to report a change. The closing region maps shared channel properties onto this class's own
' fields and base members.
Option Strict On
Imports AudioEngine
Imports GUIControls


Partial Public Class MidiChannel
    Public Property OutputInstrumentID() As Long
        Get
            Return wOutputInstID
        End Get
        Set(ByVal value As Long)
            ' Runs before wOutputInstID is overwritten, so the helper receives the previous
            ' instrument's ID.
            Project.VSTi.Util_RemoveMidiChannelFromVSTi(wOutputInstID, AudioEngineChannel.ObjectID)

            wOutputInstID = value
            Dim VST As VstInstruments.VstInstrument = Project.VSTi.GetVSTInstrument(value)
            VST.VSTFx.MidiInputs.Add(AudioEngineChannel)
        End Set
    End Property

    Public Property OutputMidiChannel() As Integer
        Get
            Return AudioEngineChannel.OutputChannel
        End Get
        Set(ByVal value As Integer)
            ' Keeps only the low four bits, so values stay in 0–15; for example, 17 And 15 gives
            ' 1.
            AudioEngineChannel.OutputChannel = value And 15
        End Set
    End Property

    Public ReadOnly Property OutputName() As String Implements iMidiChannel.OutputName
        Get
            ' An ID of 0 is shown as "-" without looking up an instrument.
            If wOutputInstID = 0 Then Return "-"

            Dim VST As VstInstruments.VstInstrument = Project.VSTi.GetVSTInstrument(wOutputInstID)
            Return VST.DisplayName
        End Get
    End Property
    Public Function ShowOutputDeviceMenu(ByVal Owner As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowOutputDeviceMenu
        Dim menu As New ContextMenu

        For Each VST As VstInstruments.VstInstrument In Project.VSTi.VSTInstrumentList
            Dim mnu As MenuItem = menu.MenuItems.Add(VST.DisplayName, New System.EventHandler(AddressOf OutputMenu_Click))
            ' OutputMenu_Click reads this ID back from the clicked item.
            mnu.Tag = VST.ID
        Next

        ' The ID is taken before the menu opens so the result can report whether a click changed
        ' it.
        Dim OldValue As String = CStr(wOutputInstID)
        menu.Show(Owner, New System.Drawing.Point(X, Y))
        ' Processes pending window messages so a click queued by the menu can reach
        ' OutputMenu_Click before the comparison.
        Application.DoEvents()
        menu.Dispose()

        If OldValue <> CStr(wOutputInstID) Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub OutputMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnu As MenuItem = DirectCast(sender, MenuItem)
        Dim VSTi_ID As Long = CLng(mnu.Tag)
        OutputInstrumentID = VSTi_ID
    End Sub

    Public Sub SaveUndoState(ByVal Title As String, ByVal UndoType As UndoStateTypeENUM, ByVal TypeID As Integer, ByVal DataStoreMode As Integer, ByVal ForceUndo As Boolean) Implements iMidiChannel.SaveUndoState
        ' ForceUndo skips the ShouldAddUndo check.
        If ForceUndo OrElse Project.Undo.ShouldAddUndo(ID, UndoType, TypeID) Then
            Dim Undo As New UndoClass(Title, ID, CType(UndoType, UndoState.UndoStateTypeENUM), TypeID)

            Select Case UndoType
                Case UndoStateTypeENUM.SignalSettings
                    ' Saves a snapshot of this channel's signal settings, looked up by ID.
                    Dim BlockSettings As New UndoState.ChannelSignalSettings
                    BlockSettings.SaveState(Project, ID)
                    Undo.States.Add(BlockSettings)

                Case Else
                    Throw New Exception("TODO")
            End Select

            Project.Undo.AddUndo(Undo)
        End If
    End Sub


#Region "IChannelCommonProperties"
    Private wVisible As Boolean = True
    ''' <summary>
    ''' Shadows hides the base Visible, so only wVisible backs this interface property.
    ''' </summary>
    Public Shadows Property Visible() As Boolean Implements IChannelCommonProperties.Visible
        Get
            Return wVisible
        End Get
        Set(ByVal value As Boolean)
            wVisible = value
        End Set
    End Property

    Public ReadOnly Property iID() As Long Implements IChannelCommonProperties.iID
        Get
            Return MyBase.ID
        End Get
    End Property

    Public Overloads Property Title() As String Implements IChannelCommonProperties.Title
        Get
            Return ChannelName
        End Get
        Set(ByVal value As String)
            ChannelName = value
        End Set
    End Property

#End Region



End Class
