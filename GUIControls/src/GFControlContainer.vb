''' <summary>
''' Custom-drawn panel that hosts lightweight GFControlClass children, painting them itself and
''' routing mouse and keyboard input to them. Mouse handlers sort ChildControls and hit-test from
''' the end of the list toward the start, stopping at the first child that claims the event.
''' PrevHoverControl tracks the hovered child, its tooltip and any drag in progress. Keys arrive
''' from the owner form (SetOwner) and from a 10 ms polling timer that runs only while the panel has
''' focus, and both feed the same KeyDown/KeyUp dispatch. ThreadLock serializes the list changes and
''' most handlers.
''' </summary>
Public Class GFControlContainer
    Inherits System.Windows.Forms.Panel


    ''' <summary>
    ''' Kept sorted by each mouse, paint and hover pass, so list order doubles as z-order: index 0
    ''' is painted first and hit-tested last.
    ''' </summary>
    Public ChildControls As New List(Of GFControlClass)

    Private WithEvents KeyDownTimer As New Timer()
    ''' <summary>
    ''' Last seen up/down state per key code (indexes 0 to 255), so the timer raises one KeyDown on
    ''' the transition to down and one KeyUp on release, not one per tick.
    ''' </summary>
    Private PrevKeyState(255) As Boolean
    ''' <summary>
    ''' Snapshot of every Keys enum value, taken once in the constructor; the timer filters it to
    ''' codes 3 to 254 before indexing PrevKeyState.
    ''' </summary>
    Private wKeys() As Integer

    Private BackBrush As New System.Drawing.SolidBrush(Drawing.Color.White)
    ''' <summary>
    ''' Position of the most recent mouse down, move or up, set before the preview event so it
    ''' updates even when a handler cancels.
    ''' </summary>
    Public MouseEventX, MouseEventY As Integer

    ''' <summary>
    ''' Only updated by non-cancelled MouseMove; Click and DoubleClick carry no coordinates and
    ''' hit-test with this point instead.
    ''' </summary>
    Private PrevMouseX As Int32
    Private PrevMouseY As Int32

    Private MouseDownButton As Windows.Forms.MouseButtons

    Private ThreadLock As New [Object]

    ''' <summary>
    ''' A hover or drag target whose ParentControl has become Nothing is treated as detached and
    ''' dropped before use in every mouse and focus handler.
    ''' </summary>
    Private PrevHoverControl As GFControlClass

    ' User-set options
    Public ManageDPI As Boolean = True

    Private ToolTipWaitTime As Integer = 1500
    Private ToolTip As New ToolTip()

    Private PrevFocusedCtrl As GFControlClass


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   Container Events     ''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Event Preview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean)
    Public Event Preview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean)
    Public Event Preview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean)
    Public Event Preview_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    Public Event Post_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    Public Event PaintException(ByVal Ex As System.Exception)

    ''' <summary>
    ''' ParentControl is set before addControl_Created and DPI scaling, and the control joins the
    ''' list last, so the paint and input handlers that share the lock never see it
    ''' half-initialized.
    ''' </summary>
    Public Sub AddControl(ByVal Ctrl As GFControlClass)
        SyncLock ThreadLock
            Ctrl.ParentControl = Me
            Ctrl.addControl_Created()

            AddHandler Ctrl.GotFocus, AddressOf GotFocus_Handler

            If Me.ManageDPI Then
                Ctrl.ManageDPI = True
                Ctrl.addControl_ScaleByDPI(False)
            End If

            ChildControls.Add(Ctrl)
        End SyncLock
    End Sub
    Public Sub RemoveControl(ByVal Ctrl As GFControlClass)
        SyncLock ThreadLock
            ChildControls.Remove(Ctrl)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Raised by a child; the panel takes Windows focus so the key timer runs, then clears HasFocus
    ''' on the previously focused child unless it has been detached or is the same sender.
    ''' </summary>
    Private Sub GotFocus_Handler(ByVal sender As Object)
        Me.Focus()
        If sender Is PrevFocusedCtrl Then Return
        If PrevFocusedCtrl IsNot Nothing Then
            If PrevFocusedCtrl.ParentControl IsNot Nothing Then PrevFocusedCtrl.HasFocus = False
        End If

        PrevFocusedCtrl = sender
    End Sub
    Public Sub New()
        Me.DoubleBuffered = True
        wKeys = [Enum].GetValues(GetType(Windows.Forms.Keys))

        Me.KeyDownTimer.Interval = 10
        Me.KeyDownTimer.Enabled = False

        ToolTip.ReshowDelay = 500
        Me.SetStyle(System.Windows.Forms.ControlStyles.DoubleBuffer Or Windows.Forms.ControlStyles.AllPaintingInWmPaint Or Windows.Forms.ControlStyles.UserPaint Or Windows.Forms.ControlStyles.ResizeRedraw, True)
        UpdateStyles()
    End Sub


    ''' <summary>
    ''' Owners that are not a Form are ignored, leaving only the focus timer as a key source.
    ''' </summary>
    Public Sub SetOwner(ByVal Owner As Object)

        If TypeOf Owner Is Form Then

            Dim ParentForm As Form = Owner
            AddHandler ParentForm.KeyDown, AddressOf Me.GFControlContainer_KeyDown
            AddHandler ParentForm.KeyUp, AddressOf Me.GFControlContainer_KeyUp

        End If
    End Sub
    ''' <summary>
    ''' Managed stand-in for the Windows call: the high bit is set while the Shift, Control or Alt
    ''' key is down. Other keys read as up; they reach the controls through the owner form's key
    ''' events (SetOwner).
    ''' </summary>
    Public Shared Function GetAsyncKeyState(ByVal vKey As Integer) As UShort
        ' Stays Keys.None for any code other than Shift (16), Control (17) or Menu/Alt (18), so
        ' only those three ever read as down.
        Dim Down As Keys
        Select Case vKey
            Case VK_SHIFT : Down = Control.ModifierKeys And Keys.Shift
            Case VK_CONTROL : Down = Control.ModifierKeys And Keys.Control
            Case Keys.Menu : Down = Control.ModifierKeys And Keys.Alt
        End Select
        If Down <> Keys.None Then Return &H8000US
        Return 0
    End Function
    Private Const VK_SHIFT = &H10
    Private Const VK_CONTROL = &H11

    Private Function GetKeyEventArgs() As KeyEventArgs 'In case Shift keys pressed during click (so that things like Ctrl+Click work)
        Dim extraCodes As Integer

        ' Example: left button with Ctrl held gives Keys.LButton Or Keys.Control; Alt is never
        ' added, and any button other than left or right yields Keys.None with no modifiers.
        If (GetAsyncKeyState(VK_SHIFT) And &H8000%) <> 0 Then extraCodes = Keys.Shift
        If (GetAsyncKeyState(VK_CONTROL) And &H8000%) <> 0 Then extraCodes += Keys.Control

        If MouseDownButton = Windows.Forms.MouseButtons.Left Then
            Return New KeyEventArgs(Keys.LButton Or extraCodes)
        ElseIf MouseDownButton = Windows.Forms.MouseButtons.Right Then
            Return New KeyEventArgs(Keys.RButton Or extraCodes)
        Else
            Return New KeyEventArgs(Keys.None)
        End If
    End Function

    Private Sub GFControlContainer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        'PrevMouseX and PrevMouseY are used, because this is a global Click() event from the Form itself
        SyncLock ThreadLock
            ' Walks the list in its current order and stops at the first visible child whose
            ' Global_Click returns True.
            For Each Ctrl As GFControlClass In ChildControls
                If Ctrl.Visible Then
                    If Ctrl.Global_Click(Me, PrevMouseX, PrevMouseY, GetKeyEventArgs()) Then Exit For
                End If
            Next
        End SyncLock
    End Sub
    Private Sub GFControlContainer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        SyncLock ThreadLock

            MouseEventX = e.X : MouseEventY = e.Y
            Dim Cancel As Boolean = False
            ' Subscribers set Cancel to True to keep this press from every child.
            RaiseEvent Preview_MouseDown(sender, e, Cancel)
            If Cancel Then Exit Sub

            ' Read later by GetKeyEventArgs when Click or DoubleClick builds the synthetic key
            ' args.
            MouseDownButton = e.Button 'Save which button is being held down

            'Sort list first
            ChildControls.Sort()

            'Traverse binary tree to find control that needs to process this (Sorted by z-order)
            For i As Integer = ChildControls.Count - 1 To 0 Step -1
                Dim Ctrl As GFControlClass = ChildControls.Item(i)
                If Ctrl.Visible Then
                    If Ctrl.Global_MouseDown(Me, e) Then Exit For
                End If
            Next
        End SyncLock
    End Sub

    Private Sub GFControlContainer_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        SyncLock ThreadLock

            MouseEventX = e.X : MouseEventY = e.Y
            Dim Cancel As Boolean = False

            RaiseEvent Preview_MouseMove(sender, e, Cancel)
            If Cancel Then Exit Sub

            PrevMouseX = e.X
            PrevMouseY = e.Y


            If PrevHoverControl IsNot Nothing Then If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing

            ' While a child is handling a press, every move goes straight to its
            ' Handler_MouseMove, so a drag keeps its target even when the pointer leaves that
            ' child's Rect.
            If PrevHoverControl IsNot Nothing AndAlso PrevHoverControl.HandlingMouseDown Then  'Only handle mouse hover if user is not dragging mouse
                PrevHoverControl.Handler_MouseMove(Me, e)
                Exit Sub
            End If

            'Sort list first
            ChildControls.Sort()

            'Traverse binary tree to find control that needs to process MouseHover
            For i As Integer = ChildControls.Count - 1 To 0 Step -1
                Dim Ctrl As GFControlClass = ChildControls.Item(i)

                ' Only a visible child whose Rect contains the point is asked; Global_MouseMove
                ' returns the control now hovered, or Nothing to let lower children try.
                If Ctrl.Visible AndAlso Ctrl.Rect.Contains(e.X, e.Y) Then

                    'Find out what control is now being hovered
                    If PrevHoverControl IsNot Nothing Then If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing
                    Dim CtrlHovered As GFControlClass = Ctrl.Global_MouseMove(Me, e, PrevHoverControl)

                    If CtrlHovered IsNot Nothing Then
                        ' Leave fires on the old target only when the hover actually changes, and
                        ' the tooltip is reassigned only then, not on every move over the same
                        ' control.
                        If (PrevHoverControl IsNot CtrlHovered) AndAlso (PrevHoverControl IsNot Nothing) Then PrevHoverControl.Global_MouseLeave(Me, Nothing) 'Raise Leave event if new control is being hovered      
                        If PrevHoverControl IsNot CtrlHovered Then PrevHoverControl = CtrlHovered : PrevHoverControl.SetToolTip(Me, ToolTip)
                        Exit Sub
                    End If
                End If
            Next


            ' Reached when no child under the pointer reported a hover, so the old target gets its
            ' leave and the panel tooltip is cleared.
            If PrevHoverControl IsNot Nothing Then PrevHoverControl.Global_MouseLeave(Me, Nothing) 'If no control found, tell controls that mouse left the area

            PrevHoverControl = Nothing
            ToolTip.SetToolTip(Me, "")


        End SyncLock
    End Sub


    Private Sub GFControlContainer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        SyncLock ThreadLock

            MouseEventX = e.X : MouseEventY = e.Y
            Dim Cancel As Boolean = False
            RaiseEvent Preview_MouseUp(sender, e, Cancel)
            If Cancel Then Exit Sub

            Dim PrevMouseHoverControl As GFControlClass = Nothing

            If PrevHoverControl IsNot Nothing Then If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing

            ' The dragged child gets its mouse-up directly and its drag flag is cleared before the
            ' general pass.
            If PrevHoverControl IsNot Nothing AndAlso PrevHoverControl.HandlingMouseDown Then
                PrevHoverControl.Handler_MouseUp(Me, e)
                PrevHoverControl.HandlingMouseDown = False
                PrevMouseHoverControl = PrevHoverControl
            End If

            'Sort list first
            ChildControls.Sort()

            'Traverse binary tree to find control that needs to process this
            For i As Integer = ChildControls.Count - 1 To 0 Step -1
                Dim Ctrl As GFControlClass = ChildControls.Item(i)
                ' Skipping the dragged child here keeps it from receiving a second mouse-up from
                ' the hit-test loop.
                If (Ctrl IsNot PrevMouseHoverControl) AndAlso Ctrl.Visible Then
                    If Ctrl.Global_MouseUp(Me, e) Then Exit For
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Unlike the other mouse handlers this one does not take ThreadLock; it only sends leave to
    ''' the current hover target and forgets it.
    ''' </summary>
    Private Sub GFControlContainer_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        If PrevHoverControl IsNot Nothing Then If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing
        If PrevHoverControl IsNot Nothing Then
            PrevHoverControl.Global_MouseLeave(Me, e)
            PrevHoverControl = Nothing
        End If
    End Sub

    'Keyboard Down event
    Sub GFControlContainer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        SyncLock ThreadLock

            RaiseEvent Preview_KeyDown(Me, e)

            For Each Ctrl As GFControlClass In ChildControls
                'Mark key as being pressed/down
                If Ctrl.Global_KeyDown(Me, e) <> GFControlClass.KeyboardEvent_Result.False Then Exit For
            Next
        End SyncLock
    End Sub
    'Keyboard Up event
    Sub GFControlContainer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        SyncLock ThreadLock

            RaiseEvent Preview_KeyUp(Me, e)

            For Each Ctrl As GFControlClass In ChildControls
                ' Same stop rule as key down: the first child returning anything but False ends
                ' the pass.
                If Ctrl.Global_KeyUp(Me, e) <> GFControlClass.KeyboardEvent_Result.False Then Exit For
            Next
        End SyncLock
    End Sub

    ''''''''''''''''
    ' Paint Event
    ''''''''''''''''

    Private Sub GFControlContainer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        SyncLock ThreadLock
            'Sort first
            ChildControls.Sort()

            ' The brush is rebuilt only when BackColor's ARGB value differs from the cached one,
            ' not on every paint.
            If Me.BackBrush.Color.ToArgb <> Me.BackColor.ToArgb Then Me.BackBrush = New System.Drawing.SolidBrush(Me.BackColor)
            e.Graphics.FillRectangle(Me.BackBrush, Me.ClientRectangle)


            'Render from lowest to highest Z-Index
            Try
                For Each Ctrl As GFControlClass In ChildControls
                    ' Clearing the clip after each child keeps one child's clipping from cutting
                    ' off the next.
                    Ctrl.Global_Paint(Me, e) : e.Graphics.ResetClip()
                Next
            Catch Ex As Exception
                'The container continues to exist. Notify the owner that an exception occured so that he can halt the program.
                RaiseEvent PaintException(Ex)
            End Try

            RaiseEvent Post_Paint(sender, e)
        End SyncLock
    End Sub

    Private Sub GFControlContainer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus

        ' Key polling only runs while the panel has focus.
        Me.KeyDownTimer.Enabled = True
    End Sub

    Private Sub GFControlContainer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        Me.KeyDownTimer.Enabled = False

        If PrevHoverControl IsNot Nothing Then If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing
        ' Losing focus ends any drag by sending the child a mouse-up with Nothing for its event
        ' args, so Handler_MouseUp must accept Nothing.
        If PrevHoverControl IsNot Nothing AndAlso PrevHoverControl.HandlingMouseDown Then
            PrevHoverControl.Handler_MouseUp(Me, Nothing)
            PrevHoverControl.HandlingMouseDown = False
        End If

    End Sub


    Private Sub KeyDownTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeyDownTimer.Tick
        Dim state As UShort
        Dim kEvent As KeyEventArgs
        For Each i As Integer In wKeys
            ' Bounds keep the index inside PrevKeyState; mouse-button codes 1 and 2 and modifier
            ' flags above 255 are skipped.
            If (i > 2 And i < 255) Then
                state = GetAsyncKeyState(i)
                If (state And &H8000S) <> 0 Then
                    ' The stored state makes each transition fire once even if a value appears
                    ' more than once in wKeys.
                    If PrevKeyState(i) = False Then
                        kEvent = New KeyEventArgs(i)
                        Me.GFControlContainer_KeyDown(Me, kEvent)
                        PrevKeyState(i) = True
                    End If
                Else
                    If PrevKeyState(i) = True Then
                        kEvent = New KeyEventArgs(i)
                        Me.GFControlContainer_KeyUp(Me, kEvent)
                        PrevKeyState(i) = False
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub GFControlContainer_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        SyncLock ThreadLock

            'PrevMouseX and PrevMouseY are used, because this is a global Click() event from the Form itself
            For Each Ctrl As GFControlClass In ChildControls
                If Ctrl.Visible Then
                    ' Like Click, uses the last move position and stops at the first visible child
                    ' in list order whose Global_DoubleClick returns True.
                    If Ctrl.Global_DoubleClick(Me, PrevMouseX, PrevMouseY, GetKeyEventArgs()) Then Exit For
                End If
            Next
        End SyncLock
    End Sub


End Class
