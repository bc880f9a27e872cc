' Holds a four-byte firmware identity split into product variant, internal product type, platform
' type, product line and a spare nibble, and converts it between eight-character hex text, raw
' bytes and these fields. Both parsing constructors feed ParseFirmwareIdentity, which sets Invalid
' when input cannot be read; ToByteArray packs the fields back in the same layout, and ToHexString
' and ToString render those bytes.
Imports GarroVik.Communication

Namespace GarroVik.Communication
Public Structure SFirmwareIdentity

    Public Const C_FIRMWARE_IDENTITY_SIZE As Integer = 4

    ''' <summary>
    ''' True after a failed parse or wrong text length; ToByteArray then gives four zero bytes and
    ''' ToHexString eight zeros.
    ''' </summary>
    Public Invalid As Boolean
    Public ProductVariant As enInternalProductVariant
    Public InternalProductType As enInternalProductType
    Public FirmwarePlatformType As Communication.EnumFWPlatformType
    Public ProductLine As Communication.EnumProductLine
    Public UnusedData As Byte ' Byte to extend firmware identity

    ''' <param name="sFirmwareIdentity">REAL HexString! e.g. 1000C226 or 1018CA24</param>
    Public Sub New(sFirmwareIdentity As String)
        ' Exactly eight characters are parsed, two per byte from the left, so 1018CA24 yields
        ' 0x10, 0x18, 0xCA, 0x24; any other length marks the identity invalid.
        If sFirmwareIdentity.Length = C_FIRMWARE_IDENTITY_SIZE * 2 Then
            Dim btar(C_FIRMWARE_IDENTITY_SIZE - 1) As Byte
            For i = 0 To C_FIRMWARE_IDENTITY_SIZE - 1
                btar(i) = CByte(Val("&h" + sFirmwareIdentity.Substring(i * 2, 2)))
            Next
            ParseFirmwareIdentity(btar)
        Else
            Invalid = True
        End If
    End Sub

    Public Sub New(btar As Byte())
        ParseFirmwareIdentity(btar)
    End Sub

    ''' <summary>
    ''' Values are stored unmasked; ToByteArray later keeps only the low four bits of variant,
    ''' product line and spare data.
    ''' </summary>
    Public Sub New(oProductVariant As enInternalProductVariant, oInternalProductType As enInternalProductType, oFirmwarePlatformType As Communication.EnumFWPlatformType, oProductLine As Communication.EnumProductLine, iUnused4BitData As Byte)
        ProductVariant = oProductVariant
        InternalProductType = oInternalProductType
        FirmwarePlatformType = oFirmwarePlatformType
        ProductLine = oProductLine
        UnusedData = iUnused4BitData
        Invalid = False
    End Sub

    ''' <summary>
    ''' Returns the name of the internal product variant (e.g.: for UV11-40-M3 it returns "M3")
    ''' </summary>
    Public ReadOnly Property ProductVariantAsString() As String
        Get
            Dim sResult As String = "NOT DEFINED: " + ProductVariant.ToString
            ' An unlisted variant keeps the NOT DEFINED text with its enum name; otherwise the
            ' last register entry with a matching variant supplies the name.
            If clsProductVariant.GetProductVariant(InternalProductType).Contains(ProductVariant) = True Then
                Dim vars As List(Of clsProductVariant.SProductVariant) = clsProductVariant.GetProductVariantRegister(InternalProductType)
                For Each var In vars
                    If var.ProductVariant = ProductVariant Then
                        sResult = var.Name
                    End If
                Next
            End If
            Return sResult
        End Get
    End Property

    Private Sub ParseFirmwareIdentity(btar As Byte())
        Try
            Dim oProductLine As Communication.EnumProductLine = CType(btar(3) And &HF, Communication.EnumProductLine)
            Dim oFirmwarePlatformType As Communication.EnumFWPlatformType = CType(btar(2), Communication.EnumFWPlatformType)
            Dim oInternalProductType As enInternalProductType = CType((CInt(btar(0)) >> 4) + (CInt(btar(1)) << 4), enInternalProductType)
            Dim oProductVariant As enInternalProductVariant = CType(btar(0) And &HF, enInternalProductVariant)
            Dim iExtraData As Byte = (btar(3) And &HF0) >> 4
            'Assign if no exception thrown
            ProductVariant = oProductVariant
            InternalProductType = oInternalProductType
            FirmwarePlatformType = oFirmwarePlatformType
            ProductLine = oProductLine
            UnusedData = iExtraData
            Invalid = False
        Catch ex As Exception
            Invalid = True
        End Try
    End Sub

    ''' <param name="sHexString">SIL: e.g. BA001020, if iByteLength is specified (e.g. 4): If Length should be zero: Take 0 as value. </param>
    Public Shared Function CheckHexString(sHexString As String, Optional iByteLength As Integer = -1) As Boolean
        Const cHexCharacters As String = "0123456789ABCDEF"
        Dim bResult As Boolean = False
        ' A negative iByteLength skips the length check; otherwise it is compared with the
        ' character count, so BA001020 passes with 8 but fails with 4, and an empty string with no
        ' length passes.
        If (iByteLength < 0) Or (sHexString.Length = iByteLength) Then ' CHECK LENGTH
            bResult = True
            For i As Integer = 0 To sHexString.Length - 1
                If Not cHexCharacters.ToUpper.Contains(CStr(sHexString.Chars(i)).ToUpper) Then
                    bResult = False
                End If
                If Not bResult Then Exit For
            Next
        Else
            bResult = False
        End If
        Return bResult
    End Function

    Public Function ToByteArray() As Byte()
        Dim data(SFirmwareIdentity.C_FIRMWARE_IDENTITY_SIZE - 1) As Byte
        If Not Invalid Then
            ' Reverses the parse: type 0x181 with variant 0 gives byte 0 as 0x10 and byte 1 as
            ' 0x18.
            data(0) = (ProductVariant And &HF) + ((InternalProductType And &HF) << 4)
            data(1) = InternalProductType >> 4
            data(2) = FirmwarePlatformType
            data(3) = (ProductLine And &HF) + ((UnusedData And &HF) << 4)
        End If
        Return data
    End Function

    ''' <remarks>Returns "REAL" HexString! -> 1018CA24</remarks>
    Public Function ToHexString() As String
        If Not Invalid Then
            Try
                Return System.BitConverter.ToString(ToByteArray).Replace("-", "")
            Catch ex As Exception
                ' Marks this instance invalid so later calls take the zero branch directly.
                Invalid = True
                Return "".PadLeft(SFirmwareIdentity.C_FIRMWARE_IDENTITY_SIZE * 2, "0"c)
            End Try
        Else
            Return "".PadLeft(SFirmwareIdentity.C_FIRMWARE_IDENTITY_SIZE * 2, "0"c)
        End If
    End Function

    Public Overrides Function ToString() As String
        Return ToHexString()
    End Function
End Structure
End Namespace
