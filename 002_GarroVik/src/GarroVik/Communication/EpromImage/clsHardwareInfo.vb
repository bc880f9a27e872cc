#Region " using "

Imports System

Imports GarroVik.Communication
#End Region

Namespace GarroVik.Communication.EpromImage
    Public Class clsHardwareInfo

        ''' <summary>
        ''' MagicNumber enumeration to identify the series the payload belongs to 
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum enMagicNumber As Integer
            STANDARD = &H102
            COMPACT = &H101
            LOGICDRIVE1 = &HBABE
        End Enum

        ''' <summary>
        ''' FWParameterGroupType enumeration to execute the set of CurrentDiagParameter
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum enFWParameterGroupType As Integer
            FACTORY = 0
            [GLOBAL] = 1
            LCL = 2
        End Enum

        ''' <summary>
        ''' Default byte for padding to alignment. 
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum enPaddingByte As Byte
            BYTE_00 = &H0
            BYTE_A5 = &HA5
            BYTE_FF = &HFF
        End Enum
        ''' <summary>
        ''' AlignmentModel enumeration to pad the payload for transmission at entry to model  
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum enAlignmentModel As Integer
            LINEAR = 0
        End Enum

        Public Property DeviceType As EnumDevice
        Public Property MagicNumber As enMagicNumber
        Public Property UseAlignment As Boolean
        Public Property AlignmentModel As enAlignmentModel
        Public Property AlignmentLimit As Integer
        Public Property PaddingByte As Byte

        Public Property Endian As IControlBox.EnumEndian
        Public Property PointerLength As Integer
        Public Property MaxEpromImageSize As Integer
        Public Property UseFixedEpromImageSize As Boolean
        ''' <summary>
        ''' Return present HwId Info
        ''' </summary>
        ''' <value>Present HwId Info</value>
        ''' <returns>The Identity object based on the present HwId information</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FirmwareIdentity As SFirmwareIdentity
            Get
                ' Collect all relevant information from the available ressources
                Dim SetByte As Byte = &H0
                ' The identity is rebuilt from DeviceType on every read; nothing is cached.
                Dim Prod As IControlBox.SProduct = ControlBox.GetSupportedProduct(DeviceType) ' Get Product Structure

                Dim FwProductVariant As enInternalProductVariant = enInternalProductVariant.STANDARD
                Dim FwProductType As enInternalProductType = enInternalProductType.UNKNOWN
                Dim FwPlatformType As EnumFWPlatformType = EnumFWPlatformType.UNKNOWN
                Dim FwProductLine As EnumProductLine = EnumProductLine.UNKNOWN

                ' Bit 0 is set only with exactly one variant. With none or several, the variant
                ' stays STANDARD and the bit stays clear.
                If (Prod.ProductVariants.Count = 1) Then
                    'this code will be only executed if one Product Variant is defined only
                    FwProductVariant = Prod.ProductVariants.Item(0)

                    ' Set "IsSpecified" Flag
                    SetByte = SetByte Or &H1 ' set the first bit
                End If

                FwProductType = Prod.InternalProductType
                FwPlatformType = Prod.FWPlatformType
                FwProductLine = Prod.ProductLine

                ' Define if value is specified in our model (TRUE) or if default is used (FALSE)
                SetByte = SetByte Or Convert.ToByte(Not (CInt(FwProductType) = 0)) << 1 'Bit2 of IdetityField
                ' Convert.ToByte(True) is 1 and the shift binds tighter than Or, so the three
                ' flags are &H02, &H04 and &H08. Example: one variant, a known product type and
                ' line and an unknown platform give &H0B.
                SetByte = SetByte Or Convert.ToByte(Not (CInt(FwPlatformType) = 0)) << 2 'Bit3 of IdetityField
                SetByte = SetByte Or Convert.ToByte(Not (CInt(FwProductLine) = 0)) << 3 'Bit4 of IdetityField

                Return New SFirmwareIdentity(FwProductVariant, FwProductType, FwPlatformType, FwProductLine, SetByte)
            End Get

        End Property

        Public Sub New()

            DeviceType = EnumDevice.Unknown
            MagicNumber = enMagicNumber.STANDARD
            ' With UseAlignment False and AlignmentLimit 0, no alignment padding applies by
            ' default.
            UseAlignment = False                 'Default: Disabled
            AlignmentModel = enAlignmentModel.LINEAR
            AlignmentLimit = 0                   'Default: 0 => Disabeld 
            ' PaddingByte is a plain Byte, so any value can be set later; the private enum only
            ' supplies this default.
            PaddingByte = enPaddingByte.BYTE_00
            Endian = IControlBox.EnumEndian.LittleEndian
            PointerLength = 2
            MaxEpromImageSize = 1024
            UseFixedEpromImageSize = True
        End Sub
        ''' <summary>
        ''' iPaddingBytes must not be negative, and 0 gives an empty array. Example: 3 with
        ''' PaddingByte &amp;HFF gives FF FF FF.
        ''' </summary>
        Public Function getPaddingBytes(ByVal iPaddingBytes As Integer) As Byte()
            Dim bytes As Byte() = New Byte((iPaddingBytes - 1)) {}
            For index As Integer = 0 To iPaddingBytes - 1
                bytes(index) = PaddingByte
            Next
            Return bytes
        End Function
    End Class
End Namespace
