''' <summary>
''' Shared helpers for range clamping and for the current Ctrl and Shift state, read through the
''' Windows GetAsyncKeyState call.
''' </summary>
Module UtilFunctions
    'used to get async key states (such iShiftpressed...)
    ''' <summary>
    ''' Managed stand-in for the Windows call: sets the high bit while the Shift or Control key or
    ''' the left mouse button is down.
    ''' </summary>
    Private Function GetAsyncKeyState(ByVal vKey As Int32) As UInt16
        Dim Down As Boolean
        Select Case vKey
            Case VK_SHIFT : Down = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
            Case VK_CONTROL : Down = (Control.ModifierKeys And Keys.Control) = Keys.Control
            Case VK_LBUTTON : Down = (Control.MouseButtons And MouseButtons.Left) = MouseButtons.Left
        End Select
        If Down Then Return &H8000US
        Return 0
    End Function
    Private Const VK_LBUTTON As Integer = 1
    Private Const VK_SHIFT As Integer = 16
    Private Const VK_CONTROL As Integer = 17

    ''' <summary>
    ''' FixBound(5, 0, 3) gives 3, and FixBound(-1, 0, 3) gives 0. NaN fails both tests and comes
    ''' back unchanged.
    ''' </summary>
    Public Function FixBound(value As Double, minValue As Double, maxValue As Double) As Double
        'Purpose: makes sure that value is between min and max
        If value < minValue Then Return minValue
        If value > maxValue Then Return maxValue
        Return value
    End Function

    Public Function FixBound(value As Integer, minValue As Integer, maxValue As Integer) As Integer
        'Purpose: makes sure that value is between min and max
        If value < minValue Then Return minValue
        If value > maxValue Then Return maxValue
        Return value

    End Function

    '-----------------------------
    Public Function IsCtrlKeyPressed() As Boolean
        ' The high bit, &H8000, is set while the key is down at the moment of the call.
        If (GetAsyncKeyState(VK_CONTROL) And &H8000) <> 0 Then
            Return True
        End If

        Return False
    End Function
    Public Function IsShiftKeyPressed() As Boolean
        If (GetAsyncKeyState(VK_SHIFT) And &H8000) <> 0 Then
            Return True
        End If

        Return False
    End Function

End Module
