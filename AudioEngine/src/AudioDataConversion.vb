' Converts audio sample buffers between the interleaved and planar layouts, and between float
' samples and 16-, 24- and 32-bit little-endian integer samples held in unmanaged memory.
' Integer-to-float routines copy native memory into a managed array and scale it into roughly -1
' to 1. Float-to-integer routines clamp, scale and copy a managed array back to native memory. The
' alignment helpers trim byte counts to whole samples.
Option Strict On
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Module AudioDataConversion


    Public Function util_GetAlignedLength(ByVal ByteLength As Integer, ByVal BitResolution As Integer) As Integer
        Select Case BitResolution
            Case 32
                ' The literal is the Integer -4, so the And clears the two low bits and rounds
                ' down to a multiple of 4, e.g. 1023 becomes 1020.
                Return ByteLength And &HFFFFFFFC
            Case 16
                ' Clears bit 0, rounding down to an even count, e.g. 1023 becomes 1022.
                Return ByteLength And &HFFFFFFFE
            Case 24
                If (ByteLength Mod 3 <> 0) Then
                    ' 24-bit samples are 3 bytes, so the length rounds down to a multiple of 3,
                    ' e.g. 1000 becomes 999.
                    ByteLength = (ByteLength \ 3) * 3
                End If
                Return ByteLength
            Case Else
                Return ByteLength
        End Select
    End Function

    ''' <summary>
    ''' The unsuffixed literal is the Integer -4, which widens to Long -4, so only the two low bits
    ''' are cleared and the high 32 bits of the length are kept.
    ''' </summary>
    Public Function util_GetAlignedLength32(ByVal ByteLength As Long) As Long
        'This function does exactly the same as utilGetAligmentLength, but here the input is Long instead of Integer
        Return (ByteLength And &HFFFFFFFC)
    End Function

    Public Function util_GetAlignedLength32(ByVal ByteLength As Integer) As Integer
        Return (ByteLength And &HFFFFFFFC)
    End Function

    ''' <summary>
    ''' Splits interleaved frames into one block of bufferSize samples per channel; e.g. with 2
    ''' channels and bufferSize 3, L0 R0 L1 R1 L2 R2 becomes L0 L1 L2 R0 R1 R2. Both arrays need at
    ''' least bufferSize * TotalChannels elements.
    ''' </summary>
    Public Sub DeInterleave_Buffer(ByRef InBuffer() As Single, ByRef OutBuffer() As Single, ByVal TotalChannels As Integer, ByVal bufferSize As Integer)
        Dim i, j As Integer

        i = 0
        j = 0

        If TotalChannels = 2 Then 'a special method for 2 channels only -> this can be crazy fast for 2 ch only
            Do While (i < bufferSize)
                'output 1 
                OutBuffer(i) = InBuffer(j)
                OutBuffer(i + bufferSize) = InBuffer(j + 1)
                i += 1
                ' j walks the interleaved input one frame at a time, while i walks each planar
                ' output block one sample at a time.
                j += TotalChannels
            Loop
        Else
            Do While (i < bufferSize) 'a more general way for more than 2 channels
                For chIndex As Integer = 0 To TotalChannels - 1
                    OutBuffer(i + bufferSize * chIndex) = InBuffer(j + chIndex)
                Next
                i += 1
                j += TotalChannels
            Loop
        End If

    End Sub

    ''' <summary>
    ''' This is the reverse of DeInterleave_Buffer for 1 or 2 channels; any other channel count
    ''' throws.
    ''' </summary>
    Public Sub InterleaveData(ByRef InBuffer() As Single, ByRef OutBuffer() As Single, ByVal TotalChannels As Integer, ByVal bufferSize As Integer)
        Dim j As Integer
        If TotalChannels = 1 Then
            ' OutBuffer is ByRef, so the caller's variable now refers to the same array as
            ' InBuffer rather than a copy.
            OutBuffer = InBuffer
        ElseIf TotalChannels = 2 Then
            For i As Integer = 0 To bufferSize - 1
                j = i * 2
                OutBuffer(j) = InBuffer(i)
                OutBuffer(j + 1) = InBuffer(bufferSize + i)
            Next
        Else
            Throw New System.Exception("AudioDataConversion::Interleave Data" & vbCrLf &
                                       "Not supported: " & TotalChannels)
        End If


    End Sub

    Public Sub InterleaveData(ByRef InBuffer() As Short, ByRef OutBuffer() As Short, ByVal TotalChannels As Integer, ByVal bufferSize As Integer)
        Dim j As Integer
        If TotalChannels = 1 Then
            OutBuffer = InBuffer
        ElseIf TotalChannels = 2 Then
            For i As Integer = 0 To bufferSize - 1
                j = i * 2
                OutBuffer(j) = InBuffer(i)
                OutBuffer(j + 1) = InBuffer(bufferSize + i)
            Next
        Else
            Throw New System.Exception("AudioDataConversion::Interleave Data" & vbCrLf &
                                       "Not supported: " & TotalChannels)
        End If


    End Sub

    Public Sub Convert_ASIOSTInt16LSB_to_Float(ByVal BufferSize As Integer,
                                                  ByVal InputBuffer As IntPtr,
                                                  ByRef OutputBuffer() As Single)
        ' A VB array bound is its upper index, so this holds BufferSize + 1 elements, but only
        ' BufferSize of them are copied and converted.
        Dim input(BufferSize) As Short
        Marshal.Copy(InputBuffer, input, 0, BufferSize)
        ' Turns the sample count into the last index for the inclusive For loop.
        BufferSize -= 1
        For index As Integer = 0 To BufferSize
            ' Dividing by 32768 maps -32768 to exactly -1.0 and 32767 to just under 1.0.
            OutputBuffer(index) = CSng(input(index) / 32768.0)
        Next

    End Sub
    Public Sub Convert_ASIOSTInt32LSB_to_Float(ByVal BufferSize As Integer,
                                                  ByVal InputBuffer As IntPtr,
                                                  ByRef OutputBuffer() As Single)
        Dim input(BufferSize) As Int32
        Marshal.Copy(InputBuffer, input, 0, BufferSize)
        BufferSize -= 1
        For index As Integer = 0 To BufferSize
            OutputBuffer(index) = CSng(input(index) / 2147483648.0)
        Next

    End Sub

    Public Sub Convert_ASIOSTInt24LSB_to_Float(ByVal BufferSize As Integer,
                                                  ByVal InputBuffer As IntPtr,
                                                  ByRef OutputBuffer() As Single)
        Dim ArrIndex As Integer
        Dim input(BufferSize * 3) As Byte
        Marshal.Copy(InputBuffer, input, 0, BufferSize * 3)
        BufferSize -= 1

        Dim Int24Value As Integer
        For index As Integer = 0 To BufferSize
            ' The sample bytes are little-endian, so the byte at ArrIndex is the least
            ' significant.
            Int24Value = input(ArrIndex) + input(ArrIndex + 1) * 256 + input(ArrIndex + 2) * 65536
            ' This sign-extends the 24-bit value; e.g. the bytes FF FF FF give 16777215, which
            ' becomes -(16777216 - 16777215) = -1.
            If Int24Value > &H7FFFFF Then Int24Value = -(&H1000000 - (Int24Value))
            OutputBuffer(index) = CSng(Int24Value / 8388608.0)
            ArrIndex += 3

        Next
    End Sub

    Public Sub Convert_Float_to_ASIOSTInt16LSB(ByVal BufferSize As Integer,
                                                  ByRef InputBuffer() As Single,
                                                  ByVal OutputBuffer As IntPtr,
                                                  ByVal InputStartIndex As Integer)
        Dim tmp As Double
        ' InputStartIndex lets the caller convert one slice of a larger array, such as one
        ' channel's block in a planar buffer.
        Dim lastIndex As Integer = InputStartIndex + BufferSize - 1
        Dim output(BufferSize) As Int16
        Dim outIndex As Integer = 0

        For index As Integer = InputStartIndex To lastIndex
            tmp = InputBuffer(index)
            If tmp > 1.0 Then tmp = 1 Else If tmp < -1.0 Then tmp = -1.0
            If Double.IsInfinity(tmp) Then 'Will Vista OS return INF as Value?
                tmp = 0.0
            End If
            ' Scaling by 32767 keeps +1.0 and -1.0 symmetric at 32767 and -32767.
            output(outIndex) = CShort(tmp * 32767.0)
            outIndex += 1
        Next
        Marshal.Copy(output, 0, OutputBuffer, BufferSize)

    End Sub


    Public Sub Convert_Float_to_ASIOSTInt32LSB(ByVal BufferSize As Integer,
                                                  ByRef InputBuffer() As Single,
                                                  ByVal OutputBuffer As IntPtr,
                                                  ByVal InputStartIndex As Integer)

        Dim tmp As Double
        Dim lastIndex As Integer = InputStartIndex + BufferSize - 1
        Dim output(BufferSize) As Int32
        Dim outIndex As Integer = 0

        For index As Integer = InputStartIndex To lastIndex
            tmp = InputBuffer(index)
            If tmp > 1.0 Then tmp = 1 Else If tmp < -1.0 Then tmp = -1.0
            If Double.IsInfinity(tmp) Then 'Will Vista OS return INF as Value?
                tmp = 0.0
            End If

            output(outIndex) = CInt(tmp * 2147483647.0)
            outIndex += 1
        Next
        Marshal.Copy(output, 0, OutputBuffer, BufferSize)

    End Sub

    Public Sub Convert_Float_to_ASIOSTInt24LSB(ByVal BufferSize As Integer,
                                                ByRef InputBuffer() As Single,
                                                ByVal OutputBuffer As IntPtr,
                                                ByVal InputStartIndex As Integer)
        Dim tmp As Double
        Dim int32 As Integer
        Dim lastIndex As Integer = InputStartIndex + BufferSize - 1
        Dim output(BufferSize * 3) As Byte
        Dim outIndex As Integer = 0
        For index As Integer = InputStartIndex To lastIndex
            tmp = InputBuffer(index)
            If tmp > 1.0 Then tmp = 1 Else If tmp < -1.0 Then tmp = -1.0
            If Double.IsInfinity(tmp) Then 'Will Vista OS return INF as Value?
                tmp = 0.0
            End If
            ' Scales to the full 32-bit range, then the arithmetic shift keeps the top 24 bits;
            ' e.g. 1.0 gives 2147483647 >> 8 = &H7FFFFF, and -1.0 gives -8388608.
            int32 = CInt(tmp * 2147483647.0) >> 8
            ' The byte order is written least significant first, so &H7FFFFF is stored as FF FF
            ' 7F.
            output(outIndex + 2) = CByte((int32 >> 16) And &HFF) ' little-endian!
            output(outIndex + 1) = CByte((int32 >> 8) And &HFF)
            output(outIndex) = CByte(int32 And &HFF)
            outIndex += 3
        Next
        ' Only BufferSize * 3 bytes go to native memory, one packed 3-byte sample per input value.
        Marshal.Copy(output, 0, OutputBuffer, BufferSize * 3)

    End Sub

End Module
