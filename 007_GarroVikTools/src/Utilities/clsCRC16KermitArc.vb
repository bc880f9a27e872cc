Namespace Utilities
''' <summary>
''' Reflected (least-significant-bit-first) table-driven CRC-16. The mode values are the
''' bit-reversed polynomials: 0xA001 for 0x8005 and 0x8408 for 0x1021. The start value is always 0
''' and there is no final XOR.
''' </summary>
Public Class clsCRC16KermitArc

    ' ----------------------------------------------------------------------
    ' CRC-16/KERMIT
    ' ----------------------------------------------------------------------
    '     Width   : 16
    '     Poly    : 0x8408
    '     Init    : 0x0000
    '     RefIn   : True
    '     RefOut  : True
    '     XorOut  : 0x0000
    '     Check   : 0x2189
    '
    ' This is the best known name for this algorithm.
    ' The CRC-16/KERMIT algorithm shares its polynomial with the CRC
    ' of the X.25 network protocol.
    '
    ' https://github.com/raspberrypi/pico-examples/blob/master/misc/x25_crc/x25_crc.c
    ' https://groups.csail.mit.edu/tds/reich-crc.html
    ' https://stackoverflow.com/a/10564236
    '
    ' ----------------------------------------------------------------------
    ' CRC-16/ARC
    ' ----------------------------------------------------------------------
    '     Width   : 16
    '     Poly    : 0x8005
    '     Init    : 0x0000
    '     RefIn   : True
    '     RefOut  : True
    '     XorOut  : 0x0000
    '     Check   : 0xBB3D
    '
    Public Enum Crc16Mode As UInt16
        CRC16Arc = &HA001US
        Kermit = &H8408US             'same polynomial as CRC-16/X-25
    End Enum


    ' ----------------------------------------------------------------------
    ' Declarations
    ' ----------------------------------------------------------------------

    Private ReadOnly table(255) As UInt16


    Public Sub New(mode As Crc16Mode)

        ' This is the algorithm starting point
        Dim poly As UInt16 = CType(mode, UInt16)

        ' Initialize the CRC lookup table.
        ' The algorithm is done like this so that it's more obvious 
        ' what the CRC calculation actually is. There are multiple ways 
        ' to reduce the table size or sacrifice speed.
        For dividend As UInt16 = 0 To table.Length - 1
            Dim remainder As UInt16 = 0
            ' The data byte is consumed from bit 0 upward, which is what makes the input
            ' reflected.
            Dim b As UInt16 = dividend
            For i As Byte = 0 To 7
                ' The test is on bit 0 because the register shifts right in this form.
                If ((remainder Xor b) And &H1) <> 0 Then
                    ' Shifting right first and then XORing the reversed polynomial mirrors the
                    ' left-shift form.
                    remainder = (remainder >> 1) Xor poly
                Else
                    remainder >>= 1
                End If
                b >>= 1
            Next
            ' The loop variable is UInt16 and runs 0 to 255, covering every table slot.
            table(dividend) = remainder
        Next

    End Sub

    Public Function ComputeChecksum(bytes As Byte()) As UInt16

        ' An empty array therefore returns 0.
        Dim crc As UInt16 = 0

        For i As Integer = 0 To bytes.Length - 1
            ' b(0) is the low byte because BitConverter uses little-endian order on the Windows
            ' platforms this targets. The index is therefore (crc Xor byte) And &HFF, always 0 to
            ' 255.
            Dim b As Byte() = BitConverter.GetBytes(crc Xor bytes(i))
            crc = (crc >> 8) Xor table(b(0))
        Next


        ' For "123456789", Kermit gives 0x2189 and CRC16Arc gives 0xBB3D, as in the header.
        Return crc

    End Function

    Public Function ComputeChecksumBytes(bytes As Byte()) As Byte()
        Dim iCRCNumber As UInt16 = ComputeChecksum(bytes)
        ' Low byte first on little-endian machines: 0x2189 becomes {&H89, &H21}.
        Return BitConverter.GetBytes(iCRCNumber)
    End Function

End Class
End Namespace
