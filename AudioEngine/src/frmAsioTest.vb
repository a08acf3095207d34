Public Class frmAsioTest

    Private wBufferSize As Integer
    Private clock As New Stopwatch


    ''' <summary>
    ''' This runs the first installed driver for ten seconds. The button is disabled meanwhile so
    ''' the test cannot start twice.
    ''' </summary>
    Private Sub TestAsio(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Button1.Enabled = False

        ' Get the first ASIO driver
        Dim asioDrivers() As ASIOModule.ASIODriver
        asioDrivers = ASIOModule.GetAsioDrivers
        If asioDrivers Is Nothing OrElse asioDrivers.Length = 0 Then
            Button1.Enabled = True
            Exit Sub
        End If

        Dim ASIO As New ASIO.AsioClass
        Dim ClassIdGUID As New Guid(asioDrivers(0).CLSID)

        If ASIO.ASIOInit(ClassIdGUID, Nothing) = True Then

            ' Get sizes
            Dim granularity, currentBufferSize As Integer
            Dim minSize, maxSize As Integer
            If ASIO.ASIOGetBufferSize(ASIO.This, minSize, maxSize, currentBufferSize, granularity) = 0 Then
                wBufferSize = currentBufferSize

                ' SampleRate
                Dim sr As Double
                If ASIO.ASIOGetSampleRate(ASIO.This, sr) = 0 Then
                    ' set Sample Rate to 44.1kHz
                    If sr <> 44100 Then
                        If ASIO.ASIOSetSampleRate(ASIO.This, 44100) <> 0 Then
                            GoTo cleanup
                        End If

                        ' Reading the rate back confirms the driver really switched to 44100,
                        ' because a zero result from the set call alone is not taken as proof.
                        If ASIO.ASIOGetSampleRate(ASIO.This, sr) = 0 AndAlso sr <> 44100 Then
                            ' Something is wrong
                            GoTo cleanup
                        End If
                    End If

                    'Set up the callbacks
                    ASIO.bufferSwitchTimeInfo = AddressOf bufferSwitchTimeInfo
                    ASIO.bufferSwitch = AddressOf bufferSwitch
                    ASIO.asioMessage = AddressOf asioMessages
                    ASIO.sampleRateDidChange = AddressOf sampleRateChanged

                    ' Prepare Buffers
                    Dim vInfo(1) As ASIO.ASIOBufferInfo
                    vInfo(0).isInput = 1
                    vInfo(1).isInput = 0

                    ' One input and one output buffer are requested. The count 2 must match the
                    ' vInfo length, and the driver's current buffer size is reused.
                    If ASIO.ASIOCreateBuffers(ASIO.This, vInfo, 2, currentBufferSize) = 0 Then
                        clock.Reset()
                        clock.Start()
                        If ASIO.start(ASIO.This) = 0 Then
                            ' DoEvents keeps the form responsive. With the 100 ms sleep, the loop
                            ' ends between 10000 and about 10100 ms after the clock started.
                            While clock.ElapsedMilliseconds < 10000
                                Application.DoEvents()
                                System.Threading.Thread.Sleep(100)
                            End While
                            ASIO.stop(ASIO.This)
                        End If

                        clock.Stop()

                        ' This runs whether or not start succeeded, because the buffers exist once
                        ' creation returned 0.
                        ASIO.ASIODisposeBuffers(ASIO.This)
                    End If
                End If
            End If
            ' This is reached whenever ASIOInit succeeded, including after a failed size or rate
            ' read.
cleanup:
            ASIO.ASIOExit()
        End If

        Button1.Enabled = True
fin:
    End Sub

    Private Function bufferSwitchTimeInfo(ByVal timeInfo As IntPtr, ByVal bufferindex As Integer, ByVal processNow As Integer) As IntPtr

        Return IntPtr.Zero

    End Function

    Private Sub bufferSwitch(ByVal bufferindex As Integer, ByVal processNow As Integer)

    End Sub

    Private Sub sampleRateChanged(ByVal sRate As Double)

    End Sub

    Private Function asioMessages(ByVal selector As ASIO.ASIOMessageSelector, ByVal value As Integer, ByVal message As IntPtr, ByRef opt As Double) As Integer

        asioMessages = 0

        Select Case selector
            Case ASIO.ASIOMessageSelector.kAsioSelectorSupported

                ' Only these four selectors are reported as supported, and every other query gets
                ' 0.
                If (((value = ASIO.ASIOMessageSelector.kAsioResetRequest) _
                Or (value = ASIO.ASIOMessageSelector.kAsioEngineVersion) _
                Or (value = ASIO.ASIOMessageSelector.kAsioResyncRequest) _
                Or (value = ASIO.ASIOMessageSelector.kAsioLatenciesChanged))) Then
                    asioMessages = 1
                End If

            Case ASIO.ASIOMessageSelector.kAsioResetRequest
                asioMessages = 1

            Case ASIO.ASIOMessageSelector.kAsioResyncRequest
                asioMessages = 1

            Case ASIO.ASIOMessageSelector.kAsioLatenciesChanged
                asioMessages = 1

            Case ASIO.ASIOMessageSelector.kAsioEngineVersion
                ' Return the supported ASIO version of the host application
                ' If a host applications does not implement this message, the engine defaults to version 1.

                asioMessages = 2

            Case ASIO.ASIOMessageSelector.kAsioSupportsTimeInfo
                ' Returning 0 tells the driver the time info callback is not used.
                Return (0)
                ' Informs the driver wether the asioCallbacks.bufferSwitchTimeInfo() callback
                ' is supported.
                ' For compatibility with ASIO 1.0 drivers the host application should always support
                ' the "old" bufferSwitch method, too.

            Case ASIO.ASIOMessageSelector.kAsioSupportsTimeCode
                Return (0)
                ' informs the driver wether application is interested in time code info.
                ' If an application does not need to know about time code, the driver has less work
                ' to do.

        End Select

    End Function

End Class
