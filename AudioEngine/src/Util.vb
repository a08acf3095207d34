' Shared helpers for the engine: picking automation values for a buffer, following connector links
' back to their source object, cleaning text for file names, measuring rough per-channel levels
' and clamping integers. The methods are independent and keep no state between calls.
Imports GUIControls

Friend Class Util
    ''' <summary>
    ''' Only the first automation of the requested type is used; wArray is replaced by that
    ''' automation's Runtime_AddValues. Without one, wArray must already hold at least BufferSize
    ''' elements, and only slot 0 receives the default.
    ''' </summary>
    Public Shared Function GenerateAutomation(ByVal wList As List(Of AutomationClass), ByVal wType As AutomationClass.AutomationType_ENUM, ByRef wArray As Double(), ByVal DefaultValue As Double, ByVal SamplePosition As Long, ByVal BufferSize As Integer) As Boolean

        For Each A In wList
            If A.AutomationType = wType Then
                A.GenerateAudioRuntimeValues(SamplePosition, BufferSize)

                wArray = A.Runtime_AddValues
                Return True ' *** FOUND AUTOMATION
            End If
        Next

        ' *** NO AUTOMATION
        Array.Copy(AutomationClass.EmptyValueArray, wArray, BufferSize)
        wArray(0) = DefaultValue
        Return False
    End Function

    ''' <summary>
    ''' Stops when a step returns the same object, so GeneralConnector to InternalConnector to X
    ''' yields X, and a non-connector input returns itself.
    ''' </summary>
    Public Shared Function GetSourceObj(ByVal wObj As Object) As Object
        Dim Prev As Object = wObj
        Dim Obj As Object = GetConnectionSource(wObj)

        Do Until Obj Is Prev
            Prev = Obj
            Obj = GetConnectionSource(Obj)
        Loop

        Return Obj
    End Function
    Private Shared Function GetConnectionSource(ByVal wObj As Object) As Object

        ' Matches exact types only, so a subclass of either connector counts as a source.
        If wObj.GetType Is GetType(GeneralConnector) Then
            Return CType(wObj, GeneralConnector).InputObj
        ElseIf wObj.GetType Is GetType(InternalConnector) Then
            Return CType(wObj, InternalConnector).InputObj
        Else
            Return wObj
        End If
    End Function

    Public Shared Function FixFileName(ByVal filename As String) As String
        Dim filechar As String
        Dim C_name As String

        C_name = Trim(filename)
        FixFileName = ""

        ' Characters outside codes 32 to 126 and characters that paths forbid each become a space,
        ' so "a:b?" gives "a b ". The trimmed length is kept.
        For I = 1 To Len(C_name)
            filechar = Mid(C_name, I, 1)

            If Asc(filechar) >= 32 And Asc(filechar) <= 126 Then
                Select Case filechar
                    Case "\", "/", ":", "*", "?", "<", ">", "|", ControlChars.Quote
                        filechar = " "
                End Select
            Else
                filechar = " "
            End If

            FixFileName += filechar
        Next

    End Function

    Public Shared Sub GetAVGLevel(ByRef Buffer() As Single, ByVal BufferSize As Integer, ByVal TotalChannels As Integer,
                                  ByRef AvgL As Double, ByRef AvgR As Double)
        Dim Sum As Double

        For I = 0 To TotalChannels - 1
            Sum = 0
            Dim SP As Integer = I * BufferSize
            Dim EP As Integer = SP + BufferSize - 1

            ' Sums every second sample of this channel's block, then divides by half the block;
            ' with BufferSize 4 it sums samples 0 and 2 and divides by 2. Channel 0 sets AvgL, and
            ' each later channel overwrites AvgR.
            For X = SP To EP Step 2
                Sum += Math.Abs(Buffer(X))
            Next
            Sum /= (BufferSize \ 2)
            If I = 0 Then
                AvgL = Sum * 3.5
            Else
                AvgR = Sum * 3.5
            End If

        Next
    End Sub

    ''' <summary>
    ''' When minValue exceeds maxValue, inputs below minValue return minValue.
    ''' </summary>
    Public Shared Function FixBound(ByVal value As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
        If value < minValue Then
            Return minValue
        End If
        If value > maxValue Then
            Return maxValue
        End If
        Return value
    End Function
End Class
