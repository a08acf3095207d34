' Holds one setting: a driver name string with a preset default value.
Namespace ASIO
Public Class ASIOSettings
	Public DriverName As String = "ASIO4ALL v2"

End Class
End Namespace
