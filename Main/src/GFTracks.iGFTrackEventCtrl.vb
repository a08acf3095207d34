''' <summary>
''' Events that a track-event control raises so its parent can act on them. They cover clearing or
''' changing the selection, right clicks on an event, an automation point, an automation line or the
''' grid, and the start of drag actions such as brush, selection rectangle, move, left or right
''' resize, fade in and out and automation point moves. They also cover clicks on the playback
''' cursor and grid painting. X and Y are control coordinates, and the IDs name the event,
''' automation or point involved.
''' </summary>
Public Interface iGFTrackEventCtrl
    Event evClearSelection()
    Event evSelectionChanged(ByVal Sender As Object, ByVal SelectedEvent As Object)
    Event evRightClicked(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evStartBrush(ByVal Sender As Object, ByVal X As Integer, ByVal Y As Integer)
    Event evStartSelection(ByVal X As Integer, ByVal Y As Integer)
    Event evStartMove(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evStartResizeLeft(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evStartResizeRight(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evClickPlaybackCursor(ByVal Sender As Object, ByVal X As Integer)
    Event evPaintGrid(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal e As System.Windows.Forms.PaintEventArgs)
    Event evStartFadeIn(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
    Event evStartFadeOut(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)

    Event evStartAutomationMove(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evAutomationPointRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal PointID As Long)
    Event evAutomationLineRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evGridRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal X As Integer, ByVal Y As Integer)
End Interface
