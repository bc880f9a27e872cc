Namespace Utilities
''' <summary>
''' Bit-by-bit CRC-CCITT with polynomial 0x1021 and start value 0xFFFF. Every call overwrites table,
''' good_crc, bad_crc and text_length, so a result is only valid until the next call on the same
''' instance.
''' </summary>
Public Class CRC16CCITT_0xE5CC

    ' This class will allow you to calculate the Cyclic Redundancy Check code of data stored in a binary file, and verify that it matches the check code appended to the file.
    ' This will generate the CRC-CCITT check code for a series of bytes. In this instance, performing a 16 bit CRC 
    ' using the polynomial: X^16 + X^12 + X^5 + 1

    ' The higher the power of X in a term of a polynomial, the more significant
    ' the term is said to be. When represented in binary, X^16 is the most significant
    ' bit, while X^0 (which is 1) is the least significant bit. Consequently,
    ' in this calculation, we shift our 16-bit crc register to the left. Bits that shift off the
    ' end are placed into a carry bit, then the bit that enters from the right is
    ' determined by the polynomial. In our case (x^16 + x^12 + x^5 + 1), the 16th, 12th,and 5th bits will be set, while 
    ' all others shifted in from the right will be 0.

    Public Const poly As Integer = &H1021   ' 0001000000100001

    'In this class, I'll represent a byte array, 'table' as the memory in which we place the series of bytes that should be checked.
    Private table(255) As Byte

    'The CRC-16 value will be computed and stored in the 2-byte variables 'good_crc' and 'bad_crc'.
    Private good_crc, bad_crc As UInt16

    'Related to that, testing will show that writing the check sum to the file in reverse
    'order (least significant byte first), allows for a slightly more efficient check.
    ''text_length' will store the length of the text block.
    Private text_length As UInt16

    Public Function ComputeChecksum(bytes As Byte()) As UInt16

        ' This stores the caller's array reference in place of the 256-byte field; the bytes are
        ' not copied.
        table = bytes
        calculate()

        ' good_crc is the augmented result. It equals the table-driven form started at 0x1D0F, so
        ' "123456789" gives 0xE5CC, the value in the class name.
        Return good_crc

    End Function

    Public Function ComputeChecksumBytes(bytes As Byte()) As Byte()
        Dim iChecksum As UInt16 = ComputeChecksum(bytes)
        ' BitConverter order, low byte first on little-endian machines.
        Return BitConverter.GetBytes(iChecksum)
    End Function

    ''' <summary>
    ''' Replaces table with the nine ASCII digits, so afterwards the instance no longer refers to
    ''' any earlier caller array.
    ''' </summary>
    Public Function test() As UInt16
        ' https://stackoverflow.com/a/32437415

        'A good, known string to check, with known CRC is 123456789, whose equivalent
        'ascii code in hex is: 31 32 33 34 35 36 37 38 39
        table = System.Text.Encoding.ASCII.GetBytes("123456789")
        calculate()

        Return good_crc

    End Function

    Private Sub calculate()
        ' Nothing throws NullReferenceException at table.Length. text_length is UInt16, so for
        ' 65536 or more bytes it wraps and holds the length modulo 65536.
        Dim x As Integer = 0

        'Initialize the values for good_crc so that the 'good' crc will be generated
        'when a sequence is properly checked, and 'bad' if not. This is an idiomatic use
        'of CRC and not a part of the actual check.
        good_crc = &HFFFF
        ' bad_crc runs the direct, non-augmented algorithm from 0xFFFF, which is
        ' CRC-16/CCITT-FALSE (0x29B1 for the check string).
        bad_crc = &HFFFF
        text_length = 0

        'Looping through the text, calculating the 'good' crc as I go. When we reach
        'the end of the sequence, break out of the loop.

        Dim ch As Byte
        Do While x < table.Length
            ch = table(x)
            update_good_crc(ch)
            ' Both registers receive the same byte, so they stay in step over the same input.
            update_bad_crc(ch)

            x += 1
            text_length = CUShort((text_length + 1) And &HFFFF)
        Loop

        'The specific variables can be reset, but they are easy to understand as they are.
        augment_message_for_good_crc()

    End Sub

    ''' <summary>
    ''' Writes n copies of ch followed by a zero at index n, so table needs at least n + 1 bytes.
    ''' With the 256-byte field, n can be at most 255.
    ''' </summary>
    Private Sub repeat_character(ch As Byte, n As UInt16)

        ' Put a string of characters into 'Table'
        ' This is for testing purposes, it is not a part of the main algorithm
        ' Creates a string representing the capacity of the text table, and null terminates it

        For x As UInt16 = 0 To n - 1
            table(x) = ch
        Next

        ' Nothing assigned to a Byte stores 0.
        table(n) = Nothing

    End Sub
    ''' <summary>
    ''' Augmented form: the bit leaving bit 15 decides the XOR, and each data bit enters at bit 0.
    ''' The value is only final after augment_message_for_good_crc.
    ''' </summary>
    Private Sub update_good_crc(ch As UInt16)

        ' This routine calculates the CRC value 
        ' It is more descriptive than efficient, but it can reasonably be optimized
        Dim i As UInt16, x As UInt16
        Dim jbit As UInt16

        ' The mask starts at bit 7, so data enters most significant bit first.
        i = &H80

        x = 0
        Do While x < 8
            If (good_crc And &H8000) Then
                jbit = 1
            Else
                jbit = 0
            End If

            ' The bit shifted out here was saved in jbit just above.
            good_crc = good_crc << 1

            If (ch And i) Then
                ' Bit 0 is always 0 right after the shift, so adding 1 sets it without a carry.
                good_crc += +1
            End If

            If jbit Then
                ' This must come after the add. The polynomial's bit 0 is 1, so XORing first could
                ' leave bit 0 set, and the +1 would then carry into bit 1.
                good_crc = CType(good_crc Xor poly, UInt16) '0x1021 is the polynomial we
                ' are using for the remainder
            End If

            i >>= 1 'One bit of the octet will be brought into the number each time the
            ' loop above is executed
            x += 1
        Loop

    End Sub

    ''' <summary>
    ''' Feeds 16 zero bits, the same as two 0x00 bytes through update_good_crc, so good_crc becomes
    ''' the remainder of the message times x^16.
    ''' </summary>
    Private Sub augment_message_for_good_crc()

        ' Creates the '2 zero bytes' that are added to the end of the message before the
        ' final CRC (being good) can be created

        Dim x As Integer
        Dim jbit As UInt16
        x = 0

        Do While x < 16
            If (good_crc And &H8000) Then
                jbit = 1
            Else
                jbit = 0
            End If

            good_crc = good_crc << 1

            If jbit Then
                good_crc = CType(good_crc Xor poly, UInt16)
            End If
            x += 1
        Loop
    End Sub

    ''' <summary>
    ''' Direct form: the data bit is XORed into the bit-15 test, so no zero bytes need to be
    ''' appended.
    ''' </summary>
    Private Sub update_bad_crc(ch As UInt16)

        ' This routine calculates the 'bad' CRC
        ' The data byte is moved into the upper byte and XOR-ed bit by bit
        ' with the CRC register, shifting to the left

        Dim i As Integer
        Dim jbit As UInt16

        ' ch is passed ByVal, so shifting it leaves the caller's value alone. The data moves into
        ' bits 15 to 8.
        ch <<= 8    ' Pre-shift

        i = 0
        Do While i < 8
            If (bad_crc Xor ch) And &H8000 Then
                jbit = 1
            Else
                jbit = 0
            End If

            bad_crc = bad_crc << 1

            If jbit Then
                bad_crc = CType(bad_crc Xor poly, UInt16)
            End If

            ' Bits leaving bit 15 are dropped, leaving the next data bit at the top.
            ch <<= 1 'One bit of the octet will be brought into the number each time the
            ' loop above is executed
            i += 1
        Loop

    End Sub
End Class
End Namespace
