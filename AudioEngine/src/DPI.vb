Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' DPI is read once, in the shared constructor, from the desktop device context, so later DPI
''' changes are not seen. All scaling is relative to 96 DPI.
''' </summary>
Public Class DPI
#Region "DllImports"

    ''' <summary>
    ''' Managed form of kernel32 MulDiv: a 64-bit product divided and rounded half away from zero,
    ''' -1 for a zero denominator.
    ''' </summary>
    Private Shared Function MulDiv(ByVal nNumber As Integer, _
    ByVal nNumerator As Integer, ByVal nDenominator As Integer) As Integer
        If nDenominator = 0 Then Return -1
        Return CInt(Math.Round(CLng(nNumber) * nNumerator / nDenominator, MidpointRounding.AwayFromZero))
    End Function

    Private Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer

    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, _
                                          ByVal nIndex As Integer) As Integer

    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, _
                                      ByVal hdc As Integer) As Integer

    ''' <summary>
    ''' Managed form of user32 GetSystemMetrics for the two screen sizes this class asks for.
    ''' </summary>
    Private Shared Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
        If nIndex = SM_CXSCREEN Then Return Screen.PrimaryScreen.Bounds.Width
        Return Screen.PrimaryScreen.Bounds.Height
    End Function

#End Region

#Region "Private Constants"

    ' *** PRIVATE CONSTANTS
    ' CONSTANTS SPECIFY INDEX VALUES IN SYSTEM CALLS
    ' *** GET DEVICE CAPS INDEXES
    Private Const LOGPIXELSX As Short = 88
    Private Const LOGPIXELSY As Short = 90

    ' CONSTANTS FOR THE GET DEVICE CAPS
    ' INDEX FOR SCREEN WIDTH
    Private Const SM_CXSCREEN As Short = 0
    ' INDEX FOR SCREEN HEIGHT
    Private Const SM_CYSCREEN As Short = 1

#End Region

#Region "Private Properties"

    Private Shared dpiX As Integer
    Private Shared dpiY As Integer
    ' *** BasE DPI IS INCHES TIMES POINTS PER INCH
    Private Const BaseDPI As Integer = 96
#End Region

#Region "Public Methods"

#Region "Accessing Fields"

    Public Shared Function GetDpiX() As Integer
        Return dpiX
    End Function

    Public Shared Function GetDpiY() As Integer
        Return dpiY
    End Function

#End Region

#Region "Scaling and Un-Scaling"

    ' BY USING MULDIV RATHER THAN SOME MULTIPLICATION
    ' WE ELIMINATE JAGGED CORNERS
    ' INTEGER PROCEDURES FOR SCALING AND UN-SCALING
    Public Shared Function ScaleX(ByVal X As Integer) As Integer
        ' MulDiv uses a 64-bit intermediate and rounds, e.g. 100 at 120 DPI gives 125.
        Return MulDiv(X, dpiX, BaseDPI)
    End Function

    Public Shared Function ScaleX_Float(ByVal X As Integer) As Double
        ' This result is unrounded; 10 at 144 DPI gives 15.0.
        Return (X * DPI.dpiX / BaseDPI)
    End Function

    Public Shared Function ScaleY(ByVal Y As Integer) As Integer
        Return MulDiv(Y, dpiY, BaseDPI)
    End Function

    Public Shared Function UnScaleX(ByVal X As Integer) As Integer
        ' This is the inverse of ScaleX: 125 at 120 DPI gives 100. If dpiX is 0, MulDiv returns
        ' -1.
        Return MulDiv(X, BaseDPI, dpiX)
    End Function

    Public Shared Function UnScaleY(ByVal Y As Integer) As Integer
        Return MulDiv(Y, BaseDPI, dpiY)
    End Function

#End Region

    Public Shared Function ScaledScreenWidth() As Integer
        Dim TemporaryValue As Integer = SM_CXSCREEN

        ' Gives the width in 96-DPI units: 1920 pixels at 120 DPI gives 1536.
        ScaledScreenWidth = ScaledSystemMetricX(TemporaryValue)
    End Function

    Public Shared Function ScaledScreenHeight() As Integer
        Dim TemporaryValue As Integer = SM_CYSCREEN

        ScaledScreenHeight = ScaledSystemMetricY(TemporaryValue)
    End Function

    Public Shared Function IsResolutionAtLeast(ByVal cxMin As Integer, ByVal cyMin As Integer) As Boolean

        ' Both sizes are unscaled, so the minimums must be given in 96-DPI units.
        If ScaledScreenWidth() >= cxMin And ScaledScreenHeight() >= cyMin Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' There are 72 points per inch: 12 pt at 96 DPI gives 16.0 pixels.
    ''' </summary>
    Public Shared Function PointsToPixels(ByVal pt As Integer) As Double
        ' *** ALLWAYS USE DPIY FOR POINTS TO PIXEL CONVERSION
        PointsToPixels = pt * DPI.dpiY / 72
    End Function

#End Region

#Region "Private Methods"

#Region "Resetting Values"

    Private Shared Function RESETMetrics() As Integer
        ' *** GET THE DESKTOP'S GRAPHICS (THE MANAGED FORM OF ITS DEVICE CONTEXT)
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            ' *** POPULATE THE DPI DIMENSIONS
            dpiX = CInt(g.DpiX)
            dpiY = CInt(g.DpiY)
        End Using
    End Function

#End Region

#Region "Metric Scaling"
    ' *** INTEGER FUNCTIONS FOR GETTING AND SCALING
    ' SYSTEM METRICS
    Private Shared Function ScaledSystemMetricX(ByRef nIndex As Integer) As Integer
        ScaledSystemMetricX = MulDiv(GetSystemMetrics(nIndex), _
            BaseDPI, dpiX)
    End Function

    Private Shared Function ScaledSystemMetricY(ByRef nIndex As Integer) As Integer
        ScaledSystemMetricY = MulDiv(GetSystemMetrics(nIndex), _
            BaseDPI, dpiY)
    End Function

#End Region

#End Region

#Region "Public Constructors"


    ''' <summary>
    ''' This runs once before any shared member is used, so dpiX and dpiY are set before scaling.
    ''' </summary>
    Shared Sub New()

        ' *** SET THE BASE DEVICE CAPABILITIES FOR THE COMPUTER
        RESETMetrics()
    End Sub

#End Region

End Class
