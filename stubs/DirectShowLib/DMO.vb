' Stand-in for DirectShowLib.DMO (DirectX Media Objects) and the system device enumerator. No DMO,
' codec or capture device is registered here: the enumerations are empty and lookups fail.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Text

Namespace DirectShowLib.DMO

    Public Interface IMediaObject
    End Interface

    Public Structure DMOPartialMediatype
        Public type As Guid
        Public subtype As Guid
    End Structure

    Public NotInheritable Class DMOUtils
        ''' <summary>
        ''' Fails: no DMO is registered under any CLSID.
        ''' </summary>
        Public Shared Function DMOGetName(ByVal clsidDMO As Guid, ByVal szName As StringBuilder) As Integer
            Return ErrorCodes.E_FAIL
        End Function

        Public Shared Function DMOGetTypes(ByVal clsidDMO As Guid, ByVal ulInputTypesRequested As Integer, ByRef pulInputTypesSupplied As Integer, ByVal pInputTypes As DMOPartialMediatype(), _
                                           ByVal ulOutputTypesRequested As Integer, ByRef pulOutputTypesSupplied As Integer, ByVal pOutputTypes As DMOPartialMediatype()) As Integer
            pulInputTypesSupplied = 0
            pulOutputTypesSupplied = 0
            Return ErrorCodes.E_FAIL
        End Function
    End Class

End Namespace

Namespace DirectShowLib

    ''' <summary>
    ''' The system device enumerator: every category is empty (S_FALSE with an empty enumerator).
    ''' </summary>
    Public Class CreateDevEnum
        Implements ICreateDevEnum

        Public Function CreateClassEnumerator(ByVal clsidDeviceClass As Guid, ByRef ppEnumMoniker As IEnumMoniker, ByVal dwFlags As Integer) As Integer Implements ICreateDevEnum.CreateClassEnumerator
            ppEnumMoniker = New EmptyMonikerEnum
            Return ErrorCodes.S_FALSE
        End Function

        Private Class EmptyMonikerEnum
            Implements IEnumMoniker

            Public Function [Next](ByVal celt As Integer, ByVal rgelt() As IMoniker, ByVal pceltFetched As IntPtr) As Integer Implements IEnumMoniker.Next
                Return ErrorCodes.S_FALSE
            End Function

            Public Function Skip(ByVal celt As Integer) As Integer Implements IEnumMoniker.Skip
                Return ErrorCodes.S_FALSE
            End Function

            Public Sub Reset() Implements IEnumMoniker.Reset
            End Sub

            Public Sub Clone(ByRef ppenum As IEnumMoniker) Implements IEnumMoniker.Clone
                ppenum = New EmptyMonikerEnum
            End Sub
        End Class
    End Class

End Namespace
