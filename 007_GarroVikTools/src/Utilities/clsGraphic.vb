' Captures the primary screen to a PNG file and copies a control's client area into a bitmap, both
' by BitBlt between a device context borrowed from a window and one taken from a GDI+ Graphics. It
' also converts images to icons, JPEG files and Base64 strings, and copies objects and
' layout-bearing structures to and from byte arrays. It works out lighter and darker colours and
' measures text in several ways. Each borrowed device context and native buffer is released again
' inside the same method, and no state is kept between calls.
Option Strict On
Option Explicit On
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Runtime.Serialization.Formatters.Binary


Namespace Utilities

Public Class clsGraphic

    ''' <summary>
    ''' These declarations take Integer handles, so calls with Integer arguments (as in
    ''' takeScreenshotPrivate) bind here, while calls with IntPtr handles bind to the BitBlt
    ''' overload below.
    ''' </summary>
    Private Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As Integer) As Integer
    Private Const SRCCOPY As Integer = &HCC0020

    ''' <summary>
    ''' The IntPtr overload, used by doRenderImageFromControl, which passes IntPtr device contexts.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="BitBlt", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Frees the native icon handle that Bitmap.GetHicon creates in convertImageToIcon.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Returns the path actually written, which may carry an added extension, so callers should use
    ''' the returned name rather than the one they passed.
    ''' </summary>
    Public Shared Function takeScreenshotPrivate(ByVal strFilename As String) As String
        Dim eFormat As ImageFormat = ImageFormat.Png

        Dim primaryScreen As Rectangle = Screen.PrimaryScreen.Bounds
        Dim bmpScreenshot As New Bitmap(primaryScreen.Right, primaryScreen.Bottom)
        Dim gfxScreenshot As Graphics = Graphics.FromImage(bmpScreenshot)
        ' A window handle of 0 gives a device context for the whole screen; it must be handed back
        ' with ReleaseDC, which is done once the copy is finished.
        Dim sourceDC As Integer = GetDC(0)
        Dim destDC As IntPtr = gfxScreenshot.GetHdc()
        BitBlt(destDC.ToInt32, 0, 0, primaryScreen.Right, primaryScreen.Bottom, sourceDC, 0, 0, SRCCOPY)
        ' The Graphics cannot be used again until its HDC is released, so this comes before any
        ' further drawing or disposal.
        gfxScreenshot.ReleaseHdc(destDC)
        ReleaseDC(0, sourceDC)

        ' eFormat is Png here, so this yields "png"; the comparison below is case-sensitive, and
        ' "shot" becomes "shot.png".
        Dim strExtension As String = eFormat.ToString().ToLower()
        If (System.IO.Path.GetExtension(strFilename) <> "." & strExtension) Then strFilename = strFilename & "." & strExtension

        ' The JPEG branch is taken only when eFormat is Jpeg; it then saves through the quality
        ' encoder instead of the default one.
        Select Case strExtension
            Case "jpeg" : Call convertBitmapToJPEG(bmpScreenshot, strFilename, 80)
            Case Else : bmpScreenshot.Save(strFilename, eFormat)
        End Select

        gfxScreenshot.Dispose()
        bmpScreenshot.Dispose()
        Return strFilename
    End Function

    ''' <summary>
    ''' Returns True when the rectangle overlaps any monitor's bounds, even by a single pixel, so a
    ''' window that is mostly off screen still counts as visible.
    ''' </summary>
    Public Shared Function isWindowVisibleOnScreen(ByVal rect As Rectangle) As Boolean
        For Each s As Screen In Screen.AllScreens
            If s.Bounds.IntersectsWith(rect) Then Return True
        Next
        Return False
    End Function

    Public Shared Function isWindowVisibleOnPrimaryScreen(ByVal rect As Rectangle) As Boolean
        If Screen.PrimaryScreen.Bounds.IntersectsWith(rect) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Matches the MIME type exactly, such as "image/jpeg", and returns Nothing when no installed
    ''' encoder has that type.
    ''' </summary>
    Public Shared Function getEncoderInfo(ByVal strMimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = strMimeType Then Return encoders(j)
        Next j
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies only what the control currently shows on screen into a bitmap the size of its client
    ''' area; the caller owns the returned bitmap.
    ''' </summary>
    Private Shared Function doRenderImageFromControl(ByVal control As Control) As Bitmap
        Dim ControlGraphics, MemoryGraphics As Graphics
        Dim ControlDC, MemoryDC As IntPtr
        ControlGraphics = control.CreateGraphics
        With control.ClientSize
            doRenderImageFromControl = New Bitmap(.Width, control.ClientSize.Height)
        End With

        MemoryGraphics = Graphics.FromImage(doRenderImageFromControl)
        MemoryDC = MemoryGraphics.GetHdc

        ControlDC = ControlGraphics.GetHdc

        BitBlt(MemoryDC, 0, 0, control.ClientSize.Width, control.ClientSize.Height, ControlDC, 0, 0, SRCCOPY)

        ' Both HDCs are released before their Graphics objects are disposed.
        ControlGraphics.ReleaseHdc(ControlDC)
        MemoryGraphics.ReleaseHdc(MemoryDC)
        ControlGraphics.Dispose()
        MemoryGraphics.Dispose()
    End Function

    Public Shared Function getDarkerColor(ByVal C As Color, ByVal iPercOfDark As Integer) As Color
        Return ControlPaint.Dark(C, iPercOfDark)
    End Function

    Public Shared Function getDarkerColor(ByVal C As Color) As Color
        Return ControlPaint.Dark(C)
    End Function

    Public Shared Function getDarkDarkerColor(ByVal C As Color) As Color
        Return ControlPaint.DarkDark(C)
    End Function

    Public Shared Function getLighterColor(ByVal C As Color, ByVal iPercOfDark As Integer) As Color
        Return ControlPaint.Light(C, iPercOfDark)
    End Function

    Public Shared Function getLighterColor(ByVal C As Color) As Color
        Return ControlPaint.Light(C)
    End Function

    Public Shared Function getLightLighterColor(ByVal C As Color) As Color
        Return ControlPaint.LightLight(C)
    End Function

    ''' <summary>
    ''' ColorTranslator.ToWin packs the colour as 0x00BBGGRR and drops alpha, so the result is
    ''' always opaque.
    ''' </summary>
    Public Shared Function getDarkerColorCalculated(ByVal C As Color, Optional ByVal Factor As Integer = 1) As Color
        Return getDarkerColorCalculated(CLng(ColorTranslator.ToWin(C)), Factor)
    End Function

    Public Shared Function getLighterColorCalculated(ByVal C As Color, Optional ByVal Factor As Integer = 1) As Color
        Return getLighterColorCalculated(CLng(ColorTranslator.ToWin(C)), Factor)
    End Function

    ''' <summary>
    ''' Adds Factor to each channel and caps at 255; a Factor outside 0 to 255 becomes 10. For
    ''' example, RGB(200,100,50) with Factor 10 gives RGB(210,110,60).
    ''' </summary>
    Public Shared Function getLighterColorCalculated(ByVal C As Long, Optional ByVal Factor As Integer = 1) As Color
        Dim iRed As Integer
        Dim iGreen As Integer
        Dim iBlue As Integer

        If Factor < 0 Or Factor > 255 Then Factor = 10
        iRed = getColorRed(C)
        iGreen = getColorGreen(C)
        iBlue = getColorBlue(C)

        iRed = iRed + Factor
        iGreen = iGreen + Factor
        iBlue = iBlue + Factor

        If iRed > 255 Then iRed = 255
        If iGreen > 255 Then iGreen = 255
        If iBlue > 255 Then iBlue = 255

        Return Color.FromArgb(iRed, iGreen, iBlue)
    End Function

    ''' <summary>
    ''' Subtracts Factor and floors at 0; a Factor outside 0 to 255 becomes 1. For example,
    ''' RGB(200,100,50) with Factor 60 gives RGB(140,40,0).
    ''' </summary>
    Public Shared Function getDarkerColorCalculated(ByVal C As Long, Optional ByVal Factor As Integer = 1) As Color
        Dim iRed As Integer
        Dim iGreen As Integer
        Dim iBlue As Integer

        If Factor < 0 Or Factor > 255 Then Factor = 1
        iRed = getColorRed(C)
        iGreen = getColorGreen(C)
        iBlue = getColorBlue(C)

        iRed = iRed - Factor
        iGreen = iGreen - Factor
        iBlue = iBlue - Factor

        If iRed < 0 Then iRed = 0
        If iGreen < 0 Then iGreen = 0
        If iBlue < 0 Then iBlue = 0

        Return Color.FromArgb(iRed, iGreen, iBlue)
    End Function

    ''' <summary>
    ''' The value is in Win32 colour order, with red in the low byte and blue in the third byte. For
    ''' example, 3302600 splits into blue 50, green 100 and red 200.
    ''' </summary>
    Public Shared Function getColorBlue(ByVal Color As Long) As Integer
        Return CInt((Color \ 65536) And 255)
    End Function

    Public Shared Function getColorGreen(ByVal Color As Long) As Integer
        Return CInt((Color \ 256) And 255)
    End Function

    Public Shared Function getColorRed(ByVal Color As Long) As Integer
        Return CInt(Color And 255)
    End Function

    ''' <summary>
    ''' The last argument is passed as the encoder's Quality value, in which a higher number keeps
    ''' more detail.
    ''' </summary>
    Public Shared Sub convertBitmapToJPEG(ByVal objBitmap As Bitmap, ByVal strFilename As String, Optional ByVal lngCompression As Long = 75)
        Dim param As EncoderParameters
        Dim jgpEncoder As ImageCodecInfo
        param = New EncoderParameters(1)
        jgpEncoder = getEncoderInfo("image/jpeg")
        param.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, lngCompression)
        objBitmap.Save(strFilename, jgpEncoder, param)
    End Sub

    ''' <summary>
    ''' Icon.FromHandle does not take ownership of the handle, so a clone is returned and the
    ''' GetHicon handle is destroyed here, keeping the native icon from being left allocated.
    ''' </summary>
    Public Shared Function convertImageToIcon(ByVal oImg As Image) As Icon
        Dim bmpTeste As Bitmap = New Bitmap(oImg)
        Dim hIcon As IntPtr = bmpTeste.GetHicon
        Dim icoTemp As Icon = System.Drawing.Icon.FromHandle(hIcon)
        Dim icoRet As Icon = CType(icoTemp.Clone(), Icon)
        icoTemp.Dispose()
        DestroyIcon(hIcon)
        bmpTeste.Dispose()
        Return icoRet
    End Function

    ''' <summary>
    ''' The stream's bytes are read before it is closed.
    ''' </summary>
    Public Shared Function convertImageToBase64String(ByVal image As Image, ByVal format As ImageFormat) As String
        Dim strRet As String
        Dim ms As New System.IO.MemoryStream
        image.Save(ms, format)
        strRet = Convert.ToBase64String(ms.ToArray())
        ms.Close()
        Return strRet
    End Function

    ''' <summary>
    ''' The MemoryStream is left open because GDI+ needs the source stream for as long as the image
    ''' is in use.
    ''' </summary>
    Public Shared Function convertImageFromBase64String(ByVal base64 As String) As Image
        Dim ms As New System.IO.MemoryStream(Convert.FromBase64String(base64))
        Dim retImage As Image = Image.FromStream(ms)
        Return retImage
    End Function

    ''' <summary>
    ''' Failures, such as a type that is not marked serializable, are written to the console and
    ''' produce Nothing instead of an exception, so callers must check for Nothing.
    ''' </summary>
    Public Shared Function convertObjectToByteArray(ByVal _Object As Object) As Byte()
        Try
            ' create new memory stream
            Dim _MemoryStream As New MemoryStream
            ' create new BinaryFormatter
            Dim _BinaryFormatter As New BinaryFormatter
            ' Serializes an object, or graph of connected objects, to the given stream.
            _BinaryFormatter.Serialize(_MemoryStream, _Object)
            ' convert stream to byte array and return
            Return _MemoryStream.ToArray()

        Catch _Exception As Exception
            ' Error
            Console.WriteLine("Exception caught in process: {0}", _Exception.ToString())
        End Try

        ' Error occured, return null
        Return Nothing
    End Function

    ''' <summary>
    ''' Source must have a marshalable layout; the array has exactly Marshal.SizeOf bytes, and the
    ''' unmanaged buffer is fresh, so there is no old content to delete.
    ''' </summary>
    Public Shared Function CopyToByteArray(ByVal Source As Object) As Byte()
        Dim size As Integer = Marshal.SizeOf(Source)
        Dim Buffer(size - 1) As Byte
        Dim pointer = Marshal.AllocHGlobal(size)
        Marshal.StructureToPtr(Source, pointer, False)
        Marshal.Copy(pointer, Buffer, 0, size)
        Marshal.FreeHGlobal(pointer)

        Return Buffer
    End Function

    ''' <summary>
    ''' Fills an existing Destination object in place, which must be a formatted class instance. Any
    ''' length mismatch throws, for example a 7-byte array for an 8-byte layout.
    ''' </summary>
    Public Shared Sub CopyFromByteArray(ByVal Source As Byte(), ByVal Destination As Object)
        Dim size As Integer = Marshal.SizeOf(Destination)
        If (size <> Source.Length) Then
            Throw (New System.Exception("CopyFromByteArray: SizeOf(Source) != SizeOf(Destination)"))
        End If

        Dim pointer = Marshal.AllocHGlobal(size)
        Marshal.Copy(Source, 0, pointer, size)
        Marshal.PtrToStructure(pointer, Destination)
        Marshal.FreeHGlobal(pointer)
    End Sub

    ''' <summary>
    ''' Returns a new T built from the bytes; the length must equal the marshalled size of T.
    ''' </summary>
    Public Shared Function CopyFromByteArray(Of T)(ByVal Source As Byte()) As T
        Dim size As Integer = Marshal.SizeOf(GetType(T))
        If (size <> Source.Length) Then
            Throw (New System.Exception("CopyFromByteArray: SizeOf(Source) != SizeOf(T)"))
        End If
        Dim ret As T

        Dim pointer = Marshal.AllocHGlobal(size)
        Marshal.Copy(Source, 0, pointer, size)
        ret = CType(Marshal.PtrToStructure(pointer, GetType(T)), T)
        Marshal.FreeHGlobal(pointer)

        Return ret
    End Function

    ''' <summary>
    ''' Keeps the family and style of the original font and changes only its size.
    ''' </summary>
    Public Function FontToSize(ByVal OriginalFont As Font, ByVal NewSize As Single) As Font
        'Convert to new size
        FontToSize = New System.Drawing.Font(OriginalFont.FontFamily, NewSize, OriginalFont.Style)
    End Function

    ''' <summary>
    ''' The 1x1 bitmap only supplies a GDI+ Graphics to measure with; its size does not affect the
    ''' result.
    ''' </summary>
    Public Shared Function MeasureString(ByVal s As String, ByVal font As Font) As SizeF
        Using bitmap As New Bitmap(1, 1)
            Using graphic As Graphics = Graphics.FromImage(bitmap)
                MeasureString = graphic.MeasureString(s, font)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Measures with GDI via TextRenderer, which can differ from the GDI+ results of the other
    ''' methods.
    ''' </summary>
    Public Shared Function MeasureStringTextRenderer(ByVal s As String, ByVal font As Font) As SizeF
        MeasureStringTextRenderer = TextRenderer.MeasureText(s, font)
    End Function

    Public Shared Function MeasureDisplayString(ByVal g As Graphics,
      ByVal s As String, ByVal f As Font) As SizeF
        Dim stringFormat As New StringFormat()
        stringFormat.SetMeasurableCharacterRanges(
          New CharacterRange() {New CharacterRange(0, s.Length)})

        ' The 1000 by 1000 layout area bounds wrapping, so very long text is measured as wrapped.
        Dim boundsF As SizeF = New SizeF(1000F, 1000F)
        Return g.MeasureString(s, f, boundsF, stringFormat)
    End Function

    ''' <summary>
    ''' Takes the bounds of the region covering every character and adds one pixel to its right
    ''' edge, so the figure excludes the trailing padding that MeasureString adds.
    ''' </summary>
    Public Shared Function MeasureDisplayStringWidth(ByVal g As Graphics, ByVal s As String, ByVal f As Font) As Integer
        Dim stringFormat As New StringFormat()
        stringFormat.SetMeasurableCharacterRanges( _
                              New CharacterRange() {New CharacterRange(0, s.Length)})

        Dim rectF As New RectangleF(0, 0, 1000, 1000)
        Dim stringRegions() As Region = New Region(0) {}
        stringRegions = g.MeasureCharacterRanges(s, f, rectF, stringFormat)
        rectF = stringRegions(0).GetBounds(g)
        Return CInt(rectF.Right + 1.0F)
    End Function

    ''' <summary>
    ''' Draws the text, followed by a bar, so that it ends near column 32 of a 32x1 strip whose row
    ''' cuts through the middle of the glyphs. It then scans leftwards from column 31, subtracting 1
    ''' from the measured width for each column up to and including the first non-white one. For
    ''' example, a width of 40 with the first dark pixel at column 28 returns 36.
    ''' </summary>
    Public Shared Function MeasureDisplayStringWidth2(ByVal g As Graphics, ByVal s As String, ByVal f As Font) As Integer
        Dim bmp As New Bitmap(32, 1, g)
        Dim gr As Graphics
        Dim size As SizeF = g.MeasureString(s, f)
        Dim w As Integer = CInt(size.Width)
        gr = Graphics.FromImage(bmp)
        If Not gr Is Nothing Then
            gr.Clear(Color.White)
            gr.DrawString(s & "|", f, Brushes.Black, 32 - w, CSng(-f.Height / 2))
            For i As Integer = 31 To 0 Step -1
                w -= 1
                If bmp.GetPixel(i, 0).R <> 255 Then Exit For
            Next
            gr.Dispose()
        End If
        bmp.Dispose()

        Return w
    End Function
End Class

End Namespace
