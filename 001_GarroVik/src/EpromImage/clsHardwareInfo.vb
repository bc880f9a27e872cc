' Holds the memory layout settings used for an EEPROM image: byte order, alignment, image size and
' the byte used for padding, defaulting to little-endian, no alignment, 1024 bytes and zero
' padding. getPaddingBytes produces runs of the padding byte.
Imports Garrovik.ObjectData

Namespace EpromImage

    Public Class clsHardwareInfo
        Private intEndian As enEndian = enEndian.LITTLE_ENDIAN
        Private bUseAlignment As Boolean = False
        Private intEpromImageSize As Integer = 1024
        ''' <summary>
        ''' The default comes from the private enum, which also lists A5 and FF, but the property
        ''' accepts any byte.
        ''' </summary>
        Private btPaddingByte As Byte = enPaddingByte.BYTE_00

        Public Sub New()
            'Empty constructor
        End Sub

        Public Property Endian() As enEndian
            Get
                Return intEndian
            End Get
            Set(value As enEndian)
                intEndian = value
            End Set
        End Property

        Public Property UseAlignment As Boolean
            Get
                Return bUseAlignment
            End Get
            Set(value As Boolean)
                bUseAlignment = value
            End Set
        End Property

        Public Property AlignmentLimit As Integer = 0

        Public Property PaddingByte As Byte
            Get
                Return btPaddingByte
            End Get
            Set(value As Byte)
                btPaddingByte = value
            End Set
        End Property

        ''' <summary>
        ''' Returns iPaddingBytes copies of PaddingByte. Example: 3 with padding FF gives FF FF FF;
        ''' 0 gives an empty array because the upper bound is -1.
        ''' </summary>
        Public Function getPaddingBytes(iPaddingBytes As Integer) As Byte()
            Dim btarReturnBytes(iPaddingBytes - 1) As Byte
            Dim iByteIndex As Integer

            For iByteIndex = 0 To iPaddingBytes - 1
                btarReturnBytes(iByteIndex) = PaddingByte
            Next
            Return btarReturnBytes
        End Function

        Public Property EpromImageSize As Integer
            Get
                Return intEpromImageSize
            End Get
            Set(value As Integer)
                intEpromImageSize = value
            End Set
        End Property

        ''' <summary>
        ''' Named padding values; only BYTE_00 is used here, as the field default.
        ''' </summary>
        Private Enum enPaddingByte As Byte
            BYTE_00 = &H0
            BYTE_A5 = &HA5
            BYTE_FF = &HFF
        End Enum
    End Class

End Namespace
