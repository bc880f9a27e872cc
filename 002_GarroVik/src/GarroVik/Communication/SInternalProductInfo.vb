' Parses and rebuilds an 8-byte internal product information record that is carried as 16 hex
' characters. The constructor validates the string and slices it into its fields: product type and
' variant, PCB revision, unused bytes, the PWM and multifunction channel digits, and a flag byte.
' Each piece goes through the matching property setter. ToHexString reassembles the same layout
' from the stored values, and ToByteArray turns that text into bytes. The 12-bit type and the
' 4-bit variant share the first two bytes: byte 0 holds type bits 0-7, and byte 1 holds the
' variant in its high nibble and type bits 8-11 in its low nibble.
Option Strict On
Option Explicit On
Option Infer On

Namespace Garrovik.Communication

Public Structure SInternalProductInfo

#Region "Constants"

    ''' <summary>
    ''' Record length in bytes; the constructor requires twice this many hex characters, 16.
    ''' </summary>
    Public Const C_INTERNAL_PRODUCT_INFO_SIZE As Integer = 8
    Public Const C_INTERNAL_OLD_PRODUCT_TYPE_SIZE As Integer = 2

    'internal Product ID schema
    Public Const C_INTERNAL_PRODUCT_TYPE_BITSIZE As Integer = 12
    Public Const C_INTERNAL_PRODUCT_VARIANT_BITSIZE As Integer = 4
    Public Const C_INTERNAL_PRODUCT_TYPE_PRODUCT_VARIANT_SIZE As Integer = C_INTERNAL_OLD_PRODUCT_TYPE_SIZE
    ''' <summary>
    ''' Evaluates to 1, so the variant getter returns exactly one hex digit.
    ''' </summary>
    Public Const C_INTERNAL_PRODUCT_VARIANT_NIBBLES As Integer = C_INTERNAL_PRODUCT_VARIANT_BITSIZE \ 4 'A Nibble represents 4 Bits
    Public Const C_INTERNAL_PRODUCT_TYPE_NIBBLES As Integer = C_INTERNAL_PRODUCT_TYPE_BITSIZE \ 4 'A Nibble represents 4 Bits

    Public Const C_INTERNAL_PCB_HARDWARE_REVISION_SIZE As Integer = 1


    'schema
    'Byte \ Bit    0    1     2     3     4    5     6     7  [Bit]
    '0       Type first                          |   Type second
    '1       PCB Hardware Revision
    '2       Unused Data               | LC   Sens Res  Res
    '3       Unused Data
    '5       Unused Data
    '6       Multifunctonal channels | PWM channels
    '7                    MF Data                      |  LC    Sens Res   Res


    Public Const C_INTERNAL_UNUSED_DATA_SIZE As Integer = 3
    ''' <summary>
    ''' Used as a character count: the PWM and MF channel values each take one hex digit of byte 6.
    ''' </summary>
    Public Const C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE As Integer = 1
    Public Const C_INTERNAL_LCDATA_BITSIZE As Integer = 1
    Public Const C_INTERNAL_SENSOR_BITSIZE As Integer = 1
    ''' <summary>
    ''' Six bits sit above the LC and sensor bits of byte 7, which is why ReservedDataHex caps its
    ''' value at 63.
    ''' </summary>
    Public Const C_INTERNAL_RESERVED_DATA_BITSIZE As Integer = 6
    Public Const C_INTERNAL_LCDATA_SENSOR_RESERVEDDATA_SIZE As Integer = 1

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Layout by character: 0-3 type and variant, 4-5 PCB revision, 6-11 unused bytes, 12 PWM, 13
    ''' MF, 14-15 flag byte. Every slice goes through the public property setters, so their checks
    ''' apply during construction too.
    ''' </summary>
    Public Sub New(sProductInfoHex As String)
        Try
            ' Requires exactly 16 hex digits. A Nothing argument fails on the length read and ends
            ' in the Catch below, which marks the record invalid.
            Me.Invalid = Not checkHexString(sProductInfoHex, C_INTERNAL_PRODUCT_INFO_SIZE * 2)

            If Not Me.Invalid Then
                Dim slice_InternalProductID As String = sProductInfoHex.Substring(0, C_INTERNAL_PRODUCT_TYPE_PRODUCT_VARIANT_SIZE * 2).ToUpper()


                ' For input starting "5AC3", the value &H5AC3 gives (3 << 8) + &H5A = &H35A, which
                ' is passed on as "35A".
                Me.InternalProductTypeHex = Hex(((CInt(Val("&h" & slice_InternalProductID)) And &HF) << 8) + ((CInt(Val("&h" & slice_InternalProductID)) And &HFF00) >> 8))
                ' The high nibble of byte 1 is the variant: &H5AC3 And &HF0 is &HC0, shifted down
                ' to &HC.
                Me.ProductVariantHex = Hex((CInt(Val("&h" & slice_InternalProductID)) And &HF0) >> C_INTERNAL_PRODUCT_VARIANT_BITSIZE)
                ' Byte 2, characters 4-5.
                Me.PCBRevisionHex = sProductInfoHex.Substring(C_INTERNAL_PRODUCT_TYPE_PRODUCT_VARIANT_SIZE * 2, C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2).ToUpper
                ' Bytes 3-5, characters 6-11, kept as text.
                Me.UnusedDataHex = sProductInfoHex.Substring(C_INTERNAL_PRODUCT_TYPE_PRODUCT_VARIANT_SIZE * 2 + C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2, C_INTERNAL_UNUSED_DATA_SIZE * 2).ToUpper
                ' Offset 12 is the first hex digit of byte 6, read as the PWM channel digit.
                Me.PWMChannelsHex = sProductInfoHex.Substring(C_INTERNAL_PRODUCT_TYPE_BITSIZE, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE).ToUpper
                ' Offset 13 is the second digit of byte 6.
                Me.MFChannelsHex = sProductInfoHex.Substring(C_INTERNAL_PRODUCT_TYPE_PRODUCT_VARIANT_SIZE * 2 + C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2 + C_INTERNAL_UNUSED_DATA_SIZE * 2 + C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE).ToUpper
                ' Byte 7 holds the flags: bit 0 LC data, bit 1 sensor, bits 2-7 reserved. For
                ' "0B", LC and sensor are both set and the reserved value is (&H0B And &HFC) >> 2
                ' = 2.
                Dim slice_LCDataSensorReserved As String = sProductInfoHex.Substring(C_INTERNAL_PRODUCT_TYPE_PRODUCT_VARIANT_SIZE * 2 + C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2 + C_INTERNAL_UNUSED_DATA_SIZE * 2 + C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE * 2, C_INTERNAL_LCDATA_SENSOR_RESERVEDDATA_SIZE * 2).ToUpper
                Me.LCDataAllowed = CBool(CInt(Val("&h" & slice_LCDataSensorReserved)) And &H1)
                Me.SensorEnabled = CBool((CInt(Val("&h" & slice_LCDataSensorReserved)) And &H2) >> 1)
                Me.ReservedDataHex = Hex((CInt(Val("&h" & slice_LCDataSensorReserved)) And &HFC) >> 2)
            End If

        Catch ex As Exception
            ' Any exception from slicing or conversion marks the whole record invalid; fields
            ' already assigned keep their values.
            Me.Invalid = True
        End Try

    End Sub

#End Region

#Region "Property Value Declarations"

#Region "Invalid"

    ''' <summary>
    ''' Written by the constructor and by every hex-string setter, each one overwriting the last
    ''' result, so after construction it reflects the last check that ran. While it is set,
    ''' ToHexString and ToByteArray return zeros.
    ''' </summary>
    Public Invalid As Boolean

#End Region

#Region "InternalProductType"

    Private _InternalProductType As enInternalProductType
    ''' <summary>
    ''' Set directly with no range check; ToHexString writes only the low 12 bits.
    ''' </summary>
    Public Property InternalProductType As enInternalProductType
        Get
            Return _InternalProductType
        End Get
        Set(value As enInternalProductType)
            _InternalProductType = value
        End Set
    End Property


    'Little Endian
    Public Property InternalProductTypeHexLittleEndian As String
        Get
            Try
                Return Me.InternalProductTypeHex.Substring(2, 2) & Me.InternalProductTypeHex.Substring(0, 2)

            Catch ex As Exception
                Return "".PadLeft(4, "0"c).ToUpper
            End Try

        End Get
        Set(value As String)
            ' Needs at least four characters, or Substring throws out of the setter. Only the
            ' first four are used; they are swapped back ("5A03" becomes "035A") and validated by
            ' the big-endian setter.
            Me.InternalProductTypeHex = value.Substring(2, 2) & value.Substring(0, 2)
        End Set
    End Property

    'Big Endian
    Public Property InternalProductTypeHex As String
        Get
            'convert _InternalProductType to 2 Byte hex
            Dim result_InternalProductTypeHex As String

            ' On a little-endian machine BitConverter gives the low byte first, so the bytes are
            ' read in reverse. The array is cut to two bytes, so only the low 16 bits show: a
            ' stored &H234 returns "0234".
            Dim source_sArrHex As String = ""

            'get bytes from integer data type
            Dim temp_bArr As Byte() = BitConverter.GetBytes(CInt(Me._InternalProductType))

            'copy bytes from source_sArrHex (including leading 0x00)
            ReDim Preserve temp_bArr(C_INTERNAL_OLD_PRODUCT_TYPE_SIZE - 1)

            Try
                For i_hp = temp_bArr.Length - 1 To 0 Step -1
                    source_sArrHex = source_sArrHex + Format(temp_bArr(i_hp), "X2")
                Next

                result_InternalProductTypeHex = source_sArrHex.PadLeft(4, "0"c).ToUpper


            Catch ex As Exception
                result_InternalProductTypeHex = "".PadLeft(4, "0"c).ToUpper
            End Try

            'return
            Return result_InternalProductTypeHex

        End Get

        Set(value As String)
            ' Accepts up to four hex characters, padded on the left. "234" becomes "0234" and is
            ' stored as &H234, which the getter turns back into "0234".
            Me.Invalid = Not checkHexString(value)
            ' Values above &HFFFF set Invalid and leave the stored type unchanged.
            If Not Me.Invalid Then Me.Invalid = CInt(Val("&h" & value)) > 65535

            If Not Me.Invalid Then
                Try
                    value = value.PadLeft(4, "0"c)

                    'convert to integer value
                    Me._InternalProductType = CType(CInt(Val("&h" & value)), enInternalProductType)

                Catch ex As Exception
                    Me.Invalid = True
                End Try
            End If

        End Set
    End Property
#End Region

#Region "ProductVariant"

    Private _ProductVariant As enInternalProductVariant
    ''' <summary>
    ''' No range check here; keep the value within 0-15, because ToHexString shifts it into the high
    ''' nibble of byte 1.
    ''' </summary>
    Public Property ProductVariant As enInternalProductVariant
        Get
            Return _ProductVariant
        End Get
        Set(value As enInternalProductVariant)
            _ProductVariant = value
        End Set
    End Property

    'Big Endian
    Public Property ProductVariantHex As String
        Get
            'convert _ProductVariant to 1 Byte hex
            Dim result_sVariantHex As String

            ' The integer's bytes are cut to the first one (the lowest on a little-endian
            ' machine), formatted as two digits and trimmed to the last digit. A variant of &HC
            ' therefore reads "0C" and then "C".
            Dim source_sArrHex As String = ""

            'get bytes from integer data type
            Dim temp_bArr As Byte() = BitConverter.GetBytes(CInt(Me._ProductVariant))

            'copy bytes from source_sArrHex (including leading 0x00)
            ReDim Preserve temp_bArr(C_INTERNAL_PRODUCT_VARIANT_NIBBLES - 1)

            Try
                For i_VARIANT = 0 To temp_bArr.Length - 1
                    source_sArrHex = source_sArrHex + Format(temp_bArr(i_VARIANT), "X2")
                Next

                If source_sArrHex.Length > 1 Then
                    source_sArrHex = source_sArrHex.Substring(source_sArrHex.Length - 1, 1)
                End If

                result_sVariantHex = source_sArrHex.PadLeft(C_INTERNAL_PRODUCT_VARIANT_NIBBLES, "0"c).ToUpper

            Catch ex As Exception
                result_sVariantHex = "".PadLeft(C_INTERNAL_PRODUCT_VARIANT_NIBBLES, "0"c).ToUpper
            End Try

            'return
            Return result_sVariantHex

        End Get

        Set(value As String)
            Me.Invalid = Not checkHexString(value)
            ' Only a single-nibble value, 0-15, is accepted.
            If Not Me.Invalid Then Me.Invalid = CInt(Val("&h" & value)) > 15

            If Not Me.Invalid Then
                Try
                    Me._ProductVariant = CType(CInt(Val("&h" & value)), enInternalProductVariant)

                Catch ex As Exception
                    Me.Invalid = True
                End Try
            End If

        End Set
    End Property
#End Region

#Region "PCBRevision"

    Private _PCBRevisionHex As String
    Public Property PCBRevisionHex As String
        Get
            ' A default structure holds Nothing here; the getter stores and returns "00" instead.
            If Me._PCBRevisionHex Is Nothing Then Me._PCBRevisionHex = "".PadLeft(C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2, "0"c)
            Return Me._PCBRevisionHex
        End Get

        Set(value As String)
            ' Only exactly two hex digits pass the check; the stored copy is upper-cased.
            Me.Invalid = Not checkHexString(value, C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2)

            If Not Me.Invalid Then
                Try
                    value = value.PadLeft(C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2, "0"c)
                    Me._PCBRevisionHex = value.Substring(value.Length - (C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2), C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2).ToUpper

                Catch ex As Exception
                    Me.Invalid = True
                End Try
            End If

        End Set
    End Property

#End Region

#Region "UnusedData"

    Private _UnusedDataHex As String
    Public Property UnusedDataHex As String
        Get
            If Me._UnusedDataHex Is Nothing Then Me._UnusedDataHex = "".PadLeft(C_INTERNAL_UNUSED_DATA_SIZE * 2, "0"c)
            Return Me._UnusedDataHex
        End Get

        Set(value As String)
            ' Exactly six hex digits, covering bytes 3-5.
            Me.Invalid = Not checkHexString(value, C_INTERNAL_UNUSED_DATA_SIZE * 2)

            If Not Me.Invalid Then
                Try
                    value = value.PadLeft(C_INTERNAL_UNUSED_DATA_SIZE * 2, "0"c)
                    Me._UnusedDataHex = value.Substring(value.Length - (C_INTERNAL_UNUSED_DATA_SIZE * 2), C_INTERNAL_UNUSED_DATA_SIZE * 2).ToUpper

                Catch ex As Exception
                    Me.Invalid = True

                End Try
            End If

        End Set
    End Property

#End Region

#Region "PWMChannels"

    Private _PWMChannelsHex As String
    Public Property PWMChannelsHex As String
        Get
            If Me._PWMChannelsHex Is Nothing Then Me._PWMChannelsHex = "".PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, "0"c)
            Return Me._PWMChannelsHex
        End Get

        Set(value As String)
            ' Exactly one hex digit; MFChannelsHex below follows the same rule.
            Me.Invalid = Not checkHexString(value, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE)

            If Not Me.Invalid Then
                Try
                    value = value.PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, "0"c)
                    Me._PWMChannelsHex = value.Substring(value.Length - C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE).ToUpper

                Catch ex As Exception
                    Me.Invalid = True
                End Try
            End If

        End Set
    End Property

#End Region

#Region "MFChannels"

    Private _MFChannelsHex As String
    Public Property MFChannelsHex As String
        Get
            If Me._MFChannelsHex Is Nothing Then Me._MFChannelsHex = "".PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, "0"c)
            Return Me._MFChannelsHex
        End Get

        Set(value As String)
            Me.Invalid = Not checkHexString(value, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE)

            If Not Me.Invalid Then
                Try
                    value = value.PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, "0"c)
                    Me._MFChannelsHex = value.Substring(value.Length - C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE).ToUpper

                Catch ex As Exception
                    Me.Invalid = True
                End Try
            End If

        End Set
    End Property

#End Region

#Region "LCDataAllowed"

    Private _LCDataAllowed As Boolean
    Public Property LCDataAllowed As Boolean
        Get
            Return _LCDataAllowed
        End Get
        Set(value As Boolean)
            _LCDataAllowed = value
        End Set
    End Property

    Public Property LCDataAllowedHex As String
        Get
            ' Text form of the flag bit, "1" or "0"; SensorEnabledHex mirrors this for bit 1.
            Return CStr(IIf(Me._LCDataAllowed, "1", "0"))
        End Get

        Set(value As String)
            Me.Invalid = Not checkHexString(value)
            ' Any hex text whose value is 0 or 1 is accepted, so "01" also works; larger values
            ' set Invalid.
            If Not Me.Invalid Then Me.Invalid = CInt(Val("&h" & value)) > 1

            If Not Me.Invalid Then
                Me._LCDataAllowed = Val("&h" & value) <> 0
            End If
        End Set
    End Property

#End Region

#Region "SensorEnabled"

    Private _SensorEnabled As Boolean
    Public Property SensorEnabled As Boolean
        Get
            Return _SensorEnabled
        End Get
        Set(value As Boolean)
            _SensorEnabled = value
        End Set
    End Property

    Public Property SensorEnabledHex As String
        Get
            Return CStr(IIf(Me._SensorEnabled, "1", "0"))
        End Get

        Set(value As String)
            Me.Invalid = Not checkHexString(value)
            If Not Me.Invalid Then Me.Invalid = CInt(Val("&h" & value)) > 1

            If Not Me.Invalid Then
                Me._SensorEnabled = Val("&h" & value) <> 0
            End If
        End Set
    End Property

#End Region

#Region "ReservedData"

    Private _ReservedDataHex As String
    Public Property ReservedDataHex As String
        Get
            If Me._ReservedDataHex Is Nothing Then Me._ReservedDataHex = "".PadLeft(2, "0"c)
            Return Me._ReservedDataHex
        End Get

        Set(value As String)
            Me.Invalid = Not checkHexString(value)
            ' Six bits, so 0-63.
            If Not Me.Invalid Then Me.Invalid = CInt(Val("&h" & value)) > 63

            If Not Me.Invalid Then
                Try
                    ' Padded, then cut to the last two digits: "003F" is stored as "3F" and "5" as
                    ' "05".
                    value = value.PadLeft(2, "0"c)
                    Me._ReservedDataHex = value.Substring(value.Length - 2, 2).ToUpper

                Catch ex As Exception
                    Me.Invalid = True

                End Try
            End If

        End Set
    End Property

#End Region

#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns True only if every character is a hex digit, in either case. iByteLength is compared
    ''' with the string length, so it counts characters, not bytes; -1 skips the length check.
    ''' </summary>
    Public Shared Function checkHexString(sHexString As String,
                                          Optional iByteLength As Integer = -1) As Boolean
        Dim result As Boolean = False

        If iByteLength < 0 Or sHexString.Length = iByteLength Then
            result = True

            For c_hex As Integer = 0 To sHexString.Length - 1 Step 1
                If Not ("0123456789ABCDEF".ToUpper.Contains(CStr(sHexString(c_hex)).ToUpper)) Then
                    result = False
                End If

                If result = False Then
                    Exit For
                End If
            Next
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Eight bytes, one per pair of hex digits from ToHexString; an invalid record yields eight
    ''' zero bytes.
    ''' </summary>
    Public Function ToByteArray() As Byte()
        Dim result_bArr(C_INTERNAL_PRODUCT_INFO_SIZE - 1) As Byte

        If Me.Invalid = False Then
            For i_byte As Integer = 0 To C_INTERNAL_PRODUCT_INFO_SIZE - 1
                ' ToHexString is rebuilt on each pass; for "5AC3…", byte 0 is &H5A and byte 1 is
                ' &HC3.
                result_bArr(i_byte) = CByte(Val("&h" & Me.ToHexString.Substring(i_byte * 2, 2)))
            Next
        End If

        Return result_bArr
    End Function

    Public Function ToHexString() As String
        Dim result_sHex As String

        If Me.Invalid = False Then
            ' Bytes 0-1 reverse the constructor's split: type &H35A and variant &HC give (&H5A <<
            ' 8) + (&HC << 4) + &H3 = &H5AC3, written "5AC3".
            Try
                'Byte \ Bit    0    1     2     3     4    5     6     7  [Bit]
                '0       Type first                          |   Type second
                '1       PCB Hardware Revision
                '2       Unused Data               | LC   Sens Res  Res
                '3       Unused Data
                '5       Unused Data
                '6       Multifunctonal channels | PWM channels
                '7                    MF Data                      |  LC    Sens Res   Res
                Dim slice_productinfo_type As String = Hex((((CInt(Me.InternalProductType) And &HFF) << 8) + (CInt(Me.ProductVariant) << 4) + ((CInt(Me.InternalProductType) And &HF00) >> 8))).PadLeft(C_INTERNAL_PRODUCT_TYPE_PRODUCT_VARIANT_SIZE * 2, "0"c).ToUpper
                Dim slice_productinfo_PCB_Hardware_Revision As String = Me.PCBRevisionHex.PadLeft(C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2, "0"c).ToUpper
                Dim slice_productinfo_unused_data As String = Me.UnusedDataHex.PadLeft(C_INTERNAL_UNUSED_DATA_SIZE * 2, "0"c).ToUpper
                Dim slice_productinfo_pwm_channel As String = Me.PWMChannelsHex.PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, "0"c).ToUpper 'to MF_Data [MF_DATA_BYTE]
                Dim slice_productinfo_MF_channel As String = Me.MFChannelsHex.PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, "0"c).ToUpper 'to MF_Data [MF_DATA_BYTE]
                ' Rebuilds byte 7: reserved 2 with sensor on and LC on gives (2 << 2) + 2 + 1 =
                ' 11, written "0B".
                Dim slice_productinfo_MF_Data As String = Hex(CStr(((CInt(Val("&h" & Me.ReservedDataHex)) << 2) +
                                                                    CInt(IIf(Me.SensorEnabled, 2, 0)) +
                                                                    CInt(IIf(Me.LCDataAllowed, 1, 0))))).PadLeft(C_INTERNAL_LCDATA_SENSOR_RESERVEDDATA_SIZE * 2, "0"c).ToUpper

                ' Field widths 4+2+6+1+1+2 give the 16 characters the constructor expects,
                ' provided each field holds the width its setter enforces.
                result_sHex = slice_productinfo_type & slice_productinfo_PCB_Hardware_Revision & slice_productinfo_unused_data & slice_productinfo_pwm_channel & slice_productinfo_MF_channel & slice_productinfo_MF_Data

            Catch ex As Exception
                ' A failure while building also sets Invalid, so later calls return zeros until a
                ' hex setter accepts a value.
                Me.Invalid = True
                result_sHex = "".PadLeft(C_INTERNAL_PRODUCT_INFO_SIZE * 2, "0"c)
            End Try
        Else
            ' Invalid records render as 16 zeros whatever the stored fields hold.
            result_sHex = "".PadLeft(C_INTERNAL_PRODUCT_INFO_SIZE * 2, "0"c)
        End If

        Return result_sHex
    End Function

    ''' <summary>
    ''' Same text as ToHexString, so printing or concatenating the structure shows the record.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.ToHexString
    End Function

#End Region

End Structure

End Namespace
