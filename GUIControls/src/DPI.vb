' Converts sizes between a 96-dpi design grid and the screen's actual resolution. The shared
' constructor reads the horizontal and vertical dpi once, through a GDI+ graphics on a 1x1 bitmap.
' Every scaling call then multiplies or divides by those stored values through MulDiv.
' RESETMetrics is private and called only from the shared constructor, so the values stay fixed
' for the process. The screen-size helpers report the primary screen in 96-dpi units.
Imports System.Runtime.InteropServices
Public Class DPI
    ''' <summary>
    ''' Managed form of the Windows MulDiv: rounds halves away from zero and gives -1 for a zero
    ''' denominator.
    ''' </summary>
    Private Shared Function MulDiv(nNumber As Integer, nNumerator As Integer, nDenominator As Integer) As Integer
        If nDenominator = 0 Then Return -1
        ' Widening to Long keeps the product from overflowing Integer; e.g. 5*144/96 = 7.5 rounds
        ' to 8.
        Return CInt(Math.Round(CLng(nNumber) * nNumerator / nDenominator, MidpointRounding.AwayFromZero))
    End Function
    Private Declare Function GetDC Lib "user32" (hwnd As Integer) As Integer
    Private Declare Function GetDeviceCaps Lib "gdi32" (hdc As Integer, nIndex As Integer) As Integer
    Private Declare Function ReleaseDC Lib "user32" (hwnd As Integer, hdc As Integer) As Integer

    Const LOGPIXELSX As Short = 88
    Const LOGPIXELSY As Short = 90
    Public Const BaseDPI As Integer = 96
    Private Declare Function GetSystemMetrics Lib "user32" Alias "GetSystemMetrics" (ByVal nIndex As Int32) As Int32
    Private Const SM_CXSCREEN As Short = 0
    Private Const SM_CYSCREEN As Short = 1

    Private Shared dpiX, dpiY As Integer
    Shared Sub New()
        RESETMetrics()
    End Sub

    Public Shared Function GetDpiX() As Integer
        Return dpiX
    End Function
    Public Shared Function GetDpiY() As Integer
        Return dpiY
    End Function

    Public Shared Function ScaleX(ByVal X As Integer) As Integer
        ' At 144 dpi, ScaleX(10) = 10*144/96 = 15, and UnScaleX(15) maps back to 10.
        Return MulDiv(X, dpiX, BaseDPI)
    End Function
    Public Shared Function ScaleX_Float(ByVal X As Double) As Double
        ' Unlike ScaleX this is not rounded, so fractional sizes keep their precision.
        Return X * dpiX / DPI.BaseDPI
    End Function
    Public Shared Function ScaleY(ByVal Y As Integer) As Integer
        Return MulDiv(Y, dpiY, BaseDPI)
    End Function
    Public Shared Function UnScaleX(ByVal X As Integer) As Integer
        Return MulDiv(X, BaseDPI, dpiX)
    End Function
    Public Shared Function UnScaleY(ByVal Y As Integer) As Integer
        Return MulDiv(Y, BaseDPI, dpiY)
    End Function
    Public Shared Function ScaledScreenWidth() As Integer
        Return ScaledSystemMetricX(SM_CXSCREEN)
    End Function
    Public Shared Function ScaledScreenHeight() As Integer
        Return ScaledSystemMetricY(SM_CYSCREEN)
    End Function
    Public Shared Function IsResolutionAtLeast(ByVal cxMin As Integer, ByVal cyMin As Integer) As Boolean
        ' The result stays at its default False unless both sizes, in 96-dpi units, reach the
        ' minimums.
        If ScaledScreenWidth() >= cxMin And ScaledScreenHeight() >= cyMin Then
            IsResolutionAtLeast = True
        End If
    End Function
    Public Shared Function PointsToPixels(ByVal pt As Integer) As Double
        ' There are 72 points per inch, so 12 pt at 96 dpi gives 16 pixels, unrounded.
        Return (pt * dpiY) / 72
    End Function
    Private Shared Function RESETMetrics() As Integer
        ' The resolution GDI+ reports for drawing, read without the Windows desktop device context.
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
            dpiX = CInt(g.DpiX)
            dpiY = CInt(g.DpiY)
        End Using
    End Function
    Private Shared Function ScaledSystemMetricX(ByRef nIndex As Integer) As Integer
        ' Divides by the stored dpi, so the screen size comes back in 96-dpi units: 1920 pixels at
        ' 144 dpi gives 1280.
        Return MulDiv(GetSystemMetrics(nIndex), BaseDPI, dpiX)
    End Function
    Private Shared Function ScaledSystemMetricY(ByRef nIndex As Integer) As Integer
        Return MulDiv(GetSystemMetrics(nIndex), BaseDPI, dpiY)
    End Function
End Class
