' Wraps one BitArray as a segment, so clsBitArrayContainer can size and collect segments before
' concatenating them; it can also pack its bits into bytes.
Imports System.Runtime.InteropServices

Namespace EpromImage

    Public Class clsBitArrayHelper

        Private _aBitArray As BitArray = Nothing

        Public Sub New(ByVal aBitArray As BitArray)
            _aBitArray = aBitArray
        End Sub

        ReadOnly Property BitArray() As BitArray
            Get
                Return _aBitArray
            End Get
        End Property

        ReadOnly Property Size() As Integer
            Get
                Return _aBitArray.Length
            End Get
        End Property


        ''' <summary>
        ''' convert the BitArray to a byte array. Loop through the BitArray and add each bit to the corresponding
        ''' location inside the current byte
        ''' </summary>
        Public Function getBytes() As Byte()
            Try
                Dim ret() As Byte
                ' The byte count rounds up: 16 bits give 2 bytes, 12 bits give 2 bytes with the
                ' top four bits of the last byte left zero, and an empty array gives an empty byte
                ' array.
                If (_aBitArray.Count() Mod 8 = 0) Then
                    ReDim ret((_aBitArray.Count >> 3) - 1)
                Else
                    ReDim ret((_aBitArray.Count >> 3))
                End If

                Dim byteIndex As Integer = 0
                Dim bitIndex As Integer = 0
                ' Bit i goes to byte i \ 8 at position i Mod 8, least significant bit first;
                ' adding works as a bitwise OR because each position is set at most once.
                For Each x As Boolean In _aBitArray
                    ret(byteIndex) += CType(IIf(x, (1 << bitIndex), 0), Byte)
                    If bitIndex = 7 Then
                        bitIndex = 0
                        byteIndex += 1
                    Else
                        bitIndex += 1
                    End If
                Next
                Return ret
            Catch ex As Exception
                Throw New ArgumentException(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same rendering as clsBitArrayContainer.ToString: one True or False per bit,
        ''' concatenated.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim toRetuenString As String = String.Empty
            For i As Integer = 0 To _aBitArray.Length() - 1
                Dim testBit As Boolean = _aBitArray.Get(i)
                toRetuenString &= _aBitArray.Get(i).ToString()
            Next

            Return toRetuenString
        End Function

    End Class
End Namespace
