' Holds a device name, empty by default, and a volume starting at 1.
Namespace WDM
Public Class WDMSettings


	Public DeviceName As String = ""
    Public Volume As Double = 1
End Class
End Namespace
