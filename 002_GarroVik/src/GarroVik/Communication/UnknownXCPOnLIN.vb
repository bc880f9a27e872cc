' Describes a LIN-attached XCP control box whose concrete model is not yet identified, building on
' the XCP behaviour of ControlBoxXCP. The constructors chain so that the base class is set up
' first, then the supported-device tables are rebuilt: a product type to variant to display list,
' a device to product-info map flattened from it, and an identifier-to-device map used for
' autodetection. The slave-address constructors additionally store the send and receive addresses
' in the version info. InitSerialInterface prepares the port with this device's baud rate and
' timeouts before communication starts.
Option Explicit On

Imports System.ComponentModel
Imports Lipowsky.LIN.Devices
Imports Garrovik.Communication.IControlBox

Namespace Garrovik.Communication
<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class UnknownXCPOnLIN
    Inherits ControlBoxXCP
    Implements IMultiDeviceControlbox
    ''' <summary>
    ''' LIN device
    ''' </summary>
    Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.UnknownXCPOnLIN
    ''' <summary>
    ''' These shared values are read inside the constructor chain, before the instance exists, to
    ''' supply the device class and default device type to the base constructor.
    ''' </summary>
    Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.XCPOnLINDevices

#Region "Constructor"
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
        ' Used when no slave address is known, so the version info keeps whatever the base
        ' constructor set.
        Me.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, "Unknown")
    End Sub
    Protected Sub New(ByVal oSerialInterfaceInstance As Garrovik.Communication.IPortWrapper, ByVal oCBType As Communication.EnumDevice, ByVal sCBName As String)
        ' The base constructor runs before any table below is assigned, so each table assigned
        ' afterwards replaces anything the base class placed there.
        MyBase.New(UnknownXCPOnLIN.C_DEVICECLASS_TYPE, oCBType, sCBName)
        Me.oSerial = oSerialInterfaceInstance
        Dim inVariants As New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))
        '' supported devices: enumeration of devices with the same product line, fw platform and variant of software
        SupportedDeviceTypeDeviceVariantDisplayNames = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay)))
        inVariants = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))
        ' Only the STANDARD variant is listed, holding LOGICdrive2_0 with its identifier used for
        ' both display names.
        inVariants.Add(enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)({New SDeviceDisplay(EnumDevice.LOGICdrive2_0, LOGICDrive2_0.C_CONTROLBOX_IDENTIFIER, LOGICDrive2_0.C_CONTROLBOX_IDENTIFIER)}))
        SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.LOGICDRIVE2_0, inVariants)

        SupportedCBType2ProdInfo = New Dictionary(Of EnumDevice, SProduct)
        ' Flattens the nested table: the first time a device type is seen it gets an SProduct with
        ' the current product type and an empty variant list, and every variant it appears under
        ' is then appended. Here LOGICdrive2_0 appears once under STANDARD, giving LOGICdrive2_0 →
        ' (LOGICDRIVE2_0, [STANDARD]); if one device were listed under two product types, the
        ' first type reached would be kept.
        For Each inType As KeyValuePair(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))) In SupportedDeviceTypeDeviceVariantDisplayNames
            For Each inVariant As KeyValuePair(Of enInternalProductVariant, List(Of SDeviceDisplay)) In inType.Value
                For Each inDevice As SDeviceDisplay In inVariant.Value
                    If SupportedCBType2ProdInfo.ContainsKey(inDevice.DeviceType) = False Then
                        SupportedCBType2ProdInfo.Add(inDevice.DeviceType, New SProduct(inType.Key, New List(Of enInternalProductVariant)))
                    End If
                    If SupportedCBType2ProdInfo.ContainsKey(inDevice.DeviceType) Then
                        SupportedCBType2ProdInfo(inDevice.DeviceType).ProductVariants.Add(inVariant.Key)
                    End If
                Next
            Next
        Next

        '' used for autodetection
        SupportedDeviceNameEnums = New Dictionary(Of String, EnumDevice)
        ''KEEP IN SYNC TO CONFIG COLLECTION
        If SupportedDeviceNameEnums.ContainsKey(LOGICDrive2_0.C_CONTROLBOX_IDENTIFIER) = False Then
            ' Autodetection looks up a reported identifier string here to resolve it to
            ' LOGICdrive2_0.
            SupportedDeviceNameEnums.Add(LOGICDrive2_0.C_CONTROLBOX_IDENTIFIER, EnumDevice.LOGICdrive2_0)
        End If

        ''remove unknown if it was automatically added by device product infos on base class.
        ''otherwise autodetection will always detect unknown
        If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.NotDefined) Then SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.NotDefined)
        If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.UNKNOWN) Then SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.UNKNOWN)

    End Sub
    ''' <param name="oCBType">EnumDevice-Value: Device TYPE (!)</param>
    Protected Sub New(ByVal oSerialInterfaceInstance As Garrovik.Communication.IPortWrapper, ByVal aSlaveAdress() As Byte, ByVal oCBType As Communication.EnumDevice, ByVal sCBName As String)
        ' Runs the full table setup first, so the address handling below only adds to a completed
        ' object.
        Me.New(oSerialInterfaceInstance, oCBType, sCBName)
        Dim inNew As New IControlBox.StructVersionInfo(True)
        ' The address array must hold at least four bytes: bytes 0–1 become the send address and
        ' bytes 2–3 the receive address, e.g. {&H10, &H20, &H30, &H40} gives send {&H10, &H20} and
        ' receive {&H30, &H40}; a shorter array throws IndexOutOfRangeException.
        inNew.SendAddress = {aSlaveAdress(0), aSlaveAdress(1)}
        inNew.ReceiveAddress = {aSlaveAdress(2), aSlaveAdress(3)}
        ' The structure is filled completely before being assigned, so the property receives both
        ' addresses in one step.
        ControlboxVersionInfo = inNew
    End Sub
    Public Sub New(ByVal oSerialInterfaceInstance As Garrovik.Communication.IPortWrapper, ByVal aSlaveAdress() As Byte)
        Me.New(oSerialInterfaceInstance, aSlaveAdress, C_CONTROLBOX_ENUM, "Unknown")
    End Sub
#End Region
#Region "Properties"
    Public Shared ReadOnly Property SupportedDevices() As List(Of IControlBox.SDeviceClassification)
        Get
            ' A new single-entry list is built on each call, so callers that modify the result do
            ' not affect later calls.
            Return New List(Of IControlBox.SDeviceClassification)({New IControlBox.SDeviceClassification(EnumDeviceClass.XCPOnLINDevices, enInternalProductType.LOGICDRIVE2_0, EnumDevice.LOGICdrive2_0, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, True)})

        End Get
    End Property
    Public Overrides ReadOnly Property SupportedBootloader() As EnumBootloaderClass
        Get
            ' Delegates to the shared property so the bootloader class can also be queried without
            ' creating an instance.
            Return UnknownXCPOnLIN.SupportedBootloaderStatic
        End Get
    End Property
    Public Overloads Shared ReadOnly Property SupportedBootloaderStatic() As EnumBootloaderClass
        Get
            Return EnumBootloaderClass.LD_LIN__R8C_STM32_FM4_STM8
        End Get
    End Property

#End Region
#Region "Interface"
    Public Overrides Function InitSerialInterface() As Integer
        ' Passes this instance's port and timeouts to the shared overload, so the defaults of 100
        ' are not used on this path.
        Return InitSerialInterface(oSerial, iTimeoutRead, iTimeoutWrite)
    End Function
#End Region
#Region "FRIEND Interface"


#End Region
#Region "Shared functions"
    ''' <summary>
    ''' Set COM port parameters depending on the specification of the devices to be conected.
    ''' </summary>
    ''' <returns>integer: 0 -> OK</returns>
    Private Overloads Shared Function InitSerialInterface(ByVal oSerialPort As IPortWrapper, Optional ByVal iReadTimeout As Integer = 100, Optional ByVal iWriteTimeout As Integer = 100) As Integer
        ' Any exception while clearing buffers or setting port properties returns -10 and stops
        ' the remaining settings; success returns 0.
        Try
            With oSerialPort
                ' Clearing both buffers first keeps bytes left over from earlier traffic from
                ' being read as replies under the new settings.
                .DiscardOutBuffer()
                .DiscardInBuffer()
                ''BaudRate used only when no auto configuration is available
                .BaudRate = 115200
                .ReadTimeout = iReadTimeout
                .WriteTimeout = iWriteTimeout
            End With
        Catch ex As Exception
            Return -10
        End Try
        Return 0
    End Function


#End Region
#Region "Overrides"
    Friend Overrides Function ReadRawXCPPacket(ByRef aPacketToReceiveBuf() As Byte) As Integer

    End Function
    Friend Overrides Function TransferData(ByRef aDataToSend() As Byte, ByVal iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer, ByVal intBurstCount As Integer) As Integer

    End Function
    Public Function Search4Slaves(ByRef lbSlaveList As List(Of Byte()), ByRef oResult As IMultiDeviceControlbox.EnumCANError) As Integer Implements IMultiDeviceControlbox.Search4Slaves

    End Function
    Friend Overrides Function UnlockProtectedRessource(ByVal ERessourceToUnlock As EnumRESOURCES) As Integer

    End Function
#End Region
End Class
End Namespace
