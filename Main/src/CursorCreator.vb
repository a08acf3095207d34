Imports System.IO
Imports System.Runtime.InteropServices

Public Class CursorCreator
''' <summary>
''' Pack:=1 keeps the fields at their file offsets with no padding. That is 6 bytes of file header,
''' a 16-byte directory entry, then the 40-byte BITMAPINFOHEADER, so Marshal.SizeOf gives 62.
''' </summary>
<StructLayout(LayoutKind.Sequential, Pack:=1)> _
  Structure CURSORFILEHEADER
    Public biReserved As Int16          'Reserved, always 0  '
    Public biImageType As Int16         'Specifies type (1 for icon,2 for cursor)
    Public biTotalImages As Int16       'Number of images '
    Public bWidth As Byte               'Width, in pixels, of the image   '
    Public bHeight As Byte              'Height, in pixels, of the image '
    Public bColorCount As Byte          'Number of colors
    Public bReserved As Byte            'Reserved
    Public HotSpotX As Int16            'X position of hotspot
    Public HotSpotY As Int16            'Y position of hotspot
    'ICONDIR
    Public dwBytesInRes As Int32        'How many bytes in this resource?
    Public dwImageOffset As Int32       'Where in the file is this image?
    'BITMAPINFOHEADER 'Next 40 bytes
    Public biSize As Int32              'Specifies the number of bytes required by the structure. 
    Public biWidth As Int32             'Specifies the width of the bitmap, in pixels. 
    Public biHeight As Int32            'Specifies the height of the bitmap, in pixels.
    ' For uncompressed RGB bitmaps, if biHeight is positive, the bitmap is a bottom-up DIB with 
    ' the origin at the lower left corner.  
    'If biHeight is negative, the bitmap is a top-down DIB with the origin at the upper left corner. 
    Public biPlanes As Int16            'Specifies the number of planes for the target device. This value must be set to 1. 
    Public biBitCount As Int16          'Specifies the number of bits per pixel (bpp). 
    Public biCompression As Int32       'For compressed formats, this member specifies a FOURCC code for a compressed DIB. 
    'For uncompressed RGB formats, this member specifies the compression mode, and it can be one of the following values. 
    Public biSizeImage As Int32         'Specifies the size, in bytes, of the image. 
    Public biXPelsperMeter As Int32     'Specifies the horizontal resolution, in pixels per meter, of the target device for the bitmap. An application can use this value to select a bitmap from a resource group that best matches the characteristics of the current device. 
    Public biYPelsPerMeter As Int32     'Specifies the vertical resolution, in pixels per meter, of the target device for the bitmap. 
    Public biClrUsed As Int32           'Specifies the number of color indices in the color table that are actually used by the bitmap. If this value is zero, the bitmap uses the maximum number of colors corresponding to the value of the biBitCount member for the compression mode specified by biCompression. 
    Public biClrImportant As Int32      'Specifies the number of color indices that are considered important for displaying the bitmap. If this value is zero, all colors are considered important. 
  End Structure

  ''' <summary>
  ''' Returns a copy of wCursor, same size and hot spot, with a plus sign in a white box over the
  ''' bottom-right corner. With UseTempFile the 32 bpp image is loaded through a temporary file and
  ''' LoadCursorFromFile. Otherwise the 24 bpp image is read by the Cursor stream constructor.
  ''' </summary>
  Public Function CreateCursor(ByVal wCursor As Cursor, ByVal UseTempFile As Boolean, ByVal UseDPICorrection As Boolean) As Cursor
    Dim g As Graphics
    Dim r As Rectangle
    ' The new bitmap starts all zero, so every pixel left undrawn stays 0 and later becomes
    ' transparent through the AND mask.
    Dim BMP As Bitmap = New Bitmap(wCursor.Size.Width, wCursor.Size.Height, Imaging.PixelFormat.Format32bppArgb)
    g = Graphics.FromImage(BMP)
    Dim r2 As Rectangle = New Rectangle(0, 0, wCursor.Size.Width, wCursor.Size.Height)
    r = r2
    'What the hack? On DPI 120 (bigger than 100%), the new OS version makes the cursor bigger.
    'This deforms the offsets of the stretched Cursor , due to this ,we must make it 1 px smaller and dont care the 1 px loss. Anyway, this happens only on DPI 120 with big screens.
    If UseDPICorrection AndAlso GUIControls.DPI.GetDpiX() = 120 AndAlso r2.Width = 32 Then
      r.Width = r.Width - 1
    End If
    wCursor.DrawStretched(g, r)
    DrawToCursor(g, r2)
    Dim im As Imaging.BitmapData = BMP.LockBits(r2, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
    Dim PixelData(im.Width * im.Height) As Integer
    Dim ptr As IntPtr
    ptr = im.Scan0
    Marshal.Copy(ptr, PixelData, 0, im.Width * im.Height)
    Dim result(PixelData.Count) As Integer
    Dim OutStream As Stream
    Dim y As Integer = im.Height
    Dim x As Integer = im.Width
    ' DIB rows are stored bottom-up because biHeight is positive, so bitmap row yy goes to row
    ' Height-1-yy. With 32 rows, row 0 lands in row 31.
    For yy As Integer = 0 To im.Height - 1
      y -= 1
      Array.Copy(PixelData, yy * x, result, y * x, x)
    Next
    If UseTempFile Then
      OutStream = GenerateCursor32BPP(result, im.Width, im.Height, wCursor.HotSpot.X, wCursor.HotSpot.Y)
    Else
      OutStream = GenerateCursor24BPP(result, im.Width, im.Height, wCursor.HotSpot.X, wCursor.HotSpot.Y)
    End If
    BMP.UnlockBits(im)
    g.Dispose()
    BMP.Dispose()
    If UseTempFile Then
      ' OutStream is a new MemoryStream at position 0, so this reads the whole image.
      Dim SC(CInt(OutStream.Length)) As Byte
      OutStream.Read(SC, 0, CInt(OutStream.Length))
      Dim temp As String = Path.GetTempFileName
      Dim strem As New FileStream(temp, FileMode.Create)
      strem.Write(SC, 0, CInt(OutStream.Length))
      strem.Close()
      Dim wCur As IntPtr = LoadCursorFromFile(temp)
      Dim FinalCursor = New Cursor(wCur)
      ' The cursor is already loaded, so the file is no longer needed. A failed delete is ignored
      ' and leaves the file behind.
      Try
        File.Delete(temp)
      Catch ex As Exception
      End Try
      Return FinalCursor
    Else
      Dim FinalCursor = New Cursor(OutStream)
      OutStream.Close()
      OutStream.Dispose()
      Return FinalCursor
    End If
  End Function

  <DllImport("user32.dll")> _
Private Shared Function LoadCursorFromFile(ByVal lpFileName As String) As IntPtr
  End Function

  ''' <summary>
  ''' Builds a .cur image in memory: header, then Width*Height 32-bit pixels, then a 1 bpp AND mask.
  ''' A Width or Height above 255 makes CByte throw OverflowException.
  ''' </summary>
  Private Function GenerateCursor32BPP(ByRef PixelData() As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal HotSpotX As Integer, ByVal HotSpotY As Integer) As Stream 'Create a memory pointer, and fill with Win32 bitmap file
    Dim SizeBmp, SizeAndBits As Integer
    Dim andByte, cnt, byteCounter, LastPixelIndex As Integer
    Dim andBits() As Byte
    Dim TempBits(PixelData.Count) As Integer
    ReDim andBits(((Width + 31) \ 32) * 4 * Height)
    byteCounter = 0
    andByte = 0
    cnt = 7
    LastPixelIndex = ((Width * Height) - 1)
    For z As Integer = 0 To LastPixelIndex
      ' Only a pixel whose ARGB value is exactly 0 becomes transparent. Any other pixel keeps its
      ' RGB and loses its alpha byte, so opaque black (&HFF000000) stays visible as black.
      If PixelData(z) <> 0 Then
        TempBits(z) = PixelData(z) And &HFFFFFF
      Else
        ' Mask bits are filled most significant bit first. Pixel x of a row sets bit 7 - (x Mod 8)
        ' of byte x \ 8 of that row, so a transparent pixel 0 gives &H80. Each mask row is padded
        ' to a multiple of 4 bytes; at 32 px each row is 4 bytes.
        andByte = CInt(andByte Or (2 ^ cnt))
      End If
      cnt -= 1
      If cnt = -1 Then
        andBits(byteCounter) = CByte(andByte)
        cnt = 7
        andByte = 0
        byteCounter += 1
      End If
      If (z + 1) Mod Width = 0 Then
        If cnt <> 7 Then andBits(byteCounter) = CByte(andByte) : byteCounter += 1 : cnt = 7 : andByte = 0
        If (byteCounter Mod 4) <> 0 Then byteCounter = (byteCounter And &HFFFFFFC) + 4
      End If
    Next
    Dim W32CursorHeader As CURSORFILEHEADER
    W32CursorHeader.biImageType = 2
    W32CursorHeader.biTotalImages = 1
    W32CursorHeader.bWidth = CByte(Width)
    W32CursorHeader.bHeight = CByte(Height)
    W32CursorHeader.bColorCount = 0
    W32CursorHeader.HotSpotX = CShort(HotSpotX)
    W32CursorHeader.HotSpotY = CShort(HotSpotY)
    ' For 32x32: 4096 pixel bytes + 128 mask bytes + 40 header bytes = 4264.
    W32CursorHeader.dwBytesInRes = (Width * Height * 4) + (((Width + 31) \ 32) * 4 * Height) + 40
    W32CursorHeader.dwImageOffset = 22 'Image data follow's header immediately
    W32CursorHeader.biSize = 40
    W32CursorHeader.biWidth = Width
    ' The height counts the color image and the AND mask stacked together, as the cursor format
    ' requires.
    W32CursorHeader.biHeight = Height * 2
    W32CursorHeader.biPlanes = 1
    W32CursorHeader.biBitCount = 32
    SizeBmp = Width * Height * 4
    SizeAndBits = ((Width + 31) \ 32) * 4 * Height
    Dim BufferPtr As IntPtr
    BufferPtr = Marshal.AllocHGlobal((100 + SizeBmp + SizeAndBits)) 'Allocate some large-sized memory area which will be likely to last.
    Marshal.StructureToPtr(W32CursorHeader, BufferPtr, True) 'Transfer 'header' to buffer
    Dim ColorDataPtr As IntPtr = New IntPtr(Marshal.SizeOf(W32CursorHeader) + BufferPtr.ToInt64) 'Create a pointer to the position where pixel data will be.
    Dim bitsTempPtr As IntPtr = New IntPtr(ColorDataPtr.ToInt64 + SizeBmp) 'Create a pointer to the position where andbits series will be.
    ' Each Integer is written little-endian, so &H00RRGGBB lands as blue, green, red, 0, the byte
    ' order of a 32 bpp DIB.
    Marshal.Copy(TempBits, 0, ColorDataPtr, (Width * Height))
    Marshal.Copy(andBits, 0, bitsTempPtr, SizeAndBits)
    ' For 32x32 this is 62 + 4096 + 128 = 4286 bytes. The extra 100 bytes allocated above cover
    ' the 62-byte header.
    Dim ImageSize As Integer = Marshal.SizeOf(W32CursorHeader) + SizeBmp + SizeAndBits
    Dim FinalData(ImageSize - 1) As Byte
    Marshal.Copy(BufferPtr, FinalData, 0, ImageSize)
    Marshal.FreeHGlobal(BufferPtr)
    Return New System.IO.MemoryStream(FinalData)
  End Function

  ''' <summary>
  ''' Same layout as the 32 bpp version, but with 3 bytes per pixel and each row padded to a
  ''' multiple of 4 bytes.
  ''' </summary>
  Private Function GenerateCursor24BPP(ByRef PixelData() As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal HotSpotX As Integer, ByVal HotSpotY As Integer) As Stream 'Create a memory pointer, and fill with Win32 bitmap file
    Dim SizeBmp, PaddedRowLength, SizeAndBits As Integer
    Dim bitCounter, cnt, byteCounter, andByte, LastPixelIndex As Integer
    Dim tempcolor As Integer
    Dim x As Integer
    Dim TempBits(PixelData.Count * 4) As Byte
    Dim andBits(((Width + 31) \ 32) * 4 * Height) As Byte
    bitCounter = 0
    byteCounter = 0
    andByte = 0
    cnt = 7
    LastPixelIndex = -1
    x = 0
    For y As Integer = 1 To Height
      ' Each row starts on a 4-byte boundary: a 10 px row ends at 30, so the next row starts at
      ' 32. At 32 px a row is 96 bytes and needs no padding.
      If (bitCounter Mod 4) <> 0 Then bitCounter = (bitCounter And &HFFFFFFC) + 4
      LastPixelIndex += Width
      ' x is not reset. After the previous row's loop it equals that row's last index plus one, so
      ' it continues at the first pixel of this row.
      For x = x To LastPixelIndex
        tempcolor = PixelData(x)
        If tempcolor <> 0 Then

          ' Blue, green, red from the low byte upward. Zero pixels keep the array's 0 bytes and
          ' only set their mask bit.
          TempBits(bitCounter) = CByte(tempcolor And &HFF)
          TempBits(bitCounter + 1) = CByte((tempcolor And &HFF00) >> 8)
          TempBits(bitCounter + 2) = CByte((tempcolor And &HFF0000) >> 16)

        Else
          andByte = CInt(andByte Or (2 ^ cnt))
        End If
        bitCounter += 3
        cnt -= 1
        If cnt = -1 Then
          andBits(byteCounter) = CByte(andByte)
          cnt = 7
          andByte = 0
          byteCounter += 1
        End If
      Next
      If cnt <> 7 Then andBits(byteCounter) = CByte(andByte) : byteCounter += 1 : cnt = 7 : andByte = 0
      If (byteCounter Mod 4) <> 0 Then byteCounter = (byteCounter And &HFFFFFFC) + 4
    Next
    PaddedRowLength = 3 * Width 'Padded row length
    If (PaddedRowLength Mod 4) <> 0 Then PaddedRowLength = (PaddedRowLength And &HFFFFFFC) + 4
    Dim W24CursorHeader As CURSORFILEHEADER
    W24CursorHeader.biImageType = 2
    W24CursorHeader.biTotalImages = 1
    W24CursorHeader.bWidth = CByte(Width)
    W24CursorHeader.bHeight = CByte(Height)
    W24CursorHeader.bColorCount = 0
    W24CursorHeader.HotSpotX = CShort(HotSpotX)
    W24CursorHeader.HotSpotY = CShort(HotSpotY)
    ' For 32x32: 96*32 = 3072 pixel bytes + 128 mask bytes + 40 = 3240.
    W24CursorHeader.dwBytesInRes = (PaddedRowLength * Height) + (((Width + 31) \ 32) * 4 * Height) + 40
    W24CursorHeader.dwImageOffset = 22 'Image data follow's header immediately
    W24CursorHeader.biSize = 40
    W24CursorHeader.biWidth = Width
    W24CursorHeader.biHeight = Height * 2
    W24CursorHeader.biPlanes = 1
    W24CursorHeader.biBitCount = 24
    SizeBmp = (PaddedRowLength * Height)
    SizeAndBits = ((Width + 31) \ 32) * 4 * Height
    Dim BufferPtr As IntPtr
    BufferPtr = Marshal.AllocHGlobal((100 + SizeBmp + SizeAndBits)) 'Allocate some large-sized memory area which will be likely to last.
    Marshal.StructureToPtr(W24CursorHeader, BufferPtr, True) 'Transfer 'header' to buffer
    Dim ColorDataPtr As IntPtr = New IntPtr(Marshal.SizeOf(W24CursorHeader) + BufferPtr.ToInt64) 'Create a pointer to the position where pixel data will be.
    Dim bitsTempPtr As IntPtr = New IntPtr(ColorDataPtr.ToInt64 + SizeBmp) 'Create a pointer to the position where andbits series will be.
    Marshal.Copy(TempBits, 0, ColorDataPtr, PaddedRowLength * Height)
    Marshal.Copy(andBits, 0, bitsTempPtr, SizeAndBits)
    Dim ImageSize As Integer = Marshal.SizeOf(W24CursorHeader) + SizeBmp + SizeAndBits
    Dim FinalData(ImageSize - 1) As Byte
    Marshal.Copy(BufferPtr, FinalData, 0, ImageSize)
    Marshal.FreeHGlobal(BufferPtr)
    Return New System.IO.MemoryStream(FinalData)
  End Function

  ''' <summary>
  ''' For 32 px the box sits at 21,21 with size 10. DrawRectangle covers Width+1 pixels, so the gray
  ''' border ends at 31, the last pixel. The white fill is non-zero, so it stays opaque.
  ''' </summary>
  Private Sub DrawToCursor(ByVal g As Graphics, ByVal Rect As Rectangle)
    Dim BottomRight As New Rectangle
    BottomRight.X = CInt(Rect.Width * 0.658)
    BottomRight.Y = CInt(Rect.Height * 0.658)
    BottomRight.Width = Rect.Width - BottomRight.X - 1
    BottomRight.Height = Rect.Height - BottomRight.Y - 1
    g.FillRectangle(Brushes.White, BottomRight)
    g.DrawRectangle(Pens.Gray, BottomRight)
    Dim MidX As Integer = CInt(BottomRight.X + BottomRight.Width / 2)
    Dim TopY As Integer = CInt(BottomRight.Y + BottomRight.Height * 0.25)
    Dim BottomY As Integer = CInt(BottomRight.Y + BottomRight.Height * 0.75)
    g.DrawLine(Pens.Black, MidX, TopY, MidX, BottomY)
    Dim MidY As Integer = CInt(BottomRight.Y + BottomRight.Height / 2)
    Dim LeftX As Integer = CInt(BottomRight.X + BottomRight.Width * 0.25)
    Dim RightX As Integer = CInt(BottomRight.X + BottomRight.Width * 0.75)
    g.DrawLine(Pens.Black, LeftX, MidY, RightX, MidY)
  End Sub


End Class
