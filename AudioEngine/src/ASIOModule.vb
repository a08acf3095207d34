' Lists installed ASIO drivers from the local machine's Software\Asio registry key, one entry per
' subkey holding its CLSID and Description values, and returns Nothing when the key is absent.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports Microsoft.Win32

Module ASIOModule

    Public Const ASIOTrue As Integer = 1
    Public Const ASIOFalse As Integer = 0

    Public Function GetAsioDrivers() As ASIODriver()
        Dim dr As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Asio", False)

        If Not dr Is Nothing Then
            Dim a As String(), c As Integer, r() As ASIODriver, b As RegistryKey
            a = dr.GetSubKeyNames
            c = 0
            ' One slot per subkey, filled in enumeration order.
            ReDim r(dr.SubKeyCount - 1)
            For Each bc As String In a
                b = dr.OpenSubKey(bc, False)
                r(c).CLSID = b.GetValue("CLSID")
                r(c).Description = b.GetValue("Description")
                ' In VB a missing value compares equal to "", and the key's full path reduced to
                ' its last part gives the subkey name as a fallback.
                If r(c).Description = "" Then r(c).Description = System.IO.Path.GetFileName(b.Name)
                b.Close()
                c += 1
            Next
            dr.Close()
            Return r
        Else
            Return Nothing
        End If
    End Function
    Public Structure ASIODriver
        Dim CLSID As String, Description As String
    End Structure
End Module
