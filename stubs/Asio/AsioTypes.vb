' Stand-in for the ASIO SDK's C declarations (asio.h) that the engine's ASIO host (002 ASIO/ASIO.vb,
' AE.vb) uses: the error codes, sample types, host message selectors and the boolean type, with the
' SDK's values. Plain declarations, no driver: ASIO drivers are listed from the Windows registry.
Namespace AudioEngine.ASIO

    Public Enum ASIOError As Integer
        ASE_OK = 0
        ASE_NotPresent = -1000
        ASE_NoClock = -995
    End Enum

    Public Enum ASIOSampleType As Integer
        ASIOSTInt16LSB = 16
        ASIOSTInt24LSB = 17
        ASIOSTInt32LSB = 18
        ASIOSTFloat32LSB = 19
    End Enum

    Public Enum ASIOMessageSelector As Integer
        kAsioSelectorSupported = 1
        kAsioEngineVersion = 2
        kAsioResetRequest = 3
        kAsioResyncRequest = 5
        kAsioLatenciesChanged = 6
        kAsioSupportsTimeInfo = 7
        kAsioSupportsTimeCode = 8
    End Enum

    Public Enum ASIOBoolType As Integer
        ASIOFalse = 0
        ASIOTrue = 1
    End Enum

End Namespace
