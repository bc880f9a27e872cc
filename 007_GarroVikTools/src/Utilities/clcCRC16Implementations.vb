Namespace Utilities
''' <summary>
''' Table-driven, most-significant-bit-first CRC-16. The polynomial and start value are fixed per
''' instance when it is built. There is no input or output reflection and no final XOR.
''' </summary>
Public Class clcCRC16Implementations

    ' ----------------------------------------------------------------------
    ' CRC-16/CCITT-FALSE algorithm
    ' ----------------------------------------------------------------------
    '     Width   : 16
    '     Poly    : 0x1021
    '     Init    : 0xFFFF
    '     RefIn   : False
    '     RefOut  : False
    '     XorOut  : 0x0000
    '     Check   : 0x29B1
    '
    ' This was adapted from the code available here:
    ' http://www.netrino.com/node/202
    '
    '
    ' ----------------------------------------------------------------------
    ' CRC-16 with initial value 0x1D0F
    ' ----------------------------------------------------------------------
    '     Width   : 16
    '     Poly    : 0x1021
    '     Init    : 0x1D0F
    '     RefIn   : False
    '     RefOut  : False
    '     XorOut  : 0x0000
    '
    '
    ' ----------------------------------------------------------------------
    ' CRC-16 with polynomial 0x8005
    ' ----------------------------------------------------------------------
    '     Width   : 16
    '     Poly    : 0x8005
    '     Init    : 0xFFFF
    '     RefIn   : False
    '     RefOut  : False
    '     XorOut  : 0x0000
    '
    ' The same table driven code is used for every polynomial.


    Public Enum Crc16Mode As UInt16
        ''' <summary>
        ''' Each member's value is the polynomial itself. The constructor casts it straight to
        ''' UInt16.
        ''' </summary>
        StandardMODBUS8005 = &H8005US
        CCITT1021 = &H1021US            'same polynomial as CRC-16/XMODEM 
        Poly1189 = &H1189US
    End Enum

    ''' <summary>
    ''' The values are Integer but all lie within 0 to 65535, so narrowing them to UInt16 at
    ''' construction cannot overflow.
    ''' </summary>
    Public Enum InitialCrcValue As Integer
        Zeros = &H0
        NonZeroFFFF = &HFFFF            'Standard starting value for most CRC-16 protocols
        NonZero1D0F = &H1D0F            'Stored as 7439 in decimal.
    End Enum

    ' ----------------------------------------------------------------------
    '  Declarations
    ' ----------------------------------------------------------------------

    Private table(255) As UInt16
    Private initialValue As UInt16 = &H0

    Public Sub New(initialValue As InitialCrcValue, mode As Crc16Mode)

        ' This is the algorithm starting point
        Dim iPolynomial As UInt16 = CType(mode, UInt16)
        ' Only the start value is kept. ComputeChecksum never writes to the instance, so one
        ' instance can be reused for any number of inputs.
        Me.initialValue = initialValue

        ' Initialize the CRC lookup table.
        ' The algorithm is done like this so that it's more obvious 
        ' what the CRC calculation actually is. There are multiple ways 
        ' to reduce the table size or sacrifice speed.
        For iDividend As Integer = 0 To table.Length - 1
            ' Each entry is the CRC of the single byte iDividend with a zero start value, so
            ' table(0) is always 0.
            Dim iRemainder As UInt16 = 0

            ' iValue is the CRC register. Move the dividend into the most 
            ' significant bits of the CRC
            Dim iValue As UInt16 = CUShort(iDividend << 8)

            ' Testing bit 15 of remainder XOR value feeds the dividend's bits in from the top, one
            ' per pass, most significant first.
            For i As Integer = 0 To 7
                ' Check if the MSbit is set
                If ((iRemainder Xor iValue) And &H8000) <> 0 Then
                    ' if so then shift and XOR with the polynomial
                    iRemainder <<= 1
                    ' The x^16 term has just been shifted out of the register, so only the low 16
                    ' bits of the polynomial are XORed in.
                    iRemainder = iRemainder Xor iPolynomial
                Else
                    ' Otherwise just shift
                    iRemainder <<= 1
                End If
                ' UInt16 shifts discard the bits that leave bit 15 and raise no overflow.
                iValue <<= 1
            Next
            ' Store the result into the table
            table(iDividend) = iRemainder

        Next

    End Sub

    ''' <summary>
    ''' An empty array returns the start value unchanged. Nothing fails at bytes.Length.
    ''' </summary>
    Public Function ComputeChecksum(bytes As Byte()) As UInt16

        ' This assumes no header and no footer.

        Dim iCrc As UInt16 = initialValue

        ' This is the core of the CRC calculation.
        ' We take the next byte from the input.

        '  Index to the lookup table is the high byte of the CRC register 
        ' XOR'ed with the data from the data stream
        '   Once that is determined, the fetched table entry is XOR-ed with the CRC register
        ' shifted 8 bits to the left.

        For i As Integer = 0 To bytes.Length - 1
            ' (iCrc >> 8) is at most 255 and so is the masked byte, so the index is always 0 to
            ' 255. The left shift drops the old high byte.
            iCrc = (iCrc << 8) Xor table((iCrc >> 8) Xor (&HFF And bytes(i)))
        Next

        ' No final XOR is applied. With CCITT1021 and NonZeroFFFF, the ASCII digits "123456789"
        ' give 0x29B1, the check value in the header.
        Return iCrc

    End Function

    Public Function ComputeChecksumBytes(bytes As Byte()) As Byte()
        Dim iCRCNumber As UInt16 = ComputeChecksum(bytes)
        ' High byte first: 0x29B1 becomes {&H29, &HB1}. The other CRC classes return BitConverter
        ' order instead.
        Return {CType(iCRCNumber >> 8, Byte), CType(iCRCNumber And &HFF, Byte)}
    End Function

End Class
End Namespace
