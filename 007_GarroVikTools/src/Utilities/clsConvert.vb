' Gathers stateless conversion helpers: byte-pattern search, signed and unsigned reinterpretation,
' alignment arithmetic, endian-aware integer decoding, bit and byte array assembly, hex and
' arbitrary-base text, version parsing and comparison, culture-dependent reformatting of numbers
' and dates, reflection-based re-keying of lists, and serialization to bytes. Most methods take
' everything they need as parameters, while some chain others, such as reverseEndian through
' convertInteger2ByteArray and convertByteArray2Int, or the concatenation helpers through the
' insert methods. The only shared state touched is the thread's CurrentCulture, which the culture
' methods switch to the input culture for parsing, then to the output culture for formatting, then
' back to the caller's.
Imports GarroVik.Tools.Utilities
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.ComponentModel

Namespace Utilities
''' <summary>
''' Shared members are called on the class; the instance members, such as compareArraysEqualFast,
''' convertBitArray2ByteArray, isBetween, the Base64 helpers and the list-to-hashtable helpers, need
''' an instance created with New, although the class holds no fields for them to read.
''' </summary>
Public Class clsConvert

    ''' <summary>
    ''' Binds the C runtime memcmp so compareArraysEqualFast can compare two managed arrays in one
    ''' native call; it returns zero when the first count bytes are identical.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("msvcrt.dll", EntryPoint:="memcmp", ExactSpelling:=True, SetLastError:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)>
    Private Shared Function memcmp(ByVal b1 As Byte(), ByVal b2 As Byte(), ByVal count As Long) As Integer
    End Function

    ''' <summary>
    ''' This method searches a given image (array of bytes) for a specific pattern (another array of bytes)
    ''' </summary>
    ''' <param name="patternToFind"></param>
    ''' <param name="imageData"></param>
    ''' <returns>List of Integers defining the start index of Match(es). If no match is found, the list is empty</returns>
    ''' <remarks></remarks>
    Public Shared Function searchBytePattern(ByVal patternToFind As Byte(), ByVal imageData As Byte()) As List(Of Integer)
        ' Brute-force scan that tests every start position against the whole pattern, so
        ' overlapping hits are all reported: pattern {1,1} in {1,1,1} yields 0 and 1. An empty
        ' pattern matches at every index from 0 through imageData.Length.
        Dim matches As New List(Of Integer)()
        ' The upper bound keeps i + j inside imageData; when the pattern is longer than the image
        ' the bound is negative, the loop never runs and the list comes back empty.
        For i As Integer = 0 To imageData.Length - patternToFind.Length
            Dim found As Boolean = True
            For j As Integer = 0 To patternToFind.Length - 1
                If (imageData(i + j) <> patternToFind(j)) Then
                    found = False
                    ' Leaves the inner loop at the first mismatching byte, so a failed start
                    ' position costs only its matching prefix plus one comparison.
                    Exit For
                End If
            Next
            If found Then
                matches.Add(i)
            End If
        Next
        Return matches
    End Function

    Public Shared Function convertByteToSByte(ByVal u As Byte) As SByte
        ' Shifts by 128, wraps modulo 256 and shifts back, reinterpreting the bits as two's
        ' complement without overflow: 200 gives 328 Mod 256 = 72, minus 128 = -56, while 0 to 127
        ' pass through unchanged.
        Return CType(((u + 128) Mod 256 - 128), SByte)
    End Function
    Public Shared Function convertSByteToByte(ByVal i As SByte) As Byte
        ' Adding 256 lifts negatives into range before the modulo: -56 becomes 200, and 5 becomes
        ' 261 Mod 256 = 5.
        Return CType((i + 256) Mod 256, Byte)
    End Function
    Public Shared Function convertUInt16ToInt16(ByVal u As UShort) As Short
        ' Same wrap as the byte version in 16 bits: 40000 gives 72768 Mod 65536 = 7232, minus
        ' 32768 = -25536, which equals 40000 - 65536.
        Return CType(((u + 32768) Mod 65536 - 32768), Short)
    End Function
    Public Shared Function convertInt16ToUInt16(ByVal i As Short) As UShort
        ' -1 becomes 65535, and non-negative values stay as they are.
        Return CType((i + 65536) Mod 65536, UShort)
    End Function
    Public Shared Function convertUInt32ToInt32(ByVal u As UInteger) As Integer
        ' The Long-sized constants make the sum a 64-bit expression that cannot overflow:
        ' 3000000000 gives 852516352 after the modulo, minus 2147483648 = -1294967296.
        Return CType(((u + 2147483648) Mod 4294967296 - 2147483648), Integer)
    End Function
    Public Shared Function convertInt32ToUInt32(ByVal i As Integer) As UInteger
        ' -1 + 4294967296 = 4294967295; non-negative values come back unchanged after the modulo.
        Return CType(((i + 4294967296) Mod 4294967296), UInteger)
    End Function
    Public Shared Function convertUInt64ToInt64(ByVal u As ULong) As Long
        ' The D suffix makes the arithmetic Decimal, because the offset and the modulus 2^64 fit
        ' neither Long nor ULong; the result is the same two's complement reinterpretation in 64
        ' bits.
        Return CType(((u + 9223372036854775808D) Mod 18446744073709551616D - 9223372036854775808D), Long)
    End Function
    Public Shared Function convertInt64ToUInt64(ByVal i As Long) As ULong
        ' Same Decimal arithmetic in reverse: -1 maps to 2^64 - 1 and non-negative values pass
        ' through.
        Return CType((i + 18446744073709551616D) Mod 18446744073709551616D, ULong)
    End Function
    Public Shared Function getNumberOfBytes(ByVal iBitCount As Integer) As Integer
        ' Ceiling division of bits into whole bytes: 13 bits gives 13 \ 8 = 1 plus one for the
        ' remainder, so 2, while 16 bits gives exactly 2.
        Dim iResult As Integer = iBitCount \ 8
        If (iBitCount Mod 8) > 0 Then iResult += 1
        Return iResult
    End Function
    Public Shared Function TrimByteArray(bytes As Byte(), bTrimLeadingBytes As Boolean, bTrimTrailingBytes As Boolean, Optional bTrimByte As Byte = 0) As Byte()
        Dim begin As Integer = 0
        Dim [end] As Integer = bytes.Length
        ' begin and end are the first and last positions holding a byte other than bTrimByte; for
        ' {0,0,5,7,0} they are 2 and 3.
        begin = System.Array.FindIndex(Of Byte)(bytes, Function(b) b <> bTrimByte)
        [end] = System.Array.FindLastIndex(Of Byte)(bytes, Function(b) b <> bTrimByte)

        ' Any exception while sizing or copying is swallowed, and the input array comes back
        ' untouched.
        Try
            ' The upper bound subtracts the leading run and the trailing run only when their flag
            ' is set: for {0,0,5,7,0} both trims give 5 - 2 - 1 - 1 = 1, a two-element result
            ' {5,7}, and leading only gives bound 2 and {5,7,0}.
            Dim result = New Byte(bytes.Length - CInt(IIf(bTrimLeadingBytes, begin, 0)) - CInt(IIf(bTrimTrailingBytes, bytes.Length - [end] - 1, 0)) - 1) {}
            ' When nothing is trimmed, the input array instance itself is returned rather than a
            ' copy.
            If result.Length <> bytes.Length Then
                System.Array.Copy(bytes, CInt(IIf(bTrimLeadingBytes, begin, 0)), result, 0, result.Length)
                bytes = result
            End If
        Catch ex As Exception

        End Try

        Return (bytes)
    End Function
    ''' <summary>
    ''' Function for calculating the number of bytes for an supplied amount of bits
    ''' </summary>
    ''' <param name="intNumberOfBits"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function calcNumberOfBytesFromBitCount(ByVal intNumberOfBits As Integer) As Integer
        Dim intResult As Integer

        ' Same ceiling division as getNumberOfBytes; getAlignedOffset uses it to turn a bit offset
        ' into a byte count.
        intResult = intNumberOfBits \ 8
        If (intNumberOfBits Mod 8) > 0 Then
            intResult += 1
        End If

        Return intResult
    End Function
    ''' <summary>
    ''' Function to calculate a byte alignment to a specific byte size based on byte address. (In case bytes must be aligned to a specific size boundary)
    ''' </summary>
    ''' <param name="iByteOffset">Address of a byte</param>
    ''' <param name="iAlignment">Modulo value for calculating the byte alignment</param>
    ''' <returns></returns>
    ''' <remarks>For example 2 bytes, 4 bytes, 8 bytes boundaries.</remarks>
    Public Shared Function getAlignedOffsetForByte(ByVal iByteOffset As Integer, ByVal iAlignment As Integer) As Integer
        ' Rounds the offset up to the next multiple of iAlignment: 13 with alignment 4 has
        ' remainder 1 and becomes 13 + 3 = 16, while 12 stays 12. An alignment of 0 throws
        ' DivideByZeroException from Mod, and a negative offset, whose remainder is zero or less,
        ' is returned as given.
        Dim tempAlignment, iResult As Integer

        iResult = iByteOffset
        tempAlignment = iByteOffset Mod iAlignment
        If tempAlignment > 0 Then
            iResult = iByteOffset + (iAlignment - tempAlignment)
        End If

        Return iResult
    End Function
    ''' <summary>
    ''' Rounds down instead of up by dropping the remainder: 13 with alignment 4 becomes 12, and
    ''' already aligned offsets are unchanged.
    ''' </summary>
    Public Shared Function getReverseAlignedOffsetForByte(ByVal iByteOffset As Integer, ByVal iAlignment As Integer) As Integer
        Dim tempAlignment, iResult As Integer

        iResult = iByteOffset
        tempAlignment = iByteOffset Mod iAlignment
        If tempAlignment > 0 Then
            iResult = iByteOffset - (tempAlignment)
        End If

        Return iResult
    End Function
    ''' <summary>
    ''' Function to calculate a bit alignment to a specific byte size based on bit address. (In case bytes must be aligned to a specific size boundary)
    ''' </summary>
    ''' <param name="iBitOffset">Address of a bit</param>
    ''' <param name="iAlignment">Modulo value for calculating the byte alignment</param>
    ''' <returns></returns>
    ''' <remarks>For example 2 bytes, 4 bytes, 8 bytes boundaries.</remarks>
    Public Shared Function getAlignedOffset(ByVal iBitOffset As Integer, ByVal iAlignment As Integer) As Integer
        ' Works in bytes but answers in bits: bit offset 20 needs 3 bytes, 3 Mod 4 = 3, so the
        ' result is (3 + 1) * 8 = 32. When the byte count is already a multiple of iAlignment, the
        ' bit offset is returned exactly as passed in.
        Dim iResult As Integer
        Dim tempByteaAlignment, tempNumberOfBytes As Integer

        iResult = iBitOffset
        tempNumberOfBytes = calcNumberOfBytesFromBitCount(iBitOffset)
        tempByteaAlignment = tempNumberOfBytes Mod iAlignment

        If tempByteaAlignment > 0 Then
            iResult = (tempNumberOfBytes + (iAlignment - tempByteaAlignment)) * 8
        End If

        Return iResult
    End Function

    ''' <summary>
    ''' Rounds a bit offset up to the next byte boundary: 13 has remainder 5 and becomes 13 + 3 =
    ''' 16, and 16 stays 16.
    ''' </summary>
    Public Shared Function getByteAlignedAddress(ByVal iBitOffset As Integer) As Integer
        Dim tempAlignedAddress, iResult As Integer

        iResult = 0
        tempAlignedAddress = iBitOffset Mod 8
        If tempAlignedAddress > 0 Then
            iResult = iBitOffset + (8 - tempAlignedAddress)
        Else
            iResult = iBitOffset
        End If

        getByteAlignedAddress = iResult
    End Function

    'Stringfuntion which replaces the equivalent VB6 function. Str = stringvalue
    Public Shared Function convertStringToBytes(ByVal Str As String) As Byte()

        ' Each character becomes one byte through Asc, which uses the system's ANSI code page; an
        ' empty string gives a zero-length array because the upper bound Len - 1 is -1.
        Dim sAscii As String
        Dim bBinary(Len(Str) - 1) As Byte
        Dim i As Integer
        For i = 0 To Len(Str) - 1
            sAscii = Mid(Str, (i + 1), 1)
            bBinary(i) = Asc(sAscii)
        Next
        Return bBinary

    End Function

    Public Shared Function getLenValueInBytes(ByVal Value As Double) As Long

        Dim iLen As Long
        ' Zero is answered directly because the loop below always runs at least once and would
        ' report 1.
        If Value = 0 Then
            getLenValueInBytes = 0
            Exit Function
        End If
        ' Counts the base-256 digits the value needs by dividing by growing powers of 256: 300 /
        ' 256 is about 1.17, so the loop continues, and 300 / 65536 falls below 1, giving 2; 255
        ' gives 1.
        Do
            iLen = iLen + 1
        Loop Until Int(Value / 256 ^ iLen) < 1
        Return iLen

    End Function

    'to read only 2 bytes  let's bet 2 of it CountBytes = 2
    Public Shared Function getValueOfBytes(ByVal ptr() As Byte, ByVal Index As Integer, ByVal CountBytes As Long) As Long
        Dim iVal As Long
        Dim j As Long

        j = CountBytes
        ' Reads CountBytes bytes from Index as a big-endian number, the first byte carrying the
        ' highest power of 256: {1, 2} from index 0 with CountBytes 2 gives 1 * 256 + 2 = 258.
        For iIndex = Index To (CountBytes + Index - 1)
            j = j - 1
            iVal = iVal + (ptr(iIndex) * 256 ^ j)
        Next
        Return iVal

    End Function

    'Function to get the Byte value of Bits from VectorTable in simulation
    'Index start always with 1
    Public Shared Function getBitValueOfByte(ByVal b As Byte, ByVal Index As Integer, ByVal CountBits As Long) As Byte

        Dim iVal As Long
        Dim i As Byte
        Dim res As Byte
        iVal = convertByte2BitsLong(b)
        i = Len(iVal)
        iVal = iVal / 10 ^ (i - Index + 1) - Int(iVal / 10 ^ (i - Index + 1))
        iVal = Int(iVal * 10 ^ CountBits)
        res = convertBitsLong2Byte(iVal)

        Return res

    End Function

    Public Shared Function convertByte2BitsArray(ByVal b As Byte) As Boolean()

        ' bits(0) receives the most significant bit: 5 (binary 00000101) sets bits(5) and bits(7).
        Dim bits(7) As Boolean
        Dim i As Int16
        Dim j As Long

        j = 7
        Do
            ' Subtracting each set power of two keeps b below 2^j on the next pass, so Int(b /
            ' 2^j) is 0 or 1 and tests exactly bit j.
            If Int(b / 2 ^ j) <> 0 Then
                b = b - 2 ^ j
                bits(i) = True
            End If
            i = i + 1
            j = j - 1
        Loop Until j < 0
        Return bits

    End Function
    Public Shared Function checkByteLimits(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As Integer) As Boolean
        ' True when iLength bytes starting at iStart fit: a 10-byte array with start 8 passes for
        ' length 2 and fails for length 3.
        Return (bValue.Length >= iStart + iLength)
    End Function
    Public Shared Function getMaxByteValueFromByte(ByVal b As Byte) As Byte
        Dim intLenght As Integer
        ' The result is 2 raised to the number of binary digits of b: 5 is "101", three digits,
        ' giving 8, and 0 is "0", one digit, giving 2.
        intLenght = Convert.ToString(b, 2).Length
        Return CType(Math.Pow(2, intLenght), Byte)
    End Function

    'Performance optimized byte Comparison Function
    Public Function compareArraysEqualFast(ByVal b1 As Byte(), ByVal b2 As Byte()) As Boolean
        ' AndAlso skips the native call when the lengths differ, so memcmp never reads past the
        ' shorter array; a Nothing argument throws as soon as Length is read.
        Return ((b1.Length = b2.Length) AndAlso (memcmp(b1, b2, b1.Length) = 0))
    End Function
#Region "byte[] comparison"

    ''' <summary>
    ''' Determines whether the specified arrays are equal.
    ''' </summary>
    ''' <param name="btarFirst">The first array to compare.</param>
    ''' <param name="btarSecond">The second array to compare.</param>
    ''' <returns>
    ''' <c>true</c> if the specified arrays are equal; otherwise, <c>false</c>.
    ''' </returns>
    Public Shared Function compareArraysEqual(ByVal btarFirst As Byte(), ByVal btarSecond As Byte()) As Boolean
        ' Plain comparison without zero padding, so arrays of different lengths are unequal.
        Return compareArraysEqual(btarFirst, btarSecond, False)
    End Function

    ''' <summary>
    ''' Determines whether the specified arrays are equal.
    ''' </summary>
    ''' <param name="btarFirst">The first array to compare.</param>
    ''' <param name="btarSecond">The second array to compare.</param>
    ''' <returns>
    ''' <c>true</c> if the specified arrays are equal; otherwise, <c>false</c>.
    ''' </returns>
    Public Shared Function compareArraysEqual(ByVal btarFirst As Byte(), ByVal btarSecond As Byte(), ByVal bFillLeadingZeros As Boolean) As Boolean
        ' The same reference, including both arguments being Nothing, counts as equal before any
        ' element is inspected.
        If btarFirst Is btarSecond Then
            Return True
        End If
        If btarFirst Is Nothing OrElse btarSecond Is Nothing Then
            Return False
        End If
        ' Padding extends the shorter array with zero bytes at its end, the high indices: {1,2}
        ' and {1,2,0} compare equal, while {1,2} and {0,1,2} do not. ReDim Preserve builds a new
        ' array for the local parameter, so the caller's arrays keep their size.
        If bFillLeadingZeros Then
            If btarFirst.Length > btarSecond.Length Then
                ReDim Preserve btarSecond(btarFirst.Length - 1)
            ElseIf btarSecond.Length > btarFirst.Length Then
                ReDim Preserve btarFirst(btarSecond.Length - 1)
            End If
        End If
        If btarFirst.Length <> btarSecond.Length Then
            Return False
        End If

        ' Compares element by element and stops at the first differing byte.
        For intIndex As Integer = 0 To btarFirst.Length - 1
            If btarFirst(intIndex) <> btarSecond(intIndex) Then
                Return False
            End If
        Next
        Return True
    End Function
#End Region

    Public Shared Function convertInteger2ByteArray(ByVal intValue As Integer, ByVal intLength As Integer) As Byte()
        ' GetBytes yields the four bytes in machine order, least significant first on
        ' little-endian hardware; ReDim Preserve then cuts to intLength or pads with zeros beyond
        ' four. On such hardware 0x1234 with length 2 gives {0x34, 0x12}, and length 0 gives an
        ' empty array.
        Dim btResult As Byte() = BitConverter.GetBytes(intValue)
        ReDim Preserve btResult(intLength - 1)
        Return btResult
    End Function
    Public Shared Function convertByteArray2HexString(ByVal bValue As Byte()) As String
        Dim tmpHexString As String = ""

        ' Any exception, such as a Nothing array, discards partial output and returns an empty
        ' string; otherwise each byte becomes two uppercase hex digits with no separator, so
        ' {0x0A, 0xFF} gives "0AFF".
        Try
            For i As Integer = 0 To bValue.Length - 1
                tmpHexString = tmpHexString & Format(bValue(i), "X2")
            Next
        Catch ex As Exception
            tmpHexString = ""
        End Try

        Return tmpHexString
    End Function

    Public Shared Function convertByteArray2UInt16(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As Integer, Optional ByVal bInvertEndian As Boolean = False) As UInt16
        ' A fixed two-byte buffer is filled and handed to BitConverter, so bytes not copied stay
        ' zero; requesting more than two bytes indexes past the buffer and throws.
        Dim btValue(1) As Byte

        For i As Integer = 0 To iLength - 1
            ' Inverting writes the first source byte to the highest buffer index: {0x12, 0x34}
            ' becomes {0x34, 0x12}, which reads as 0x1234 on little-endian hardware, against
            ' 0x3412 without inversion. A single byte with inversion lands in the high half.
            If (bInvertEndian) Then
                btValue(btValue.Length - 1 - i) = bValue(iStart + i)
            Else
                btValue(i) = bValue(iStart + i)
            End If
        Next

        Return BitConverter.ToUInt16(btValue, 0)
    End Function
    Public Shared Function convertByteArray2Int64(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As Integer, Optional ByVal bInvertEndian As Boolean = False) As Int64
        ' Same fill-and-convert scheme as convertByteArray2UInt16 with an eight-byte buffer; fewer
        ' than eight bytes leave the other positions zero, which with inversion puts the copied
        ' bytes at the top and shifts the value left.
        Dim btValue(7) As Byte

        For i As Integer = 0 To iLength - 1
            If (bInvertEndian) Then
                btValue(btValue.Length - 1 - i) = bValue(iStart + i)
            Else
                btValue(i) = bValue(iStart + i)
            End If
        Next

        Return BitConverter.ToInt64(btValue, 0)
    End Function
    Public Shared Function convertByteArray2Int32(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As Integer, Optional ByVal bInvertEndian As Boolean = False) As Int32
        ' Four-byte variant of the same scheme; on little-endian hardware the sign comes from the
        ' top bit of the buffer's last byte after filling.
        Dim btValue(3) As Byte

        For i As Integer = 0 To iLength - 1
            If (bInvertEndian) Then
                btValue(btValue.Length - 1 - i) = bValue(iStart + i)
            Else
                btValue(i) = bValue(iStart + i)
            End If
        Next

        Return BitConverter.ToInt32(btValue, 0)
    End Function
    Public Shared Function convertByteArray2UInt64(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As Integer, Optional ByVal bInvertEndian As Boolean = False) As UInt64
        ' Eight-byte unsigned variant with the same copying rules; only the BitConverter call
        ' differs from convertByteArray2Int64.
        Dim btValue(7) As Byte

        For i As Integer = 0 To iLength - 1
            If (bInvertEndian) Then
                btValue(btValue.Length - 1 - i) = bValue(iStart + i)
            Else
                btValue(i) = bValue(iStart + i)
            End If
        Next

        Return BitConverter.ToUInt64(btValue, 0)
    End Function
    Public Shared Function convertByteArray2UInt32(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As Integer, Optional ByVal bInvertEndian As Boolean = False) As UInt32
        ' Four-byte unsigned variant with the same copying rules as convertByteArray2Int32.
        Dim btValue(3) As Byte

        For i As Integer = 0 To iLength - 1
            If (bInvertEndian) Then
                btValue(btValue.Length - 1 - i) = bValue(iStart + i)
            Else
                btValue(i) = bValue(iStart + i)
            End If
        Next

        Return BitConverter.ToUInt32(btValue, 0)
    End Function
    ''' <summary>
    ''' Byte widths accepted by reverseEndian and the enum overloads of convertByteArray2Int; each
    ''' value equals its byte count, so CInt passes it straight on as a length.
    ''' </summary>
    Public Enum enByteLength
        One_Byte = 1
        Two_Bytes = 2
        Four_Bytes = 4
    End Enum
    Public Shared Function reverseEndian(ByVal intValue As Integer, ByVal oLength As enByteLength, ByVal bSigned As Boolean) As Integer
        ' Writes the value out in machine order, then reads the same bytes back inverted through
        ' the Integer-length private overload. On little-endian hardware 0x1234 with Two_Bytes
        ' gives {0x34, 0x12}, read as {0x12, 0x34}, so 0x3412; 0x0080 becomes 0x8000, which is
        ' -32768 when bSigned is set and 32768 otherwise.
        Return convertByteArray2Int(convertInteger2ByteArray(intValue, oLength), 0, CInt(oLength), True, bSigned)
    End Function
    Public Shared Function convertByteArray2Int(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As enByteLength, ByVal bInvertEndian As Boolean) As Integer
        ' Public enum overload that always decodes as signed.
        Return convertByteArray2Int(bValue, iStart, CInt(iLength), bInvertEndian, True)
    End Function
    Private Shared Function convertByteArray2Int(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As enByteLength, ByVal bInvertEndian As Boolean, ByVal bSigned As Boolean) As Integer
        ' Enum overload that forwards the signedness flag to the Integer-length implementation.
        Return convertByteArray2Int(bValue, iStart, CInt(iLength), bInvertEndian, bSigned)
    End Function

    Public Shared Function convertByteArray2UInt(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As Integer, ByVal bInvertEndian As Boolean) As UInteger
        Dim btValue(3) As Byte
        Dim intValue As UInteger = 0

        ' Requests beyond four bytes are clamped, so only the first four bytes from iStart are
        ' read.
        If (iLength > 4) Then
            iLength = 4
        End If
        ' One byte gets a one-element buffer and up to two bytes a two-element buffer, so an
        ' inverted copy ends on index 0; longer lengths keep four elements. A length of zero or
        ' less copies nothing and yields 0.
        If (iLength = 1) Then
            ReDim btValue(0)
        ElseIf (iLength <= 2) Then
            ReDim btValue(1)
        End If

        ' The copy loop sits outside the Try, so a range past the end of bValue throws to the
        ' caller instead of yielding 0.
        For i As Integer = 0 To iLength - 1
            If (bInvertEndian) Then
                btValue(btValue.Length - 1 - i) = bValue(iStart + i)
            Else
                btValue(i) = bValue(iStart + i)
            End If
        Next

        ' Any conversion exception leaves the result at 0.
        Try
            If (iLength = 1) Then
                ' Grows a single-byte buffer to two with a zero high byte so ToUInt16 can read it;
                ' {0xFF} yields 255.
                ReDim Preserve btValue(1)
            End If

            ' Three-byte requests use the four-byte buffer; with inversion the three bytes fill
            ' indices 3 down to 1 and index 0 stays zero.
            If (iLength <= 2) Then
                intValue = BitConverter.ToUInt16(btValue, 0)
            Else
                intValue = BitConverter.ToUInt32(btValue, 0)
            End If
        Catch ex As Exception
        End Try

        Return intValue
    End Function

    'be carefully to use this function - if Endianess is different a switch is needless. A simply copy to a destination array could be reached.
    Public Shared Function convertByteArray2Int(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As Integer, ByVal bInvertEndian As Boolean) As Integer
        Return convertByteArray2Int(bValue, iStart, iLength, bInvertEndian, True)
    End Function

    ''' <summary>
    ''' Signed counterpart of convertByteArray2UInt with the same clamping, buffer sizing and copy
    ''' rules; bSigned picks a signed or an unsigned reading of the buffer.
    ''' </summary>
    Private Shared Function convertByteArray2Int(ByVal bValue As Byte(), ByVal iStart As Integer, ByVal iLength As Integer, ByVal bInvertEndian As Boolean, ByVal bSigned As Boolean) As Integer
        Dim btValue(3) As Byte
        Dim intValue As Integer = 0

        If (iLength > 4) Then
            iLength = 4
        End If
        If (iLength = 1) Then
            ReDim btValue(0)
        ElseIf (iLength <= 2) Then
            ReDim btValue(1)
        End If

        For i As Integer = 0 To iLength - 1
            If (bInvertEndian) Then
                btValue(btValue.Length - 1 - i) = bValue(iStart + i)
            Else
                btValue(i) = bValue(iStart + i)
            End If
        Next

        Try

            If (iLength = 1) Then
                ' A single byte gets a zero high byte before the 16-bit read, so it is never
                ' sign-extended: {0xFF} gives 255 even when bSigned is set.
                ReDim Preserve btValue(1)
            End If

            If (iLength <= 2) Then
                If (bSigned) Then
                    intValue = BitConverter.ToInt16(btValue, 0)
                Else
                    intValue = BitConverter.ToUInt16(btValue, 0)
                End If
            Else
                If (bSigned) Then
                    intValue = BitConverter.ToInt32(btValue, 0)
                Else
                    ' An unsigned four-byte value above Integer.MaxValue cannot be assigned to the
                    ' Integer result; the exception is caught and 0 is returned.
                    intValue = BitConverter.ToUInt32(btValue, 0)
                End If
            End If
        Catch ex As Exception
        End Try

        Return intValue
    End Function

    Public Shared Function maskAndShiftBinary(ByVal btByte As Byte, ByVal intIndex As Integer, ByVal intCount As Integer) As Integer
        ' Builds a mask of intCount one bits starting at bit intIndex, keeps only those bits and
        ' shifts them down to bit 0. Index 2 with count 3 gives mask 00011100 (0x1C); 0xB4 And
        ' 0x1C = 0x14, shifted right by 2 gives 5.
        Return (btByte And convertBinaryToInteger(createBinaryString(intIndex, intCount))) >> intIndex
    End Function
    Public Shared Function createBinaryString(ByVal intIndex As Integer, ByVal intCount As Integer) As String
        ' Builds the mask text from the right: intIndex zero digits, then one digits up to
        ' intIndex + intCount characters, then zeros up to eight; index 2 with count 3 gives
        ' "00011100". PadLeft never shortens, so an index plus count above 8 gives a longer
        ' string.
        Return "".PadLeft(intIndex, Chr(&H30)).PadLeft(intIndex + intCount, Chr(&H31)).PadLeft(8, Chr(&H30))
    End Function
    Public Shared Function convertBinaryToInteger(ByVal strPlainBinaryString As String) As Integer
        ' Parses base-2 text; any character other than a binary digit throws FormatException.
        Return Convert.ToInt32(strPlainBinaryString, 2)
    End Function
    Public Shared Function isHexStringValid(ByVal strHexString As String) As Boolean
        Dim boolState As Boolean

        boolState = True

        ' Validity means only that convertHexStringToInteger does not throw; any exception,
        ' whatever its cause, yields False.
        Try
            convertHexStringToInteger(strHexString)
        Catch ex As Exception
            boolState = False
        End Try

        Return boolState

    End Function
    Public Shared Function convertHexStringToInteger(ByVal strHexString As String) As Integer
        ' Prepends the VB hex literal marker so the runtime string conversion reads the text as
        ' hexadecimal.
        Return CInt("&h" + strHexString)
    End Function
    Public Shared Function convertIntegerToHexString(ByVal intValue As Integer) As String
        ' Hex returns uppercase digits without leading zeros; negative values appear in two's
        ' complement, -1 giving "FFFFFFFF".
        Return Hex(intValue)
    End Function

    Public Shared Function maskHexString(ByVal strHexString As String, ByVal strHexMaskString As String) As String
        ' Both strings are parsed as hex, combined bitwise and formatted back without leading
        ' zeros: "1234" masked with "FF0" gives 0x0230, returned as "230".
        Return Hex(convertHexStringToInteger(strHexString) And convertHexStringToInteger(strHexMaskString))
    End Function
    Public Shared Function convertByte2BitsLong(ByVal b As Byte) As Long

        Dim iBits As Long
        Dim j As Long

        j = 7
        Do
            If Int(b / 2 ^ j) <> 0 Then
                b = b - 2 ^ j
                iBits = iBits + 1
            End If
            iBits = iBits * 10
            j = j - 1
        Loop Until j < 0
        Return iBits

    End Function
    Public Shared Function convertByte2BitsString(ByVal b As Byte) As String
        ' Pads to a fixed eight digits so leading zeros survive: 5 gives "00000101".
        Return Convert.ToString(b, 2).PadLeft(8, Chr(&H30))
    End Function
    Public Shared Function convertByte2BitsString(ByVal b As UInteger) As String
        ' 32-bit overload of the same formatting, padded to 32 digits.
        Return Convert.ToString(b, 2).PadLeft(32, Chr(&H30))
    End Function

    Public Shared Function convertBitsLong2Byte(ByVal B As Long) As Byte
        'Function to get a Byte Value from a String of Values like 10101101
        'from a serial File f 1
        Dim i As Byte
        Dim j As Int16

        i = Len(B)
        B = B / 10 ^ i
        For j = i - 1 To 0 Step -1
            B = B * 10
            If Int(B) = 1 Then
                convertBitsLong2Byte = convertBitsLong2Byte + 2 ^ j
                B = B - 1
            End If
        Next
        Return convertBitsLong2Byte

    End Function

    Public Function convertBitArray2ByteArray(btarSource As System.Collections.BitArray) As Byte()
        Try
            Dim btarTarget As Byte()
            ' Allocates whole bytes for the bit count, rounding up: 16 bits give 2 bytes and 10
            ' bits also give 2; an empty BitArray yields an empty array.
            If (btarSource.Count Mod 8 = 0) Then
                btarTarget = New Byte((btarSource.Count >> 3) - 1) {}
            Else
                btarTarget = New Byte(btarSource.Count >> 3) {}
            End If
            Dim intByteIndex As Integer = 0
            Dim intBitIndex As Integer = 0
            For Each boolCurrentBit As Boolean In btarSource
                ' Bit k of the BitArray lands in byte k \ 8 at position k Mod 8, least significant
                ' first; each position is touched once, so adding its value acts like a bitwise
                ' Or. With 10 bits, bits 8 and 9 become bits 0 and 1 of the second byte.
                btarTarget(intByteIndex) += CByte(IIf(boolCurrentBit, (1 << intBitIndex), 0))
                If (intBitIndex = 7) Then
                    intBitIndex = 0
                    intByteIndex += 1
                Else
                    intBitIndex += 1
                End If
            Next
            Return btarTarget
        Catch ex As Exception
            ' Any failure is rethrown as an ArgumentException carrying only the original message,
            ' without the inner exception.
            Throw New ArgumentException(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Converts a String Value to its Byte-Array Representation
    ''' </summary>
    ''' <param name="Str">String to convert</param>
    ''' <returns>Byte-Array Representation as Byte-Array</returns>
    ''' <remarks>You can ignore the ASCII Representation, just ASCII cares about Character Encoding. The Byte Representation is still the same.</remarks>
    Public Shared Function convertStringToByteArray(ByVal str As String) As Byte()
        Dim encoding As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        ' ASCIIEncoding replaces every character outside 0 to 127 with "?", so only pure ASCII
        ' text converts one to one.
        Return encoding.GetBytes(str)
    End Function
    ''' <summary>
    ''' Converts a Byte-Array Representation to its String value
    ''' </summary>
    ''' <param name="dBytes">Byte-Array to convert</param>
    ''' <returns>String Value of input Byte-Array</returns>
    ''' <remarks>You can ignore the ASCII Representation, just ASCII cares about Character Encoding. The Byte Representation is still the same.</remarks>
    Public Shared Function convertByteArrayToString(ByVal dBytes As Byte()) As String
        Dim encoding As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        ' Bytes above 0x7F decode to "?", so arbitrary binary data does not survive a round trip
        ' through this method.
        Return encoding.GetString(dBytes)
    End Function
    Public Shared Function toBase(ByVal baseSize As Integer, ByVal value As Long) As Integer()
        ' Digits come out most significant first: the least significant digit is pushed first, and
        ' Stack.ToArray lists items in pop order. toBase(16, 300) pushes 12, 2, then 1 and returns
        ' {1, 2, 12}; a value of 0 returns an empty array.
        Dim result As New Stack(Of Integer)
        Dim number As Long = value
        Do While number <> 0
            result.Push(number Mod baseSize)
            ' Subtracting the remainder first makes the division exact, so the Double quotient
            ' converts back to Long without rounding.
            number = (number - result.Peek) / baseSize
        Loop

        Return result.ToArray
    End Function
    Public Shared Function fromBase(ByVal baseSize As Integer, ByVal value As Integer()) As Long
        Dim result As Long = 0
        Dim i As Integer = value.Length - 1
        Dim j As Integer = 0
        Do While i > -1
            ' i counts the exponent down from the highest while j walks the digits forward,
            ' matching the most-significant-first order of toBase: {1, 2, 12} in base 16 gives 1 *
            ' 256 + 2 * 16 + 12 = 300.
            result += value(j) * If(i > 0, CInt(baseSize ^ i), 1)
            i -= 1
            j += 1
        Loop

        Return result
    End Function

    ''' <summary>
    ''' Erzeugt eine Byte-Hex-Dump Darstellung aus einem Byte-Array
    ''' </summary>
    ''' <param name="aData">Byte-Array</param>
    ''' <returns>String to fill with Hex-String</returns>
    ''' <remarks></remarks>
    Public Shared Function getByteHexDump(ByVal aData() As Byte) As String
        Dim tmpHexString As String = ""

        For i As Integer = 0 To aData.Length - 1
            ' Every byte, including the last, is followed by a space: {0x01, 0xAB} gives "01 AB ".
            tmpHexString = tmpHexString & Format(aData(i), "X2") & " "
        Next

        Return tmpHexString
    End Function
    Public Shared Function formatByteSizeDeltas(ByVal size As Long, Optional ByVal formatProvider As System.IFormatProvider = Nothing) As String
        Dim units() As String = New String() {"B", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"}
        ' Zero is handled first because the logarithm below has no finite value for it.
        If size = 0 Then
            If (formatProvider IsNot Nothing) Then
                Return String.Format(formatProvider, "{0}{1:0.#} {2}", Nothing, 0, units(0))
            Else
                Return String.Format("{0}{1:0.#} {2}", Nothing, 0, units(0))
            End If
        End If

        Dim absSize As Double = System.Math.Abs(CDbl(size))
        ' Uses powers of 1000, and CInt rounds the logarithm to the nearest integer instead of
        ' truncating: 1500 has a logarithm near 1.06 and shows as "1.5 KB", while 600 has one near
        ' 0.93, rounds to 1 and shows as "0.6 KB".
        Dim digitGroups As Integer = CInt(Math.Log(absSize, 1000))
        ' Caps the unit at the last entry so very large exponents still index inside the array.
        Dim unitIndex As Integer = If((digitGroups >= units.Length), (units.Length - 1), digitGroups)
        Dim normSize As Double = absSize / (1000 ^ unitIndex)

        If (formatProvider IsNot Nothing) Then
            ' Works on the absolute value and puts a minus sign in front for negative input, with
            ' at most one decimal place; the decimal separator follows formatProvider, or the
            ' current culture when none is given.
            Return String.Format(formatProvider, "{0}{1:0.#} {2}", If((size < 0), "-", Nothing), normSize, units(unitIndex))
        Else
            Return String.Format("{0}{1:0.#} {2}", If((size < 0), "-", Nothing), normSize, units(unitIndex))
        End If
    End Function
    ''' <summary>
    ''' Teilt einen gegebenen Bytewert in Teilwerte nach Kilobyte, Megabyte, ... auf
    ''' </summary>
    ''' <param name="size">Bytewert</param>
    ''' <param name="formatProvider"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FormatByteSize(ByVal size As Long, Optional ByVal formatProvider As System.IFormatProvider = Nothing) As String
        Dim units() As String = New String() {"B", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"}
        Dim unit As Integer = 0
        ' Divides by 1024 per unit step and rounds each step with CLng, which rounds halves to
        ' even: 1536 gives 1.5, shown as "2 KB", and 2560 gives 2.5, also shown as "2 KB".
        ' Negative sizes skip the loop and print in bytes, and a Long never climbs past the
        ' exabyte unit.
        While ((size >= 1024) AndAlso (unit < units.Length))
            unit += 1
            size = CLng(size / 1024)
        End While

        If (formatProvider IsNot Nothing) Then
            Return String.Format(formatProvider, "{0} {1}", size, units(unit))
        Else
            Return String.Format("{0} {1}", size, units(unit))
        End If
    End Function

    Public Shared Function roundCut(ByVal decValue As Decimal, ByVal intCount As Integer) As Decimal
        Dim decTemp1, decTemp2 As Decimal
        Try
            ' Keeps the integer part through Floor and truncates the fraction to intCount digits:
            ' 3.14159 with 2 gives 3 + 0.14 = 3.14. Because Floor rounds down, negatives move away
            ' from zero: -2.345 gives -3 + 0.65 = -2.35. Any exception returns the value
            ' unchanged.
            decTemp1 = Math.Floor(decValue)
            decTemp2 = Decimal.Subtract(decValue, decTemp1)

            Return Decimal.Add(decTemp1, Math.Floor(decTemp2 * 10 ^ intCount) / 10 ^ intCount)
        Catch ex As Exception
            Return decValue
        End Try
    End Function
    ''' <summary>
    ''' Function to create a BitArray of a given length from an given Offset
    ''' </summary>
    ''' <param name="oBitArray"></param>
    ''' <param name="intOffset"></param>
    ''' <param name="iBitCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getDataPartOfBitArray(ByVal oBitArray As BitArray, ByVal intOffset As Integer, ByVal iBitCount As Integer) As BitArray
        Dim intSourceArrayLenght, intCntr As Integer
        Dim oTargetBitArray As BitArray

        intSourceArrayLenght = oBitArray.Length - intOffset
        oTargetBitArray = New BitArray(iBitCount)

        intCntr = 0
        ' Copies bits intOffset through intOffset + iBitCount - 1 into the new array starting at
        ' index 0; a range past the source end throws from Get.
        For intCntr = 0 To iBitCount - 1
            oTargetBitArray.Set(intCntr, oBitArray.Get(intCntr + intOffset))
        Next

        getDataPartOfBitArray = oTargetBitArray
    End Function
    ''' <summary>
    ''' Function to insert a Smaller BitArray to a (Bigger) BitArray Container
    ''' </summary>
    ''' <param name="oContainerBitArray"></param>
    ''' <param name="oBitArray"></param>
    ''' <param name="iOffset"></param>
    ''' <remarks>Significant for CRC Calculation</remarks>
    Public Shared Sub insertBitArrayIntoContainer(ByRef oContainerBitArray As BitArray, ByVal oBitArray As BitArray, ByVal iOffset As Integer)
        Dim iIdx As Integer = 0

        iIdx = iOffset
        ' Overwrites container bits from iOffset onward in source order and leaves every other bit
        ' alone; the container must be at least iOffset + oBitArray.Length long, otherwise Set
        ' throws.
        For Each tmpBit As Boolean In oBitArray
            oContainerBitArray.Set(iIdx, tmpBit)
            iIdx += 1
        Next
    End Sub
    ''' <summary>
    ''' Function to insert a Smaller Byte Array to a (Bigger) Byte Array Container
    ''' </summary>
    ''' <param name="oContainerByteArray"></param>
    ''' <param name="oByteArray"></param>
    ''' <param name="iOffset"></param>
    ''' <remarks>Significant for ByteArray Concatenation</remarks>
    Public Shared Sub insertByteArrayIntoContainer(ByRef oContainerByteArray As Byte(), ByVal oByteArray As Byte(), ByVal iOffset As Integer)
        Dim iIdx As Integer = 0

        iIdx = iOffset
        ' Same overwrite for bytes; if the container is too short, the bytes before the failing
        ' index are already written when IndexOutOfRangeException is thrown.
        For Each btByte As Byte In oByteArray
            oContainerByteArray(iIdx) = btByte
            iIdx += 1
        Next
    End Sub
    ''' <summary>
    ''' Function to create a "Big" BitArray from an Array of BitArrays
    ''' </summary>
    ''' <param name="aBitArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function convertArrayOfBitarraysToBitarray(ByVal aBitArray As BitArray()) As BitArray
        Dim bitArraySize As Integer = 0
        Dim tmpOffset As Integer = 0

        ' Two passes: the first sums the lengths to size the result exactly, the second appends
        ' each part at the running offset. Parts of 3 and 5 bits give 8 bits with the second part
        ' starting at index 3; an empty input gives a zero-length BitArray.
        For Each tmpCurrentBitArray As BitArray In aBitArray
            bitArraySize = bitArraySize + tmpCurrentBitArray.Length
        Next

        Dim oTargetBitArray As BitArray = New BitArray(bitArraySize)

        For Each oSourceBitArray As BitArray In aBitArray
            insertBitArrayIntoContainer(oTargetBitArray, oSourceBitArray, tmpOffset)
            tmpOffset = tmpOffset + oSourceBitArray.Length
        Next

        Return oTargetBitArray
    End Function

    Public Shared Function convertListOfBitarraysToBitarray(ByVal lstBitarrays As List(Of BitArray)) As BitArray
        Dim bitArraySize As Integer = 0
        Dim tmpOffset As Integer = 0

        ' Same two-pass concatenation for a List of BitArrays.
        For Each tmpCurrentBitArray As BitArray In lstBitarrays
            bitArraySize = bitArraySize + tmpCurrentBitArray.Length
        Next

        Dim oTargetBitArray As BitArray = New BitArray(bitArraySize)

        For Each oSourceBitArray As BitArray In lstBitarrays
            insertBitArrayIntoContainer(oTargetBitArray, oSourceBitArray, tmpOffset)
            tmpOffset = tmpOffset + oSourceBitArray.Length
        Next

        Return oTargetBitArray
    End Function
    ''' <summary>
    ''' Function to create a "Big" ByteArray from a List of ByteArray
    ''' </summary>
    ''' <param name="lstByteArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function convertListOfByteArraysToByteArray(ByVal lstByteArray As List(Of Byte())) As Byte()
        Dim iByteArraySize As Integer = 0
        Dim tmpOffset As Integer = 0

        ' Same two-pass concatenation for byte arrays; a Nothing element throws during the sizing
        ' pass, before any copying.
        For Each tmpCurrentByteArray As Byte() In lstByteArray
            iByteArraySize = iByteArraySize + tmpCurrentByteArray.Length
        Next

        Dim oFullByteArray As Byte() = New Byte(iByteArraySize - 1) {}

        For Each oSourceByteArray As Byte() In lstByteArray
            insertByteArrayIntoContainer(oFullByteArray, oSourceByteArray, tmpOffset)
            tmpOffset = tmpOffset + oSourceByteArray.Length
        Next

        Return oFullByteArray
    End Function

    ''' <summary>
    ''' Function to convert a BitArray into a ByteArray
    ''' </summary>
    ''' <param name="oBitarray">Source BitArray</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function convertBitArrayToByteArray(ByVal oBitarray As BitArray) As Byte()
        Try
            Dim btarTarget As Byte()
            If (oBitarray.Count Mod 8 = 0) Then
                btarTarget = New Byte((oBitarray.Count >> 3) - 1) {}
            Else
                btarTarget = New Byte(oBitarray.Count >> 3) {}
            End If
            Dim intByteIndex As Integer = 0
            Dim intBitIndex As Integer = 0
            For Each boolCurrentBit As Boolean In oBitarray
                btarTarget(intByteIndex) += CByte(IIf(boolCurrentBit, (1 << intBitIndex), 0))
                If (intBitIndex = 7) Then
                    intBitIndex = 0
                    intByteIndex += 1
                Else
                    intBitIndex += 1
                End If
            Next
            Return btarTarget
        Catch ex As Exception
            Throw New ArgumentException(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Function to extract a ByteArray from a ByteArray
    ''' </summary>
    ''' <param name="bDataArray"></param>
    ''' <param name="iStartAddress"></param>
    ''' <param name="iEndAddress"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getByteBlockFromByteArray(ByRef bDataArray As Byte(), ByVal iStartAddress As Integer, ByVal iEndAddress As Integer) As Byte()
        Dim tmpLength As Integer
        Dim tmpByteArray As Byte()

        ' The end address is exclusive: start 0x10 and end 0x20 give the 16 bytes at 0x10 through
        ' 0x1F. Equal addresses, or an end before the start, throw.
        tmpLength = iEndAddress - iStartAddress
        If (tmpLength < 1) Then
            Throw New System.Exception("Error: Endaddress is lower then Startaddress")
        End If

        'Handling for EPROM Sizes less 1 MB (0xFFFFF)
        If (bDataArray.Length) < iEndAddress Then
            Throw New System.Exception("Error: Eprom image sizes is smaller then Address")
        End If

        ' After both checks the copy stays inside bDataArray; an end equal to its length is
        ' allowed because the end address is exclusive.
        ReDim tmpByteArray(tmpLength - 1)

        If (tmpLength < 1) Then
            getByteBlockFromByteArray = Nothing
        ElseIf (iEndAddress > bDataArray.Length) Then
            getByteBlockFromByteArray = Nothing
        Else
            For tmpCnt As Integer = 0 To tmpLength - 1
                tmpByteArray(tmpCnt) = bDataArray((iStartAddress + tmpCnt))
            Next
            getByteBlockFromByteArray = tmpByteArray
        End If

    End Function

    Public Shared Function replaceTabWithSpaces(ByVal sSource As String, Optional ByVal iTabLength As Integer = 4) As String
        ' Each tab becomes a fixed run of iTabLength spaces rather than padding to the next tab
        ' stop: "a", tab, "b" gives "a    b". A length of 0 removes tabs, and a negative length
        ' throws from the String constructor.
        Dim tmpString As String = New String(" "c, iTabLength)
        Return sSource.Replace(vbTab, tmpString)
    End Function
    Private Function getTimeDiff(ByVal dAnfang As DateTime, ByVal dEnde As DateTime) As String
        Dim Sekunden As Long
        Dim Minuten As Long
        Dim Stunden As Long

        ' DateDiff counts whole seconds, which are split into hours, minutes and seconds: 3725
        ' seconds gives 1 hour, 2 minutes and 5 seconds, formatted "01:02:05"; hours above 99
        ' simply print more digits.
        Sekunden = DateDiff("s", dAnfang, dEnde)
        Minuten = Sekunden \ 60
        Stunden = Minuten \ 60
        Minuten = Minuten - (Stunden * 60)
        Sekunden = Sekunden - (Minuten * 60) - (Stunden * 3600)
        Return Format(Stunden, "00") & ":" & Format(Minuten, "00") & ":" & Format(Sekunden, "00")

    End Function
    Public Shared Function getFirstThursday(ByVal iYear As Integer) As DateTime
        Dim first_day As New DateTime(iYear, 1, 1)
        ' DayOfWeek runs from Sunday = 0 to Saturday = 6, and (11 - day) Mod 7 is the distance to
        ' the next Thursday (4): a year starting on Monday adds 10 Mod 7 = 3 days, one starting on
        ' Friday adds 6, and one starting on Thursday adds 0.
        Return first_day.AddDays((11 - first_day.DayOfWeek) Mod 7)
    End Function
    ''' <summary>
    ''' Function for encrypting a string by using a mask
    ''' </summary>
    ''' <param name="sTargetString"></param>
    ''' <param name="sMaskValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function xorString(ByVal sTargetString As String, ByVal sMaskValue As String) As String

        Dim sFinalValue As String = ""
        Dim iPos As Integer = 0

        ' Each character is Xor-ed with the mask character at the same position, cycling through
        ' the mask, so applying the method twice with the same mask restores the input. An empty
        ' mask throws on the first character, and an empty target returns an empty string.
        For Each tmpChar As Char In sTargetString.ToCharArray
            sFinalValue += Chr(Asc(tmpChar) Xor Asc(sMaskValue.Substring(iPos, 1)))
            iPos = (iPos + 1) Mod sMaskValue.Length
        Next
        Return sFinalValue

    End Function
    Public Shared Function reverseString(ByVal sTargetString As String) As String
        Dim tmpCharArray() As Char = sTargetString.ToCharArray
        Array.Reverse(tmpCharArray)
        Return New String(tmpCharArray)
    End Function
    Public Shared Function convertStringToHex(ByVal sAsciiString As String) As String

        Dim tmpHex As String = ""

        'Convert each character into hex equivalent
        For Each tmpChar As Char In sAsciiString
            ' Each UTF-16 code is printed in lowercase hex with at least two digits: "AZ" gives
            ' "415a". Codes above 0xFF give more digits, so the output is not fixed-width and only
            ' codes up to 0xFF round-trip through convertHexToString.
            tmpHex += String.Format("{0:x2}", Convert.ToUInt32(AscW(tmpChar).ToString))
        Next

        Return tmpHex
    End Function
    Public Shared Function convertHexToString(ByVal sHexValue As String) As String

        Dim tmpAscii As String = ""

        ' Consumes two hex digits per character from the front, so "415a" gives "AZ"; an odd
        ' number of digits throws on the last single digit.
        While sHexValue.Length > 0
            tmpAscii += Convert.ToChar(Convert.ToUInt32(sHexValue.Substring(0, 2), 16)).ToString()
            sHexValue = sHexValue.Substring(2, sHexValue.Length - 2)
        End While

        Return tmpAscii
    End Function
    Public Shared Function getParsedVersion(ByVal strVersion As String, ByVal intCount As Integer) As Version
        Dim strVersionParts(), arrVersion() As String
        Dim intPartValue As Integer

        Try
            strVersionParts = strVersion.Split("."c)

            ' intCount is clamped to between 2 and 4 parts; missing parts and non-numeric parts
            ' become 0, so "1.2.x" with 3 gives 1.2.0 and "5" with 4 gives 5.0.0.0.
            If (intCount <= 1) Then
                intCount = 2
            ElseIf (intCount > 4) Then
                intCount = 4
            End If

            ReDim arrVersion(intCount - 1)

            For intCntr As Integer = 0 To intCount - 1
                If (strVersionParts.Length - 1 >= intCntr) Then
                    Try
                        ' Assigning to the Integer only tests that the part is numeric; a failed
                        ' conversion lands in the inner Catch.
                        intPartValue = strVersionParts(intCntr)
                        arrVersion(intCntr) = strVersionParts(intCntr)
                    Catch ex As Exception
                        arrVersion(intCntr) = 0
                    End Try
                Else
                    arrVersion(intCntr) = 0
                End If
            Next

            Return New Version(String.Join(".", arrVersion))
        Catch ex As Exception
            ' Any other failure, such as Nothing input or a negative part that Version rejects,
            ' gives 0.0.0.0.
            Return New Version(0, 0, 0, 0)
        End Try
    End Function
    Public Shared Function parseVersionPartsFromString(ByVal strVersion As String, ByRef intMajor As Integer, ByRef intMinor As Integer, ByRef intBuild As Integer) As Boolean
        Dim arrVersion() As String

        ' Needs at least major and minor; build defaults to 0 and any fourth part is ignored, so
        ' "2.7" yields 2, 7, 0 and True.
        arrVersion = strVersion.Split("."c)
        If (arrVersion.Length >= 2) Then
            Try
                ' Outputs are written as they parse, so "2.x" leaves intMajor set to 2 before
                ' returning False.
                intMajor = CInt(arrVersion(0))
                intMinor = CInt(arrVersion(1))
            Catch ex As Exception
                Return False
            End Try

            If (arrVersion.Length >= 3) Then
                Try
                    intBuild = CInt(arrVersion(2))
                Catch ex As Exception
                    Return False
                End Try
            Else
                intBuild = 0
            End If
        Else
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Returns True only when strVersion is strictly newer than strVersionToCompare, comparing
    ''' major, then minor, then build, and stores 1, 0 or -1 in intCompResult. "1.4.0" against
    ''' "1.3.9" is decided at the minor level with 1 and True; equal versions give 0 and return
    ''' bCheckSameVersionAllowed.
    ''' </summary>
    Public Shared Function compareVersions(ByVal strVersion As String, ByVal strVersionToCompare As String, ByRef intCompResult As Integer, Optional ByVal bCheckSameVersionAllowed As Boolean = False) As Boolean
        Dim bolState As Boolean = False
        Dim intActualMajor, intActualMinor, intActualBuild As Integer
        Dim intRevMajor, intRevMinor, intRevBuild As Integer

        intCompResult = 1
        ' And, not AndAlso, so both strings are always parsed; if either fails, intCompResult
        ' stays 1 and the method returns False.
        If (parseVersionPartsFromString(strVersion, intRevMajor, intRevMinor, intRevBuild) And
            parseVersionPartsFromString(strVersionToCompare, intActualMajor, intActualMinor, intActualBuild)) Then
            If (intRevMajor < intActualMajor) Then
                intCompResult = -1
                Return False
            ElseIf (intRevMajor > intActualMajor) Then
                intCompResult = 1
                Return True
            Else
                If (intRevMinor < intActualMinor) Then
                    intCompResult = -1
                    Return False
                ElseIf (intRevMinor > intActualMinor) Then
                    intCompResult = 1
                    Return True
                Else
                    If (intRevBuild < intActualBuild) Then
                        intCompResult = -1
                        Return False
                    ElseIf (intRevBuild > intActualBuild) Then
                        intCompResult = 1
                        Return True
                    Else
                        intCompResult = 0
                        Return bCheckSameVersionAllowed
                    End If
                End If
            End If
        End If

        Return bolState
    End Function

    Private Function cTypeNullableTypeSupport(oRefObject As Object, oDestType As Type) As Object
        If oDestType Is Nothing Then
            Throw New ArgumentException("Destination Type is null")
        End If

        ' An object already of the target type is returned as is, without conversion.
        If oRefObject.GetType() Is oDestType Then
            Return oRefObject
        End If

        If oDestType.IsGenericType And oDestType.GetGenericTypeDefinition().Equals(GetType(Nullable(Of))) Then
            If oRefObject Is Nothing Then
                Return Nothing
            End If
            ' A Nullable target is unwrapped to its underlying type, so "5" converted for
            ' Nullable(Of Integer) comes back as a boxed Integer 5.
            Dim nc As NullableConverter = New NullableConverter(oDestType)
            oDestType = nc.UnderlyingType
        End If

        Return Convert.ChangeType(oRefObject, oDestType)
    End Function
    Public Shared Function convertDateStringToYYYYMMDD(ByVal strDate As String) As String
        Dim strResult As String

        Dim outputDate As New DateTime
        strResult = ""
        ' Tries the current culture's date parsing first; only when that fails are dot-separated
        ' parts reordered by hand, the four-digit part telling year-first from year-last. Parts
        ' are concatenated as written, without zero padding, and any other shape yields an empty
        ' string.
        If (DateTime.TryParse(strDate, outputDate)) Then
            strResult = outputDate.ToString("yyyyMMdd")
        Else
            Dim strDateParts() As String = strDate.Split("."c)
            If (strDateParts.Length = 3) Then
                If (strDateParts(0).ToString.Length = 4) Then
                    strResult = strDateParts(0) & strDateParts(1) & strDateParts(2)
                ElseIf (strDateParts(2).ToString.Length = 4) Then
                    strResult = strDateParts(2) & strDateParts(1) & strDateParts(0)
                Else
                    strResult = ""
                End If
            End If
        End If

        Return strResult

    End Function
    Public Function isBetween(Of T As IComparable)(ByVal value As T, ByVal lowest As T, ByVal highest As T) As Boolean
        ' Both bounds are inclusive: isBetween(5, 1, 5) is True and isBetween(0, 1, 5) is False.
        Return Collections.Generic.Comparer(Of T).Default.Compare(lowest, value) <= 0 AndAlso Collections.Generic.Comparer(Of T).Default.Compare(highest, value) >= 0
    End Function
    Private Function convertDecimalDegreesToSexagesimal(ByVal decimalValueToConvert As Double) As String

        ' In decimal degrees:

        Dim degrees As Integer
        Dim minutes As Integer
        Dim seconds As Integer

        ' Truncates at every stage: 12.5 gives 12 degrees, 0.5 * 60 = 30 minutes and 0 seconds,
        ' formatted with degree, minute and second marks; a negative input makes each part
        ' negative or zero.
        degrees = CInt(Math.Truncate(decimalValueToConvert))

        ' In sexagesimal degrees:

        minutes = CInt(Math.Truncate((decimalValueToConvert - degrees) * 60))
        seconds = CInt(Math.Truncate((decimalValueToConvert - degrees - minutes / 60) * 3600))

        ' Create the formatted string:

        Return String.Format("{0}° {1}' {2}''", degrees, minutes, seconds)

    End Function
    Public Shared Function convertObjectToLocalCulture(ByVal oValue As Object, ByVal oType As System.Type) As String
        ' With de-DE already current, the value is returned without parsing; otherwise it is
        ' parsed as German text and formatted for the current culture.
        If (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name = "de-DE") Then
            Return oValue
        Else
            Return convertObjectToCulture(oValue, oType, "de-DE", System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name)
        End If
    End Function
    Public Shared Function convertObjectToGermanCulture(ByVal oValue As Object, ByVal oType As System.Type) As String
        ' Opposite direction: text in the current culture is parsed and formatted as German, and
        ' under de-DE the input is returned unchanged.
        If (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name = "de-DE") Then
            Return oValue
        Else
            Return convertObjectToCulture(oValue, oType, System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, "de-DE")
        End If
    End Function
    Public Shared Function convertObjectToCulture(ByVal oValue As Object, ByVal oType As System.Type, ByVal strNameInputCulture As String, ByVal strNameOutputCulture As String) As String
        Dim culture1, culture2, culture3 As System.Globalization.CultureInfo
        Dim objTempStr As Object

        ' The culture objects are built before the Nothing check and before the thread culture is
        ' touched, so an unknown culture name throws even for Nothing input and leaves the
        ' caller's culture in place.
        culture1 = New System.Globalization.CultureInfo(strNameInputCulture)

        culture2 = System.Globalization.CultureInfo.CreateSpecificCulture(strNameOutputCulture)

        ' culture3 holds the caller's culture so it can be restored at the end.
        culture3 = System.Globalization.CultureInfo.CurrentCulture

        Dim oStringVal As Object

        ' Returning here, before the thread culture is switched, leaves the caller's culture
        ' untouched.
        If oValue Is Nothing Then
            Return Nothing
        End If

        ' Parsing runs with the input culture current, so "1,5" as Double under de-DE parses to
        ' 1.5.
        System.Threading.Thread.CurrentThread.CurrentCulture = culture1

        objTempStr = Nothing

        If oType Is GetType(String) Then
            Try
                ' The value serves as the composite format string with the culture as its only
                ' argument, so text without brace placeholders passes through unchanged.
                objTempStr = String.Format(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try

        ElseIf oType Is GetType([Enum]) Then
            Try
                objTempStr = Integer.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try

        ElseIf oType Is GetType(Integer) Or oType Is GetType(Global.System.Nullable(Of Integer)) Then
            Try
                objTempStr = Integer.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try

        ElseIf oType Is GetType(UInteger) Or oType Is GetType(Global.System.Nullable(Of UInteger)) Then
            Try
                objTempStr = UInteger.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try

        ElseIf oType Is GetType(Byte) Or oType Is GetType(Global.System.Nullable(Of Byte)) Then
            Try
                objTempStr = Byte.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try
        ElseIf oType Is GetType(Char) Or oType Is GetType(Global.System.Nullable(Of Char)) Then
            Try
                ' Char and Boolean parsing ignore the culture.
                objTempStr = Char.Parse(oValue)
            Catch ex As Exception
                objTempStr = ""
            End Try
        ElseIf oType Is GetType(Date) Then
            Try
                ' An unparsable date falls back to the current date and time instead of an empty
                ' string.
                objTempStr = DateTime.Parse(oValue, culture1, System.Globalization.DateTimeStyles.NoCurrentDateDefault)
            Catch ex As Exception
                objTempStr = Now
            End Try

        ElseIf oType Is GetType(Decimal) Or oType Is GetType(Global.System.Nullable(Of Decimal)) Then
            Try
                objTempStr = Decimal.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try
        ElseIf oType Is GetType(Double) Or oType Is GetType(Global.System.Nullable(Of Double)) Then
            Try
                objTempStr = Double.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try
        ElseIf oType Is GetType(Boolean) Or oType Is GetType(Global.System.Nullable(Of Boolean)) Then
            Try
                objTempStr = Boolean.Parse(oValue)
            Catch ex As Exception
                objTempStr = ""
            End Try
        ElseIf oType Is GetType(Short) Or oType Is GetType(Global.System.Nullable(Of Short)) Then
            Try
                objTempStr = Short.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try
        ElseIf oType Is GetType(UShort) Or oType Is GetType(Global.System.Nullable(Of UShort)) Then
            Try
                objTempStr = UShort.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try
        ElseIf oType Is GetType(ULong) Or oType Is GetType(Global.System.Nullable(Of ULong)) Then
            Try
                objTempStr = ULong.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try
        ElseIf oType Is GetType(Long) Or oType Is GetType(Global.System.Nullable(Of Long)) Then
            Try
                objTempStr = Long.Parse(oValue, culture1)
            Catch ex As Exception
                objTempStr = ""
            End Try
        ElseIf oType.IsEnum Then
            Try
                ' Concrete enums recurse with their underlying integral type; the inner call
                ' switches and restores the culture itself and returns a string already formatted
                ' for the output culture, which the ToString below leaves unchanged.
                objTempStr = convertObjectToCulture(oValue, oType.GetEnumUnderlyingType(), strNameInputCulture, strNameOutputCulture)
            Catch ex As Exception
                objTempStr = ""
            End Try
        End If

        ' Switching to the output culture before ToString makes numbers and dates use its
        ' separators: 1.5 under en-US prints "1.5". Types not listed leave objTempStr Nothing and
        ' give an empty string.
        System.Threading.Thread.CurrentThread.CurrentCulture = culture2
        If objTempStr IsNot Nothing Then
            oStringVal = objTempStr.ToString
        Else
            oStringVal = ""
        End If

        ' Restores the culture captured on entry.
        System.Threading.Thread.CurrentThread.CurrentCulture = culture3

        If (oStringVal IsNot Nothing) Then
            Return oStringVal
        Else
            Return ""
        End If
    End Function
    Public Shared Function convertGermanDateToLocalCulture(ByVal strDate As String) As String
        If (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name = "de-DE") Then
            Return strDate
        Else
            ' bShort True with bDateTime False yields only the short date in the current culture.
            Return convertDateTimeToCulture(strDate, "de-DE", System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, True, False)
        End If
    End Function
    Public Shared Function convertGermanDateTimeToLocalCulture(ByVal strDateTime As String, Optional ByVal bShort As Boolean = False, Optional ByVal bDateTime As Boolean = True) As String
        If (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name = "de-DE") Then
            Return strDateTime
        Else
            ' Under de-DE the text is returned without validation; otherwise the flags pass
            ' through, by default producing the culture's full date and time.
            Return convertDateTimeToCulture(strDateTime, "de-DE", System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, bShort, bDateTime)
        End If
    End Function
    Public Shared Function convertLocalDateToGermanCulture(ByVal strDate As String) As String
        If (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name = "de-DE") Then
            Return strDate
        Else
            ' Reverse of convertGermanDateToLocalCulture: local text in, German short date out.
            Return convertDateTimeToCulture(strDate, System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, "de-DE", True, False)
        End If
    End Function
    Public Shared Function convertLocalDateTimeToGermanCulture(ByVal strDateTime As String, Optional ByVal bShort As Boolean = False, Optional ByVal bDateTime As Boolean = True) As String
        If (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name = "de-DE") Then
            Return strDateTime
        Else
            ' Reverse of convertGermanDateTimeToLocalCulture with the same flag defaults.
            Return convertDateTimeToCulture(strDateTime, System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, "de-DE", bShort, bDateTime)
        End If
    End Function
    Public Shared Function convertDateTimeToCulture(
        ByVal strDateTime As String,
        ByVal strNameInputCulture As String,
        ByVal strNameOutputCulture As String,
        Optional ByVal bShort As Boolean = False,
        Optional ByVal bDateTime As Boolean = False) As String

        Dim oResult As String

        Dim culture1, culture2, culture3 As System.Globalization.CultureInfo

        culture1 = New System.Globalization.CultureInfo(strNameInputCulture)
        ' CreateSpecificCulture turns a neutral name such as "de" into a specific culture for
        ' formatting; the input culture is used exactly as named.
        culture2 = System.Globalization.CultureInfo.CreateSpecificCulture(strNameOutputCulture)
        culture3 = System.Globalization.CultureInfo.CurrentCulture

        System.Threading.Thread.CurrentThread.CurrentCulture = culture1

        ' NoCurrentDateDefault gives a time-only string the date 0001-01-01 instead of today. An
        ' unparsable string throws FormatException to the caller, with the caller's culture back.
        Dim dtmValue As Date
        Try
            dtmValue = DateTime.Parse(strDateTime, culture1, System.Globalization.DateTimeStyles.NoCurrentDateDefault)
        Catch
            System.Threading.Thread.CurrentThread.CurrentCulture = culture3
            Throw
        End Try
        ' The short and long date methods and the parameterless ToString read the thread culture,
        ' so the output culture is switched in just before formatting.
        System.Threading.Thread.CurrentThread.CurrentCulture = culture2
        ' Both flags give short date plus short time, bShort alone the short date, bDateTime alone
        ' the culture's general date with long time, and neither the long date.
        If (bShort) Then
            If (bDateTime) Then
                oResult = dtmValue.ToShortDateString & " " & dtmValue.ToShortTimeString
            Else
                oResult = dtmValue.ToShortDateString
            End If
        ElseIf (bDateTime) Then
            oResult = dtmValue.ToString
        Else
            oResult = dtmValue.ToLongDateString

        End If
        ' Restores the caller's culture on the success path.
        System.Threading.Thread.CurrentThread.CurrentCulture = culture3

        Return oResult
    End Function
    ''' <summary>
    ''' Konvertiert einen beliebigen DateTime-String in einen MySQL-konformen String
    ''' </summary>
    ''' <param name="strDateTime"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function convertDateTimeToMySQLFormat(ByVal strDateTime As String) As String
        Dim dtmTempDate As Date
        Dim strDate As String

        ' The TryParse result is not checked, so unparsable text leaves dtmTempDate at
        ' DateTime.MinValue, which is then formatted like any other date.
        Date.TryParse(strDateTime, dtmTempDate)
        Try
            ' HH gives a 24-hour clock, and every field is zero-padded to its fixed width.
            strDate = dtmTempDate.ToString("yyyy-MM-dd HH:mm:ss")
        Catch ex As Exception
            strDate = strDateTime
        End Try

        Return strDate

    End Function
#Region "Base Number Converter"
    ''' <summary>
    ''' Radixes understood by convertInput2Output.
    ''' </summary>
    Public Enum enNumberType
        [DECIMAL]
        BINARY
        HEXADECIMAL
        OCTAL
    End Enum
    Public Shared Function convertInput2Output(ByVal inputType As enNumberType, ByVal strInputValue As String, ByVal outputType As enNumberType) As String
        ' Parses the input in its radix into an unsigned 32-bit value and prints it in the target
        ' radix: "FF" from hexadecimal to binary gives "11111111". Invalid digits throw
        ' FormatException from Convert, and values above UInteger.MaxValue throw
        ' OverflowException.
        Return convBinary2Output(convInput2Binary(strInputValue, inputType), outputType)
    End Function

    Private Shared Function convInput2Binary(ByVal strInputValue As String, ByVal oNumberType As enNumberType) As UInteger
        Dim intResult As ULong = 0
        Select Case oNumberType
            Case enNumberType.HEXADECIMAL
                ' Parsing goes through UInt64, so input that is too large for 32 bits still parses
                ' and is rejected by the range check below; negative decimal text throws from
                ' Convert.
                intResult = Convert.ToUInt64(strInputValue, 16)
            Case enNumberType.DECIMAL
                intResult = Convert.ToUInt64(strInputValue, 10)
            Case enNumberType.OCTAL
                intResult = Convert.ToUInt64(strInputValue, 8)
            Case enNumberType.BINARY
                intResult = Convert.ToUInt64(strInputValue, 2)
        End Select

        If (intResult > UInteger.MaxValue) Then
            Throw New OverflowException("Value is too large. Please revise!")
        Else
            Return CType(intResult, UInteger)
        End If
    End Function
    Private Shared Function convBinary2Output(ByVal intCurrentValue As UInteger, ByVal oTargetNumberType As enNumberType) As String
        Dim strResult As String = ""

        Select Case oTargetNumberType
            Case enNumberType.HEXADECIMAL
                ' Convert.ToString has no radix overload for UInteger, so the value is widened to
                ' Long, where it stays non-negative; hex output is uppercased, and the other
                ' radixes contain no letters.
                strResult = Convert.ToString(CType(intCurrentValue, Long), 16).ToUpper
            Case enNumberType.DECIMAL
                strResult = Convert.ToString(CType(intCurrentValue, Long), 10)
            Case enNumberType.OCTAL
                strResult = Convert.ToString(CType(intCurrentValue, Long), 8)
            Case enNumberType.BINARY
                strResult = Convert.ToString(CType(intCurrentValue, Long), 2)
        End Select

        ' An empty result arises only for a target outside the four enum values, which is reported
        ' as NullReferenceException.
        If (strResult = String.Empty) Then
            Throw New NullReferenceException
        Else
            Return strResult
        End If
    End Function
#End Region

    Public Shared Function calcShiftingBitOffsetOfBitMask(ByVal strHexMask As String) As Integer
        Dim bitOffset As Integer = 0
        ' The mask is parsed as a 64-bit hex value and split into bytes; on little-endian hardware
        ' BitArray index i then equals bit i.
        Dim oMaskBitArray As BitArray = New BitArray(System.BitConverter.GetBytes(System.Convert.ToUInt64(strHexMask, 16)))

        ' Returns the lowest set bit, so "F0" gives 4; a zero mask returns 0, the same as a mask
        ' with bit 0 set.
        For i As Integer = 0 To oMaskBitArray.Length - 1
            If (oMaskBitArray(i) = True) Then
                bitOffset = i
                Exit For
            End If
        Next

        Return bitOffset
    End Function
    Public Shared Function calcSimpleBitCountBitOffsetOfBitMask(ByVal strHexMask As String, ByRef intBitOffset As Integer, ByRef intBitCount As Integer) As Boolean
        Dim oMaskBitArray As BitArray = New BitArray(System.BitConverter.GetBytes(System.Convert.ToUInt64(strHexMask, 16)))
        Dim bitStart As Boolean = False

        intBitOffset = 0
        intBitCount = 0

        For i As Integer = 0 To oMaskBitArray.Length - 1
            If (oMaskBitArray(i) = True) Then
                If (Not bitStart) Then
                    intBitOffset = i
                    bitStart = True
                End If
                ' intBitCount spans from the lowest to the highest set bit inclusive, counting any
                ' zero bits between them: "F0" gives offset 4 and count 4, and "90" (binary
                ' 10010000) also gives offset 4 and count 4. False comes back only for a zero
                ' mask, with both outputs 0.
                intBitCount = i + 1 - intBitOffset
            End If
        Next

        Return bitStart
    End Function
    Public Shared Function calcSimpleBitCountBitOffsetOfBitMask2(ByVal strHexMask As String, ByRef intBitOffset As Integer, ByRef intBitCount As Integer) As Boolean
        ' Reaches the same result through the binary string, read from its last character (bit 0)
        ' backwards; going through convertInput2Output limits the mask to 32 bits, and larger
        ' masks throw OverflowException.
        Dim strBinaryValue As String = convertInput2Output(enNumberType.HEXADECIMAL, strHexMask, enNumberType.BINARY)
        Dim bitStart As Boolean = False

        intBitOffset = 0
        intBitCount = 0

        For i As Integer = 0 To strBinaryValue.Length - 1
            If (strBinaryValue.Substring(strBinaryValue.Length - 1 - i, 1) = "1") Then
                If (Not bitStart) Then
                    intBitOffset = i
                    bitStart = True
                End If
                intBitCount = i + 1 - intBitOffset
            End If
        Next

        Return bitStart
    End Function

    'Hexstring to bytArray
    Private Function convertHexStringToByteArray(ByVal shex As String) As Byte()
        ' Takes every even position and parses the two characters there as one byte: "0A1B" gives
        ' {0x0A, 0x1B}. An odd length makes the last Substring throw.
        Return Enumerable.Range(0, shex.Length).Where(Function(x) x Mod 2 = 0).[Select](Function(x) Convert.ToByte(shex.Substring(x, 2), 16)).ToArray()
    End Function


    Private Function convertHexStringValueToByte(ByVal strHexvalue As String) As Byte
        Dim iValue As Integer

        ' Substring(2) drops a two-character prefix such as "0x" before parsing the rest as hex,
        ' so "0x7F" gives 127.
        iValue = Integer.Parse(strHexvalue.Substring(2), System.Globalization.NumberStyles.AllowHexSpecifier)

        ' Round-trips through decimal text; values above 255 throw OverflowException.
        Return Convert.ToByte(iValue.ToString, 10)
    End Function

    Public Shared Function convertBaseEncode(ByVal arg As Long, ByVal base As Integer) As String

        Dim digits As Char() = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray()
        Dim retVal As Stack(Of Char) = New Stack(Of Char)()

        ' Digits are pushed least significant first and Stack.ToArray reverses them, so (255, 16)
        ' gives "FF"; zero gives an empty string, and the digit table limits the base to 36.
        While arg <> 0
            retVal.Push(digits(arg Mod base))
            arg = arg \ base
        End While

        Return New String(retVal.ToArray)
    End Function
    Public Shared Function convertBaseDecode(ByVal arg As String, ByVal base As Integer) As Long
        Dim DIGITS As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim digitsArray As Char() = arg.ToUpper.ToCharArray()
        ' Reversing makes each loop position equal the power of the base: "ff" in base 16 becomes
        ' 15 * 1 + 15 * 16 = 255. The input is upper-cased first, so case does not matter.
        Array.Reverse(digitsArray)

        Dim reversedDigits As String = New String(digitsArray)
        Dim retVal As Long = 0, pos As Integer = 0

        For Each charItem As Char In reversedDigits
            retVal += DIGITS.IndexOf(charItem) * CLng(base ^ pos)
            pos += 1
        Next

        Return retVal
    End Function

    Private Function convertBaseConverter(ByVal value As Integer, Optional ByVal base As Integer = 0,
Optional ByVal chars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ") As String
        ' A base of 0 or less falls back to the table length, 62.
        If base <= 0 Then
            base = chars.Length
        End If

        Dim sb As New Text.StringBuilder
        Dim c As Integer
        ' The Do loop runs at least once, so 0 yields "0"; with base 62, 61 gives "Z" and 62 gives
        ' "10".
        Do
            c = value Mod base
            sb.Insert(0, chars(c))
            value = CInt((value - c) / base)
        Loop Until value <= 0

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Encoding.Default depends on the platform and system settings, so non-ASCII text round-trips
    ''' with convertFromBase64 only when both run under the same default encoding.
    ''' </summary>
    Public Function convertToBase64(ByVal sText As String) As String
        'Erzeugung des Base64-Strings aus übergebenem Klartext
        Return Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(sText))
    End Function
    Public Function convertFromBase64(ByVal sText As String) As String
        'Umwandlung von Base64-String in Klartext
        Dim mystr As Byte() = System.Convert.FromBase64String(sText)
        Return System.Text.Encoding.Default.GetString(mystr)
    End Function

    Public Shared Function getNumberOfLeadings(ByVal dblNumber As Double) As Integer
        ' Negated logarithm rounded by CInt: 0.001 gives 3, and 0.005, with a logarithm near -2.3,
        ' gives 2. Numbers of 1 or more give zero or a negative count, and 0 throws
        ' OverflowException because its logarithm is negative infinity.
        Return -CInt(Math.Log10(dblNumber))
    End Function
    Public Shared Function roundNumberToMultiple(ByVal dblDecimal As Double, ByVal dblMultiple As Double) As Double
        ' Math.Round rounds halves to even: 7.5 to a multiple of 5 is 1.5 steps, rounded to 2,
        ' giving 10, and 12.5 is 2.5 steps, also rounded to 2, giving 10.
        Return Math.Round(dblDecimal / dblMultiple) * dblMultiple
    End Function
    ''' <summary>
    ''' Same output as convertByteArray2HexString, but without a Catch, so Nothing input throws.
    ''' </summary>
    Public Shared Function convertBytesToHexString(ByVal bytes() As Byte) As String
        ' 0-filled two-character hex value of each byte:
        Dim buffer As StringBuilder = New StringBuilder(bytes.Length * 2)
        For Each b As Byte In bytes
            buffer.AppendFormat("{0:X2}", b)
        Next b
        Return buffer.ToString()
    End Function

    ''' <summary>
    ''' Konvertiert bytearray nach Hexadezimal mit Gruppierung nach Byte und ":" zur Darstellung von Addressen
    ''' </summary>
    ''' <param name="bytes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function convertBytesToAddressHexString(ByVal bytes() As Byte) As String
        If (bytes.Length < 1) Then
            convertBytesToAddressHexString = ""
            Exit Function
        End If
        ' 0-filled two-character hex value of each byte:
        Dim buffer As StringBuilder = New StringBuilder(bytes.Length * 2 + (bytes.Length - 1))
        Dim iLookup As Integer = bytes.Length
        ' Bytes are joined with colons and no trailing separator, so {0x00, 0x1A, 0xFF} gives
        ' "00:1A:FF"; the builder capacity is exactly two characters per byte plus one per
        ' separator.
        For iCnt As Integer = 0 To iLookup - 1
            buffer.AppendFormat("{0:X2}", bytes(iCnt))
            If (iCnt < iLookup - 1) Then
                buffer.AppendFormat(":")
            End If
        Next
        Return buffer.ToString()
    End Function
    Public Shared Function convertHexStringToBytes(ByVal str As String) As Byte()
        Const lookup As String = "0123456789ABCDEF"
        Dim result((str.Length >> 1) - 1) As Byte
        For i As Integer = 0 To str.Length - 1 Step 2
            ' Case-insensitive lookup of each digit's value: "0aFF" gives {0x0A, 0xFF}. An
            ' odd-length string reads past its end on the final pair and throws
            ' IndexOutOfRangeException.
            Dim high As Integer = lookup.IndexOf(Char.ToUpperInvariant(str(i)))
            Dim low As Integer = lookup.IndexOf(Char.ToUpperInvariant(str(i + 1)))
            If high = -1 OrElse low = -1 Then
                Throw New ArgumentException("The string contains an invalid digit.", "s")
            End If
            ' The first character of each pair is the high nibble.
            result(i >> 1) = CByte((high << 4) Or low)
        Next
        Return result
    End Function
    ''' <summary>
    ''' Überprüft einen String um fest zu stellen ob es sich um einen gültigen Hex-String handelt
    ''' </summary>
    ''' <param name="str">Zu überprüfender String</param>
    ''' <returns>TRUE: gültiger Hex-String, FALSE: ungültige Zeichen, ungerade Anzahl Zeichen</returns>
    ''' <remarks></remarks>
    Public Shared Function verifyHexString(ByVal str As String) As Boolean
        Dim reg As Regex = New Regex("\A[0-9a-fA-F]+\z")
        Dim matched As Boolean = reg.IsMatch(str)
        ' Requires at least one character, only hex digits and an even length; \z anchors at the
        ' true end, so a trailing newline fails, and "abc" is rejected for its odd length.
        Return matched AndAlso ((str.Length And 1) <> 1)
    End Function
    ''' <summary>
    ''' Converts an integer array to a byte array.
    ''' </summary>
    ''' <param name="inputElements">Array of type integer.</param>
    ''' <returns>The array as a byte array.</returns>
    Public Function ConvertIntArrayToByteArray(ByVal inputElements() As Integer) As Byte()

        Dim byteArray(inputElements.Length * 4 - 1) As Byte

        For i As Integer = 0 To inputElements.Length - 1
            ' Each element takes four bytes in BitConverter's machine order: {1} gives {1, 0, 0,
            ' 0} on little-endian hardware.
            Array.Copy(BitConverter.GetBytes(inputElements(i)), 0, byteArray, i * 4, 4)
        Next
        Return byteArray
    End Function
    ''' <summary>
    ''' Converts a byte array into an Int32-Array.
    ''' </summary>
    ''' <param name="inputElements">Array of type byte.</param>
    ''' <returns>The array as an int32 array.</returns>
    Public Function ConvertToInt32Array(ByVal inputElements() As Byte) As Integer()

        Dim int32Array(inputElements.Length / 4 - 1) As Integer

        ' For input whose length is a multiple of four, element k is read from bytes 4k through 4k
        ' + 3 in machine order.
        For i As Integer = 0 To inputElements.Length - 1 Step 4
            int32Array(i / 4) = BitConverter.ToInt32(inputElements, i)
        Next
        Return int32Array
    End Function
    Public Function ConvertUIntArrayToByteArray(ByVal inputElements() As UInteger) As Byte()

        Dim byteArray(inputElements.Length * 4 - 1) As Byte

        For i As Integer = 0 To inputElements.Length - 1
            ' Unsigned counterpart of ConvertIntArrayToByteArray with the same layout.
            Array.Copy(BitConverter.GetBytes(inputElements(i)), 0, byteArray, i * 4, 4)
        Next
        Return byteArray
    End Function
    ''' <summary>
    ''' Converts a byte array into an UInt32-Array.
    ''' </summary>
    ''' <param name="inputElements">Array of type byte.</param>
    ''' <returns>The array as an uint32 array.</returns>
    Public Function ConvertToUInt32Array(ByVal inputElements() As Byte) As UInteger()

        Dim int32Array(inputElements.Length / 4 - 1) As UInteger

        ' Unsigned counterpart of ConvertToInt32Array with the same layout.
        For i As Integer = 0 To inputElements.Length - 1 Step 4
            int32Array(i / 4) = BitConverter.ToUInt32(inputElements, i)
        Next
        Return int32Array
    End Function
    Public Function convertALtoHT(Of T)(ByVal lstList As List(Of T), ByVal strUniqueKeyPropertyName As String) As Hashtable
        Dim oResultHashtable As Hashtable = New Hashtable()

        Dim oDictKey As Object
        Dim theType As Type = GetType(T)
        ' The key property is found by name through reflection; a name that does not exist leaves
        ' theProp Nothing, and the first item then throws.
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strUniqueKeyPropertyName)

        For Each oObject As T In lstList
            oDictKey = theProp.GetValue(oObject, Nothing)

            ' Hashtable.Add throws on a duplicate or Nothing key, so each item must carry a
            ' distinct key.
            oResultHashtable.Add(oDictKey, oObject)
        Next

        Return oResultHashtable
    End Function
    Public Function convertALtoSL(Of T)(ByVal lstList As List(Of T), ByVal strSortKeyPropertyName As String) As SortedList
        Dim oResultSortedlist As SortedList = New SortedList()

        Dim oDictKey As Object
        Dim theType As Type = GetType(T)
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strSortKeyPropertyName)

        For Each oObject As T In lstList
            oDictKey = theProp.GetValue(oObject, Nothing)

            ' SortedList keeps entries ordered by key, which needs mutually comparable keys;
            ' duplicates throw as in the hashtable version.
            oResultSortedlist.Add(oDictKey, oObject)
        Next

        Return oResultSortedlist
    End Function

    Public Shared Function convertArray2GenericList(Of T)(ByVal alObjects() As T) As List(Of T)
        Dim alToGenericList As New List(Of T)

        Try
            ' Copies element by element; a Nothing array ends in the Catch and returns an empty
            ' list.
            For Each currItem As T In alObjects
                alToGenericList.Add(currItem)
            Next
        Catch ex As Exception
            alToGenericList = New List(Of T)
        End Try

        Return alToGenericList
    End Function
    Public Shared Function convertAL2GenericList(Of T)(ByVal alObjects As ArrayList) As List(Of T)
        Dim alToGenericList As New List(Of T)

        Try
            For Each currItem As Object In alObjects
                ' A single failed cast discards everything copied so far, returning an empty list
                ' rather than a partial one.
                alToGenericList.Add(CType(currItem, T))
            Next
        Catch ex As Exception
            alToGenericList = New List(Of T)
        End Try

        Return alToGenericList
    End Function
    Public Shared Function convertAL2GenericDictionaryDictionaryList(Of T, U, V)(ByVal lstObjects As List(Of T), ByVal strIndexPropertyName1 As String, ByVal strIndexPropertyName2 As String) As Dictionary(Of U, Dictionary(Of V, T))
        Dim oGenericDictionary As New Dictionary(Of U, Dictionary(Of V, T))

        Dim oKey As U
        Dim oKey2 As V

        Dim theType As Type = GetType(T)
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName1)
        Dim theProp2 As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName2)

        Try
            For Each tmpItem As T In lstObjects
                ' Keys read through reflection are converted implicitly to U and V; a failed
                ' conversion, a missing property or a Nothing key ends in the Catch and empties
                ' the whole result.
                oKey = theProp.GetValue(tmpItem, Nothing)
                oKey2 = theProp2.GetValue(tmpItem, Nothing)

                ' Groups by the first property, then keys each group by the second; for a repeated
                ' pair of keys the first item is kept and later ones are dropped.
                If (Not oGenericDictionary.ContainsKey(oKey)) Then
                    Dim currItemDict As New Dictionary(Of V, T) From {
                        {oKey2, tmpItem}
                    }
                    oGenericDictionary.Add(oKey, currItemDict)
                Else
                    If (Not oGenericDictionary(oKey).ContainsKey(oKey2)) Then
                        oGenericDictionary(oKey).Add(oKey2, tmpItem)
                    End If
                End If
            Next
        Catch ex As Exception
            oGenericDictionary = New Dictionary(Of U, Dictionary(Of V, T))
        End Try

        Return oGenericDictionary
    End Function
    Public Shared Function convertAL2GenericDictionarySortedList(Of T, U, V)(ByVal lstObjects As List(Of T), ByVal strIndexPropertyName1 As String, ByVal strIndexPropertyName2 As String) As Dictionary(Of U, SortedList(Of V, T))
        Dim oGenericSortedList As New Dictionary(Of U, SortedList(Of V, T))

        Dim oKey As U
        Dim oKey2 As V

        Dim theType As Type = GetType(T)
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName1)
        Dim theProp2 As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName2)

        Try
            For Each tmpItem As T In lstObjects
                oKey = theProp.GetValue(tmpItem, Nothing)
                oKey2 = theProp2.GetValue(tmpItem, Nothing)

                ' Same two-level grouping as convertAL2GenericDictionaryDictionaryList, but each
                ' group is a SortedList ordered by the second key.
                If (Not oGenericSortedList.ContainsKey(oKey)) Then
                    Dim currItemDict As New SortedList(Of V, T) From {
                        {oKey2, tmpItem}
                    }
                    oGenericSortedList.Add(oKey, currItemDict)
                Else
                    If (Not oGenericSortedList(oKey).ContainsKey(oKey2)) Then
                        oGenericSortedList(oKey).Add(oKey2, tmpItem)
                    End If
                End If
            Next
        Catch ex As Exception
            oGenericSortedList = New Dictionary(Of U, SortedList(Of V, T))
        End Try

        Return oGenericSortedList
    End Function
    Public Shared Function convertAL2GenericDictionaryList(Of T, U)(ByVal lstObjects As List(Of T), ByVal strIndexPropertyName As String) As Dictionary(Of U, List(Of T))
        Dim oGenericDictionary As New Dictionary(Of U, List(Of T))

        Dim oKey As U

        Dim theType As Type = GetType(T)
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName)

        Try
            For Each tmpItem As T In lstObjects
                oKey = theProp.GetValue(tmpItem, Nothing)

                ' Every item is kept, and items sharing a key go into one list in their input
                ' order.
                If (Not oGenericDictionary.ContainsKey(oKey)) Then
                    Dim currItemList As New List(Of T) From {
                        tmpItem
                    }
                    oGenericDictionary.Add(oKey, currItemList)
                Else
                    oGenericDictionary(oKey).Add(tmpItem)
                End If
            Next
        Catch ex As Exception
            oGenericDictionary = New Dictionary(Of U, List(Of T))
        End Try

        Return oGenericDictionary
    End Function
    Public Shared Function convertAL2GenericDictionaryList(Of T, U)(ByVal alObjects As ArrayList, ByVal strIndexPropertyName As String) As Dictionary(Of U, List(Of T))
        Dim oGenericDictionary As New Dictionary(Of U, List(Of T))

        Dim oKey As U

        Dim theType As Type = GetType(T)
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName)

        Try
            ' ArrayList overload; For Each casts each element to T, so an element of another type
            ' empties the result through the Catch.
            For Each tmpItem As T In alObjects
                oKey = theProp.GetValue(tmpItem, Nothing)

                If (Not oGenericDictionary.ContainsKey(oKey)) Then
                    Dim currItemList As New List(Of T) From {
                        tmpItem
                    }
                    oGenericDictionary.Add(oKey, currItemList)
                Else
                    oGenericDictionary(oKey).Add(tmpItem)
                End If
            Next
        Catch ex As Exception
            oGenericDictionary = New Dictionary(Of U, List(Of T))
        End Try

        Return oGenericDictionary
    End Function
    Public Shared Function convertAL2GenericDictionary(Of T, U)(ByVal lstObjects As List(Of T), ByVal strIndexPropertyName As String) As Dictionary(Of U, T)
        Dim oGenericDictionary As New Dictionary(Of U, T)

        Dim oKey As U

        Dim theType As Type = GetType(T)
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName)

        Try
            For Each tmpItem As T In lstObjects
                oKey = theProp.GetValue(tmpItem, Nothing)

                ' The first item for each key wins, and later items with the same key are skipped
                ' instead of raising an exception.
                If (Not oGenericDictionary.ContainsKey(oKey)) Then
                    oGenericDictionary.Add(oKey, tmpItem)
                End If
            Next
        Catch ex As Exception
            oGenericDictionary = New Dictionary(Of U, T)
        End Try

        Return oGenericDictionary
    End Function
    Public Shared Function convertAL2GenericDictionary(Of T, U)(ByVal alObjects As ArrayList, ByVal strIndexPropertyName As String) As Dictionary(Of U, T)
        Dim oGenericDictionary As New Dictionary(Of U, T)

        Dim oKey As U

        Dim theType As Type = GetType(T)
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName)

        Try
            ' ArrayList overload with the same first-wins rule.
            For Each tmpItem As T In alObjects
                oKey = theProp.GetValue(tmpItem, Nothing)

                If (Not oGenericDictionary.ContainsKey(oKey)) Then
                    oGenericDictionary.Add(oKey, tmpItem)
                End If
            Next
        Catch ex As Exception
            oGenericDictionary = New Dictionary(Of U, T)
        End Try

        Return oGenericDictionary
    End Function
    Public Shared Function convertAL2SortedList(Of T, U)(ByVal lstObjects As List(Of T), ByVal strIndexPropertyName As String) As SortedList(Of U, T)
        Dim oSortedList As New SortedList(Of U, T)

        Dim oKey As U

        Dim theType As Type = GetType(T)
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName)

        Try
            For Each tmpItem As T In lstObjects
                oKey = theProp.GetValue(tmpItem, Nothing)

                ' The first item per key wins, and the result is ordered by key.
                If (Not oSortedList.ContainsKey(oKey)) Then
                    oSortedList.Add(oKey, tmpItem)
                End If
            Next
        Catch ex As Exception
            oSortedList = New SortedList(Of U, T)
        End Try

        Return oSortedList
    End Function
    Public Shared Function convertAL2SortedList(Of T, U)(ByVal alObjects As ArrayList, ByVal strIndexPropertyName As String) As SortedList(Of U, T)
        Dim oSortedList As New SortedList(Of U, T)

        Dim oKey As U

        Dim theType As Type = GetType(T)
        Dim theProp As Reflection.PropertyInfo = theType.GetProperty(strIndexPropertyName)

        Try
            For Each tmpItem As T In alObjects
                oKey = theProp.GetValue(tmpItem, Nothing)

                ' ArrayList overload with the same rules.
                If (Not oSortedList.ContainsKey(oKey)) Then
                    oSortedList.Add(oKey, tmpItem)
                End If
            Next
        Catch ex As Exception
            oSortedList = New SortedList(Of U, T)
        End Try

        Return oSortedList
    End Function
    Public Shared Function convertCollection(Of T)(ByVal alSrc As ICollection) As List(Of T)
        Dim oResultList As New List(Of T)

        ' For Each converts each element to T; a mismatched element throws to the caller, since
        ' none of the convertCollection overloads catches.
        For Each tmpItem As T In alSrc
            oResultList.Add(tmpItem)
        Next

        Return oResultList
    End Function
    Public Shared Function convertCollection(Of T)(ByVal alSrc As IEnumerator) As List(Of T)
        Dim oResultList As New List(Of T)

        ' Enumeration starts from the enumerator's current position and leaves it exhausted, with
        ' no reset.
        While (alSrc.MoveNext)
            oResultList.Add(CType(alSrc.Current, T))
        End While

        Return oResultList
    End Function
    Public Shared Function convertCollection(Of T)(ByVal alSrc As IDictionary) As List(Of T)
        Dim oResultList As New List(Of T)

        Dim iEnum As IDictionaryEnumerator
        iEnum = alSrc.GetEnumerator
        While (iEnum.MoveNext)
            ' The Current of a dictionary enumerator is the key-value entry, a DictionaryEntry for
            ' standard dictionaries, so T must accept that entry rather than the value alone.
            oResultList.Add(CType(iEnum.Current, T))
        End While

        Return oResultList
    End Function
    Public Shared Function convertCollection(Of T)(ByVal alSrc As IList) As List(Of T)
        Dim oResultList As New List(Of T)

        For Each tmpItem As T In alSrc
            oResultList.Add(tmpItem)
        Next

        Return oResultList
    End Function
    Public Shared Function convertCollection(Of T)(ByVal alSrc As IEnumerable) As List(Of T)
        Dim oResultList As New List(Of T)

        For Each tmpItem As T In alSrc
            oResultList.Add(tmpItem)
        Next

        Return oResultList
    End Function

    Public Shared Function convertStringToStream(ByVal sString As String) As System.IO.MemoryStream
        ' The stream wraps the ASCII bytes starting at position 0; characters outside ASCII become
        ' "?", and a MemoryStream built over an array cannot grow.
        Return New System.IO.MemoryStream(Text.ASCIIEncoding.ASCII.GetBytes(sString))
    End Function
    Public Shared Function convertStreamToString(ByVal oMemStream As System.IO.MemoryStream) As String
        ' ToArray returns the whole content regardless of the current Position.
        Return Text.ASCIIEncoding.ASCII.GetString(oMemStream.ToArray)
    End Function
    Public Shared Function convertObject2ByteArray(ByVal o As Object) As Byte()
        Dim stream As New IO.MemoryStream
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()

        ' BinaryFormatter serializes the whole object graph, and every type in it must be marked
        ' serializable, otherwise Serialize throws.
        formatter.Serialize(stream, o)
        Return stream.ToArray()
    End Function
    Public Shared Function convertByteArray2Object(ByVal b As Byte()) As Object
        Dim stream As New System.IO.MemoryStream(b)
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        stream.Position = 0
        ' Expects bytes produced by convertObject2ByteArray or convertObjectToByteArray, and the
        ' types named in the stream must be loadable.
        Return formatter.Deserialize(stream)
    End Function

    Public Shared Function convertObjectToByteArray(ByVal _Object As Object) As Byte()
        Try
            Dim _MemoryStream As New IO.MemoryStream()
            Dim _BinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            _BinaryFormatter.Serialize(_MemoryStream, _Object)
            Return _MemoryStream.ToArray()
        Catch _Exception As Exception
            ' Same serialization as convertObject2ByteArray, but a failure is written to the
            ' console and Nothing is returned instead of an exception.
            Console.WriteLine("Exception caught in process: {0}", _Exception.ToString())
        End Try

        Return Nothing
    End Function
    Public Shared Function copyToByteArray(ByVal Source As Object) As Byte()
        ' Marshal.SizeOf gives the unmanaged size of the structure, which can differ from its
        ' managed size; the buffer receives the unmanaged layout including any padding.
        Dim Size As Integer = Runtime.InteropServices.Marshal.SizeOf(Source)
        Dim buf(Size - 1) As Byte

        Dim ptr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(Size)
        Runtime.InteropServices.Marshal.StructureToPtr(Source, ptr, True)
        Runtime.InteropServices.Marshal.Copy(ptr, buf, 0, Size)
        Runtime.InteropServices.Marshal.FreeHGlobal(ptr)

        Return buf
    End Function
    Public Shared Sub copyFromByteArray(ByVal Source As Byte(), ByVal Destination As Object)
        Dim Size As Integer = Runtime.InteropServices.Marshal.SizeOf(Destination)
        ' The byte count must match the marshaled size exactly.
        If Size <> Source.Length Then
            Throw New Exception("CopyFromByteArray: SizeOf(Source) != SizeOf(Destination)")
        End If

        Dim ptr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(Size)
        Runtime.InteropServices.Marshal.Copy(Source, 0, ptr, Size)
        ' This overload fills an existing object, so Destination must be a class instance with
        ' sequential or explicit layout rather than a boxed value type.
        Runtime.InteropServices.Marshal.PtrToStructure(ptr, Destination)
        Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
    End Sub
    Public Shared Function copyFromByteArray(Of T)(ByVal Source As Byte()) As T
        Dim Destination As T
        ' A structure of two Integer fields has a marshaled size of 8, so Source must then hold
        ' exactly 8 bytes.
        Dim Size As Integer = Runtime.InteropServices.Marshal.SizeOf(GetType(T))
        If Size <> Source.Length Then
            Throw New Exception("CopyFromByteArray: SizeOf(Source) != SizeOf(T)")
        End If

        Dim ptr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(Size)
        Runtime.InteropServices.Marshal.Copy(Source, 0, ptr, Size)
        ' Builds a new T from the bytes, which works for value types as well as formatted classes.
        Destination = DirectCast(Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(T)), T)
        Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
        Return Destination
    End Function
End Class
End Namespace
