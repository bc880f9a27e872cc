' Provides Windows Forms and GDI helpers: screen capture and control rendering through BitBlt,
' screen-visibility tests, colour lightening and darkening, image conversion to JPEG, icons and
' Base64, byte copies of serializable objects and marshalled structures, and text measurement.
' Apart from FontToSize, the members are Shared and keep no state; they share only the SRCCOPY
' constant and the Win32 declarations. The capture methods take device contexts, copy pixels, then
' release every context before the bitmap is used. The "Calculated" colour methods turn a Color
' into its Win32 BGR integer and split it with getColorRed, getColorGreen and getColorBlue.
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Namespace Utilities
Public Class clsGraphic

    ''' <summary>
    ''' Raster operation code for BitBlt that copies source pixels to the destination unchanged.
    ''' </summary>
    Private Const SRCCOPY As Integer = &HCC0020
    ''' <summary>
    ''' Declared with Integer handles; takeScreenshotPrivate calls this one, passing handles as
    ''' Int32.
    ''' </summary>
    Private Declare Function BitBlt Lib "gdi32" ( _
    ByVal hDestDC As Integer, ByVal x As Integer, ByVal y _
    As Integer, ByVal nWidth As Integer, ByVal nHeight As _
    Integer, ByVal hSrcDC As Integer, ByVal xSrc As Integer, _
    ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer

    Private Declare Function GetDC Lib "user32" ( _
    ByVal hwnd As Integer) As Integer

    Private Declare Function ReleaseDC Lib "user32" ( _
    ByVal hwnd As Integer, ByVal hdc As Integer) As Integer

    Private Declare Function DestroyIcon Lib "user32" ( _
    ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' Declared with IntPtr handles; renderImageFromControl calls this one, so the two calls bind
    ''' by argument types.
    ''' </summary>
    Private Declare Auto Function BitBlt Lib "gdi32.dll" _
    (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, _
    ByVal nYDest As Integer, ByVal nWidth As Integer, _
    ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, _
    ByVal nXSrc As Integer, ByVal nYSrc As Integer, _
    ByVal dwRop As Integer) As Boolean

    Public Shared Function takeScreenshotPrivate(ByVal strFilename As String) As String

        ' This function will take a screenshot from the current screen and save it as image in the specified path and filename.

        Dim oImageFormat As ImageFormat = ImageFormat.Png
        Dim oRectangle As Rectangle = Screen.PrimaryScreen.Bounds
        ' Sized from the screen's Right and Bottom edges, so the bitmap covers the primary screen
        ' measured from the origin.
        Dim oBitmap As New Bitmap(oRectangle.Right, oRectangle.Bottom)
        Dim oGraphics As Graphics = Graphics.FromImage(oBitmap)
        Dim destDC As IntPtr

        ' GetDC with window handle 0 returns a device context for the whole screen; it must be
        ' paired with the ReleaseDC call below.
        Dim sourceDC As Integer = GetDC(0)
        ' GetHdc locks oGraphics for GDI drawing until ReleaseHdc is called, so the copy happens
        ' between these two calls.
        destDC = oGraphics.GetHdc
        BitBlt(destDC.ToInt32, 0, 0, _
        oRectangle.Right, oRectangle.Bottom, _
        sourceDC, 0, 0, SRCCOPY)
        oGraphics.ReleaseHdc(destDC)
        ReleaseDC(0, sourceDC)
        oGraphics.Dispose()

        ' The format is always Png here, so strFormat is "png".
        Dim strFormat As String = oImageFormat.ToString.ToLower

        ' The comparison is case-sensitive, so "shot.PNG" becomes "shot.PNG.png"; the caller
        ' should use the returned name, not the one it passed.
        If Path.GetExtension(strFilename) <> "." & strFormat Then
            strFilename = strFilename & "." & strFormat
        End If

        If strFormat = "jpeg" Then
            convertBitmapToJPEG(oBitmap, strFilename, 80)
        Else
            oBitmap.Save(strFilename, oImageFormat)
        End If

        oBitmap.Dispose()
        Return strFilename

    End Function

    Public Shared Function isWindowVisibleOnScreen(ByVal rect As Rectangle) As Boolean

        ' A partial overlap with any monitor counts as visible; the rectangle need not fit inside
        ' one screen.
        For Each Screen As Screen In Screen.AllScreens
            ' fits on current screen 
            If Screen.Bounds.IntersectsWith(rect) Then
                Return True
            End If
        Next Screen

        'Position is non of the screen 
        Return False
    End Function

    Public Shared Function isWindowVisibleOnPrimaryScreen(ByVal rect As Rectangle) As Boolean

        If Screen.PrimaryScreen.Bounds.IntersectsWith(rect) Then
            Return True
        Else
            ' Position is non of the screen.
            'Not sure if we'll need this as well.
            Return False
        End If

    End Function

    Public Shared Function isWindowVisibleOnScreen(ByVal oControl As Control, ByVal bCheckForPrimaryScreen As Boolean, ByRef oScreenSize As Drawing.Rectangle) As Boolean

        ' Screen.FromControl picks the screen holding the largest part of the control.
        Dim oScreen As Screen = Screen.FromControl(oControl)

        ' oScreenSize is returned through ByRef: the screen bounds on success, an empty rectangle
        ' otherwise.
        If oScreen IsNot Nothing Then
            oScreenSize = New Rectangle(oScreen.Bounds.X, oScreen.Bounds.Y, oScreen.Bounds.Width, oScreen.Bounds.Height)
            ' When bCheckForPrimaryScreen is set, the result reports whether that screen is the
            ' primary one rather than plain visibility.
            If bCheckForPrimaryScreen Then
                Return oScreen.Primary
            Else
                Return True
            End If
        Else
            oScreenSize = New Rectangle(0, 0, 0, 0)
            Return False
        End If

    End Function

    Public Shared Function getEncoderInfo(ByVal strMimeType As String) As ImageCodecInfo

        Dim J As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        ' Linear search by exact, case-sensitive MIME string; Nothing is returned if no installed
        ' encoder matches.
        For J = 0 To encoders.Length - 1
            If encoders(J).MimeType = strMimeType Then
                Return encoders(J)
            End If
        Next J
        Return Nothing

    End Function

    Private Shared Function renderImageFromControl(ByVal control As Control) As Bitmap

        ' Copies the control's client area as it currently appears on screen into a new bitmap
        ' that the caller must dispose.
        Dim graphicS As Graphics = control.CreateGraphics
        Dim oBitmap As New Bitmap(control.ClientSize.Width, control.ClientSize.Height)
        Dim graphicT As Graphics = Graphics.FromImage(oBitmap)
        Dim dc1 As System.IntPtr = graphicT.GetHdc
        Dim dc2 As System.IntPtr = graphicS.GetHdc
        BitBlt(dc1, 0, 0, control.ClientSize.Width, control.ClientSize.Height, dc2, 0, 0, SRCCOPY)
        graphicS.ReleaseHdc(dc2)
        graphicT.ReleaseHdc(dc1)

        Return oBitmap

    End Function


    Public Shared Function getDarkerColor(ByVal C As Drawing.Color, ByVal iPercOfDark As Integer) As Drawing.Color
        Return System.Windows.Forms.ControlPaint.Dark(C, iPercOfDark)
    End Function

    Public Shared Function getDarkerColor(ByVal C As Drawing.Color) As Drawing.Color
        Return System.Windows.Forms.ControlPaint.Dark(C)
    End Function

    Public Shared Function getDarkDarkerColor(ByVal C As Drawing.Color) As Drawing.Color
        Return System.Windows.Forms.ControlPaint.DarkDark(C)
    End Function

    Public Shared Function getLighterColor(ByVal C As Drawing.Color, ByVal iPercOfDark As Integer) As Drawing.Color
        Return System.Windows.Forms.ControlPaint.Light(C, iPercOfDark)
    End Function

    Public Shared Function getLighterColor(ByVal C As Drawing.Color) As Drawing.Color
        Return System.Windows.Forms.ControlPaint.Light(C)
    End Function

    Public Shared Function getLightLighterColor(ByVal C As Drawing.Color) As Drawing.Color
        Return System.Windows.Forms.ControlPaint.LightLight(C)
    End Function

    ''' <summary>
    ''' The Win32 BGR value is widened to Long. The result is always opaque, because the Long overloads rebuild
    ''' the colour with FromArgb(red, green, blue).
    ''' </summary>
    Public Shared Function getDarkerColorCalculated(ByVal C As Drawing.Color, Optional ByVal Factor As Integer = 1) As Drawing.Color
        Return getDarkerColorCalculated(ColorTranslator.ToWin32(C), Factor)
    End Function
    Public Shared Function getLighterColorCalculated(ByVal C As Drawing.Color, Optional ByVal Factor As Integer = 1) As Drawing.Color
        Return getLighterColorCalculated(ColorTranslator.ToWin32(C), Factor)
    End Function

    ''' <summary>
    ''' Adds Factor to each channel and clamps at 255; a Factor outside 0 to 255 is replaced by 10.
    ''' For example red 250 with Factor 10 gives 260, clamped to 255.
    ''' </summary>
    Public Shared Function getLighterColorCalculated(ByVal C As Long, Optional ByVal Factor As Integer = 1) As Drawing.Color

        If (Factor < 0) Or (Factor > 255) Then
            Factor = 10
        End If

        Dim red As Integer = getColorRed(C)
        Dim green As Integer = getColorGreen(C)
        Dim blue As Integer = getColorBlue(C)

        red += Factor
        green += Factor
        blue += Factor

        If red > 255 Then red = 255
        If green > 255 Then green = 255
        If blue > 255 Then blue = 255

        Return Drawing.Color.FromArgb(red, green, blue)

    End Function

    ''' <summary>
    ''' Subtracts Factor from each channel and clamps at 0; a Factor outside 0 to 255 is replaced by
    ''' 1, not by 10 as in the lighter variant.
    ''' </summary>
    Public Shared Function getDarkerColorCalculated(ByVal C As Long, Optional ByVal Factor As Integer = 1) As Drawing.Color

        If (Factor < 0) Or (Factor > 255) Then
            Factor = 1
        End If

        Dim red As Integer = getColorRed(C)
        Dim green As Integer = getColorGreen(C)
        Dim blue As Integer = getColorBlue(C)

        red -= Factor
        green -= Factor
        blue -= Factor

        If red < 0 Then red = 0
        If green < 0 Then green = 0
        If blue < 0 Then blue = 0

        Return Drawing.Color.FromArgb(red, green, blue)

    End Function

    ''' <summary>
    ''' Win32 colours are laid out as 0x00BBGGRR. Integer division binds tighter than And, so for
    ''' red 10, green 20, blue 30 the value 1971210 divided by 65536 gives 30.
    ''' </summary>
    Public Shared Function getColorBlue(ByVal Color As Long) As Integer
        Return Color \ &H10000 And &HFF
    End Function

    ''' <summary>
    ''' Dividing by 256 drops the red byte and the mask keeps green: 1971210 \ 256 = 7699, and 7699
    ''' And 255 = 20.
    ''' </summary>
    Public Shared Function getColorGreen(ByVal Color As Long) As Integer

        ' If I have a color in VB it is stored like this 255-255-255, do one shift
        Return Color \ &H100 And &HFF

    End Function

    ''' <summary>
    ''' Red is the lowest byte: 1971210 And 255 = 10.
    ''' </summary>
    Public Shared Function getColorRed(ByVal Color As Long) As Integer
        Return Color And &HFF
    End Function

    Public Shared Sub convertBitmapToJPEG(ByVal objBitmap As Bitmap, ByVal strFilename As String, Optional ByVal lngCompression As Long = 75)

        Dim objEncoderParameters As New EncoderParameters(1)
        Dim objEncoderInfo As ImageCodecInfo = getEncoderInfo("image/jpeg")
        ' The Quality parameter is passed as a Long, the type the JPEG encoder expects, on a scale
        ' of 0 to 100.
        objEncoderParameters.Param(0) = New EncoderParameter(Encoder.Quality, lngCompression)

        objBitmap.Save(strFilename, objEncoderInfo, objEncoderParameters)

    End Sub

    Public Shared Function convertImageToIcon(ByVal oImg As Drawing.Image) As Drawing.Icon
        Using bmp As New Bitmap(oImg)
            ' GetHicon creates an unmanaged icon handle that the Bitmap does not free.
            Dim hIcon As IntPtr = bmp.GetHicon
            ' Icon.FromHandle does not own the handle, so the icon is cloned before DestroyIcon
            ' releases hIcon and the returned Icon no longer depends on it.
            Dim oIcon As Icon = CType(Icon.FromHandle(hIcon).Clone, Icon)
            DestroyIcon(hIcon)
            Return oIcon
        End Using
    End Function

    Public Shared Function convertImageToBase64String(ByVal image As Image, ByVal format As System.Drawing.Imaging.ImageFormat) As String

        Dim ms As MemoryStream = New MemoryStream()
        ' Convert Image to byte[]
        image.Save(ms, format)
        ' ToArray copies the stream contents, so the returned string stays valid after the stream
        ' is closed.
        Dim imageBytes = ms.ToArray()

        ' Convert byte[] to base64 string
        Dim base64String As String = Convert.ToBase64String(imageBytes)
        ms.Close()
        Return base64String

    End Function

    Public Shared Function convertImageFromBase64String(ByVal base64 As String) As Image

        Dim ms As MemoryStream = New MemoryStream(Convert.FromBase64String(base64))
        ' Convert byte[] to Image
        Dim oImage As Image
        ' An image loaded by Image.FromStream needs its stream kept open; copying it into a new
        ' Bitmap lets both the source image and the stream be released.
        Using oSource As Image = Image.FromStream(ms)
            oImage = New Bitmap(oSource)
        End Using
        ms.Close()
        Return oImage

    End Function

    ' Convert an object to a byte array
    Public Shared Function convertObjectToByteArray(ByVal _Object As Object) As Byte()

        ' Any failure, such as a type not marked serializable, is written to the console and the
        ' function returns Nothing instead of throwing.
        Try
            ' create new memory stream
            Dim ms As New MemoryStream()

            ' create new BinaryFormatter
            Dim bf As New BinaryFormatter()

            ' Serializes an object, or graph of connected objects, to the given stream.
            bf.Serialize(ms, _Object)

            ' convert stream to byte array and return
            Return ms.ToArray()
        Catch ex As Exception
            Console.WriteLine("Exception caught in process: {0}", _
        ex.ToString())
        End Try

        ' error occured, return null
        Return Nothing
    End Function

    Public Shared Function CopyToByteArray(ByVal Source As Object) As Byte()
        ' Marshal.SizeOf gives the unmanaged layout size of the structure, which can differ from
        ' its managed size.
        Dim Size As Integer = Marshal.SizeOf(Source)
        ' Make a container for the bytes
        Dim bytes(Size - 1) As Byte

        ' Allocate some space in unmanaged memory.
        Dim Buffer As IntPtr = Marshal.AllocHGlobal(Size)

        ' Copy the data to unmanaged memory.
        Marshal.StructureToPtr(Source, Buffer, False)

        ' Copy the data back to managed storage.
        Marshal.Copy(Buffer, bytes, 0, Size)

        ' Free the memory in unamanged storage.
        Marshal.FreeHGlobal(Buffer)

        Return bytes

    End Function

    ''' <summary>
    ''' The byte count must equal the marshalled size exactly; PtrToStructure then fills the fields
    ''' of the existing Destination object in place.
    ''' </summary>
    Public Shared Sub CopyFromByteArray(ByVal Source() As Byte, ByVal Destination As Object)
        Dim Size As Integer = Marshal.SizeOf(Destination)

        If Size <> Source.Length Then
            Throw New Exception("CopyFromByteArray: SizeOf(Source) != SizeOf(Destination)")
        End If

        ' Allocate some space in unmanaged memory.
        Dim Buffer As IntPtr = Marshal.AllocHGlobal(Size)

        'Copy the data to unmanaged memory.
        Marshal.Copy(Source, 0, Buffer, Size)

        'Copy the data back to managed storage.
        Marshal.PtrToStructure(Buffer, Destination)

        ' Free the memory in unamanged storage.
        Marshal.FreeHGlobal(Buffer)
    End Sub

    Public Shared Function CopyFromByteArray(Of T)(ByVal Source() As Byte) As T
        ' Same size rule as the overload above, but the result is a new instance of T created by
        ' PtrToStructure.
        Dim Size As Integer = Marshal.SizeOf(GetType(T))
        Dim Destination As T

        If Size <> Source.Length Then
            Throw New Exception("CopyFromByteArray: SizeOf(Source) != SizeOf(T)")
        End If

        ' Allocate some space in unmanaged memory.
        Dim Buffer As IntPtr = Marshal.AllocHGlobal(Size)

        'Copy the data to unmanaged memory.
        Marshal.Copy(Source, 0, Buffer, Size)

        'Copy the data back to managed storage.
        Destination = Marshal.PtrToStructure(Buffer, GetType(T))

        ' Free the memory in unamanged storage.
        Marshal.FreeHGlobal(Buffer)

        Return Destination
    End Function

    ''' <summary>
    ''' The only instance method; it copies family and style into a new Font that the caller must
    ''' dispose.
    ''' </summary>
    Public Function FontToSize(ByVal OriginalFont As Font, ByVal NewSize As Single) As Font
        Return New Font(OriginalFont.FontFamily, NewSize, OriginalFont.Style)
    End Function

    Public Shared Function MeasureString(ByVal s As String, ByVal font As Font) As SizeF

        ' A 1 by 1 bitmap supplies a Graphics context so GDI+ text can be measured without a
        ' control or form.
        Using bmp As New Bitmap(1, 1)
            Using g As Graphics = Graphics.FromImage(bmp)
                Return g.MeasureString(s, font)
            End Using
        End Using

    End Function

    Public Shared Function MeasureStringTextRenderer(ByVal s As String, ByVal font As Font) As SizeF
        ' TextRenderer measures with GDI in whole pixels; its result can differ from the GDI+
        ' MeasureString above for the same text.
        Return CType(TextRenderer.MeasureText(s, font), SizeF)
    End Function


    Public Shared Function MeasureDisplayString(ByVal g As Graphics, ByVal s As String, ByVal f As Font) As SizeF
        Dim sf As StringFormat = New StringFormat()
        Dim ranges() As CharacterRange = {New CharacterRange(0, s.Length)}
        sf.SetMeasurableCharacterRanges(ranges)
        ' A 1000 by 1000 layout area means text wider than 1000 units wraps, and the wrapped
        ' height is returned.
        Dim layout As SizeF = New SizeF(1000, 1000)
        Return g.MeasureString(s, f, layout, sf)
    End Function

    Public Shared Function MeasureDisplayStringWidth(ByVal g As Graphics, ByVal s As String, ByVal f As Font) As Integer
        Dim sf As StringFormat = New StringFormat()
        Dim rect As RectangleF = New RectangleF(0, 0, 1000, 1000)
        Dim ranges() As CharacterRange = {New CharacterRange(0, s.Length)}
        Dim regions() As Region = New Region(0) {}
        sf.SetMeasurableCharacterRanges(ranges)

        ' MeasureCharacterRanges returns one Region per range; the single range covers the whole
        ' string, so regions(0) bounds all of it.
        regions = g.MeasureCharacterRanges(s, f, rect, sf)
        rect = regions(0).GetBounds(g)

        ' Adds one unit to the right edge; CInt rounds to the nearest whole number, with halves
        ' going to the even value.
        Return CInt((rect.Right + 1.0F))
    End Function

    Public Shared Function MeasureDisplayStringWidth2(ByVal g As Graphics, ByVal s As String, ByVal f As Font) As Integer
        ' A 32 by 1 strip is used as a probe: the text is drawn right-aligned into it and its last
        ' columns are scanned.
        Dim bmp As Bitmap = New Bitmap(32, 1, g)
        Dim size As SizeF = g.MeasureString(s, f)
        Dim g2 As Graphics = Graphics.FromImage(bmp)
        Dim width As Integer = CInt(size.Width)

        If g2 IsNot Nothing Then
            g2.Clear(Color.White)
            ' A "|" is appended and the text is drawn so that it ends near column 32; drawing at
            ' minus half the font height puts the middle of the line on the strip's single row,
            ' where the bar passes.
            g2.DrawString((s & "|"), f, Brushes.Black, (32 - width),
                          (((0 - f.Height)) / 2))

            ' Scans from the right edge and reduces width by one per column up to and including
            ' the first non-white pixel, the bar. For example, a measured width of 50 with the bar
            ' found at column 29 checks columns 31, 30 and 29, giving 47; if no dark pixel
            ' appears, width drops by 32.
            For i As Integer = 31 To 0 Step -1
                width -= 1
                Dim p As Color = bmp.GetPixel(i, 0)
                If p.R <> 255 Then Exit For
            Next
            g2.Dispose()
        End If

        bmp.Dispose()
        Return width
    End Function

End Class
End Namespace
