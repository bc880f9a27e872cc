Option Strict On


Imports System.Threading

Namespace GarroVik.Communication

    ''' <summary>
    ''' Control of the HS-Touch box connected via serial line
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Class HSTOUCH
        Inherits UnknownDORTERIOControlUnit

        ''' <summary>
        ''' Same identifier as HSTOUCH2; only the EnumDevice value tells the two apart.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "HSTOUCH"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.HSTOUCH

        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.DORTERIOHandsetDevices

        Public Sub New(oSerialInterfaceInstance As IPortWrapper, bIsCANDevice As Boolean)
            MyBase.New(oSerialInterfaceInstance, Communication.EnumDeviceClass.DORTERIOHandsetDevices, HSTOUCH.C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            ' CAN when bIsCANDevice is True, otherwise UART.
            Dim busTypeVar As IControlBox.EnumBUSType = CType(IIf(bIsCANDevice, IControlBox.EnumBUSType.CAN, IControlBox.EnumBUSType.UART), IControlBox.EnumBUSType)
            Me.IsCANDevice = bIsCANDevice
            Me.BusType = busTypeVar
        End Sub

        ''' <summary>
        ''' Constructor for HS-Touch box connected via serial line that allows to specify the internal BUS
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance"></param>
        ''' <param name="bIsCANDevice"></param>
        ''' <param name="oBusType"></param>
        ''' <remarks></remarks>
        Public Sub New(oSerialInterfaceInstance As IPortWrapper, bIsCANDevice As Boolean, oBusType As IControlBox.EnumBUSType)
            MyBase.New(oSerialInterfaceInstance, Communication.EnumDeviceClass.DORTERIOHandsetDevices, HSTOUCH.C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            ' The bus type is used as given and is not tied to bIsCANDevice.
            Me.IsCANDevice = bIsCANDevice
            Me.BusType = oBusType
        End Sub

        ''' <summary>
        ''' Stores the supported bootloader class
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property SupportedBootloader As EnumBootloaderClass
            Get
                Return SupportedBootloaderStatic
            End Get
        End Property

        ''' <summary>
        ''' Stores the supported bootloader class
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
            Get
                ' Both PIC and PIC_HSBUS are reported as supported, combined with a bitwise Or.
                Return EnumBootloaderClass.PIC Or EnumBootloaderClass.PIC_HSBUS
            End Get
        End Property

        ''' <summary>
        ''' Initialize serial interface
        ''' </summary>
        ''' <returns>True if success</returns>
        ''' <remarks></remarks>
        Protected Overrides Function InitSerialInterfaceInternal() As SCommunicationError

            Dim CommunicationError As New SCommunicationError

            ' The adapter is switched to HSBUS handset mode on every initialisation. The result is
            ' OK unless SwitchMode throws.
            USB2LOGICdrive.SwitchMode(MyBase.oSerial, USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2HSBUS, USB2LOGICdrive.EnumUSB2LogicDriveHSBusMode.HANDSET)

            ' Init whatever we want serial for the HSTOUCH...
            Return New SCommunicationError(ECommunicationError.OK)

        End Function


        ''' <summary>
        ''' The second argument is True only for a unit not on CAN.
        ''' </summary>
        Public Overrides Function IsAlive() As Boolean
            ' BusType is UART by default for touch.
            Return MyBase.IsAlive(EControlTypeID.HSTOUCH, Not IsCANDevice)
        End Function

        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            Return Me.GetVersion(EControlTypeID.HSTOUCH, SVersionInfo, IsCANDevice, True)
        End Function

        Friend Function GetVersionSimpleOld2Digits() As String
            Return MyBase.GetVersionSimpleOld2Digits(EControlTypeID.HSTOUCH)
        End Function

        Friend Function GetVersionSimple() As String
            Return MyBase.GetVersionSimple(EControlTypeID.HSTOUCH)
        End Function


        ' Send SET PC commands so the HS-Touch will think it's connected to the Onsite
        Private Function SendPCConnected() As SCommunicationError
            Dim CommunicationError As New SCommunicationError

            Dim WriteBuffer() As Byte = CMD_SET_CONNECT_PC
            Dim ReadBuffer(0) As Byte

            CommunicationError = TransferData(WriteBuffer, CMD_SET_CONNECT_PC_LENGTH, ReadBuffer, 0, False)
            ' The command expects no reply bytes; waits 100 ms before anything else can be sent.
            System.Threading.Thread.Sleep(100)
            Return CommunicationError

        End Function

        Private Function SendPCDisconnect() As SCommunicationError
            Dim CommunicationError As New SCommunicationError

            Dim WriteBuffer() As Byte = CMD_SET_DISCONNECT_PC
            Dim ReadBuffer(0) As Byte

            ' No reply is read and, unlike SendPCConnected, no pause follows.
            Return TransferData(WriteBuffer, CMD_SET_DISCONNECT_PC_LENGTH, ReadBuffer, 0, False)
        End Function

        Public Overrides Function Read(ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer) As SCommunicationError
            Dim oRes As New SCommunicationError

            ' Errors from the base read are returned unchanged.
            oRes = MyBase.Read(aReadData, lAddress, iBytesToRead)
            If oRes.IsError Then
                Return oRes
            End If

            ' Parameter structure check
            If oRes.AffectedDataBytesOrElements = iBytesToRead Then
                ' Only a read returning exactly iBytesToRead bytes is checked; a shorter read is
                ' returned without any structure check. A failed check replaces the successful
                ' result with LD_DATA_STRUCTURE_ERROR_PARAMETER.
                If Not CheckParameterStructure(aReadData) Then
                    ' parameter structure not valid --> reload required...
                    Return New SCommunicationError(ECommunicationError.LD_DATA_STRUCTURE_ERROR_PARAMETER)
                End If
            End If
            Return oRes ' received data >= 0

        End Function

        ''' <summary>
        ''' Check basic parameter image structure
        ''' </summary>
        ''' <param name="aReadData"></param>
        ''' <returns>true if OK</returns>
        ''' <remarks>Added in 1.1.x</remarks>
        Public Shared Function CheckParameterStructure(aReadData() As Byte) As Boolean

            ' Check checksum
            Dim iTestCheckSum As Byte = 0
            ' Image rules: byte 0 is &HCA, and the length L from GetParameterImageSizeUsed must
            ' satisfy 0 < L < 253 and fit in the array. With S as the immunity block size (0 or
            ' 8), the byte at index L - S - 1 must equal the XOR of all bytes before it. Example:
            ' one segment of 2 entries and no block gives L = 18, so byte 17 must equal the XOR of
            ' bytes 0 to 16. An empty array or a missing marker gives False, and a Nothing array
            ' throws on Length.
            If aReadData.Length > 0 AndAlso aReadData(0) = &HCA Then
                Dim iSizeImmunityParameter As Integer = 0
                Dim iParameterLen As Integer = GetParameterImageSizeUsed(aReadData, iSizeImmunityParameter)
                ' This rejects -1 (no marker, array shorter than 4, or index past the end), -2
                ' (length above 254), and the values 253 and 254.
                If aReadData.Length >= iParameterLen AndAlso iParameterLen > 0 And iParameterLen < 253 Then
                    Dim iCheckSumExpected As Byte = 0

                    ' 1) = MainLen - sizeImmunity - 1 -1)
                    ' The safety byte should not be included in the safety check checksum
                    For i As Integer = 0 To iParameterLen - (iSizeImmunityParameter) - 1 - 1
                        ' After the last pass, iCheckSumExpected holds byte L - S - 1, one past
                        ' the last XORed byte.
                        iTestCheckSum = iTestCheckSum Xor aReadData(i)
                        iCheckSumExpected = aReadData(i + 1)
                    Next i

                    ' 2) sizeImmunity - 2 relevant bytes) = MainLen - sizeImmunity - 1 - 1 .....  MainLen-1
                    Dim iTestCheckSum2 As Byte = 0
                    Dim iCheckSumExpected2 As Byte = 0
                    ' Without an immunity block both second values stay 0, so this part always
                    ' passes.
                    If iSizeImmunityParameter > 0 Then
                        For i As Integer = 0 To iSizeImmunityParameter - 2
                            ' With S = 8, bytes L - 8 to L - 2 are XORed and compared with byte L
                            ' - 1. For example, L = 26 checks bytes 18 to 24 against byte 25.
                            iTestCheckSum2 = iTestCheckSum2 Xor aReadData(iParameterLen - iSizeImmunityParameter + i)
                        Next i
                        iCheckSumExpected2 = aReadData(iParameterLen - 1)

                    End If

                    If iTestCheckSum = iCheckSumExpected AndAlso iTestCheckSum2 = iCheckSumExpected2 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
                Return False

            End If
            Return False ' TEST true removed in 1.2.4 since it is not realized in HSTOUCH firmware

        End Function
        ''' <summary>
        ''' Get the image size of the stored image of a given image
        ''' </summary>
        ''' <param name="aReadData"></param>
        ''' <returns>The returned value will be the length of the given image. If the image is fragmented the value will be larger than the biggest segment length</returns>
        ''' <remarks>Added in 1.2.1 for program data upgrade</remarks>
        Public Shared Function GetParameterImageSizeUsed(aReadData As Byte()) As Integer
            ' The block size is dropped, but the returned length still includes the block when one
            ' is present.
            Dim unused As Integer = 0
            Return GetParameterImageSizeUsed(aReadData, unused)
        End Function

        ''' <summary>
        ''' Get the image size of the stored image of a given image and the immunity parameter size existing
        ''' </summary>
        ''' <param name="aReadData"></param>
        ''' <param name="iSizeImmunityParameter"></param>
        ''' <returns>The returned value will be the length of the given image without any immunity parameters. If the image is fragmented the value will be larger than the biggest segment length</returns>
        ''' <remarks>Added in 1.2.3.1 for program data storage/load</remarks>
        Public Shared Function GetParameterImageSizeUsed(aReadData As Byte(), ByRef iSizeImmunityParameter As Integer) As Integer
            ' Walks the header. Byte 0 is &HCA and byte 1 is the segment count. Each segment has
            ' two bytes, the second giving a count of 4-byte entries. Then come 5 more bytes and a
            ' safety byte. Returns -1 when the marker is missing, the array is shorter than 4 or
            ' Nothing, or an index runs past the end (the exception is caught). Returns -2 when
            ' the length exceeds 254. Example: 0 segments gives 2 + 5 + 1 = 8, and one segment of
            ' 2 entries gives 2 + (2 + 4 * 2) + 5 + 1 = 18.
            Dim iPos As Integer = -1
            Try
                If aReadData.Length >= 4 AndAlso aReadData(0) = &HCA Then
                    Dim iSegment As Byte = aReadData(1)
                    iPos = 1
                    iPos += 1
                    ' A count of 0 skips the loop; each pass jumps over the two segment bytes plus
                    ' four bytes per entry.
                    For i As Integer = 0 To iSegment - 1 ' 1..n segments included
                        Dim iLen As Integer = aReadData(iPos + 1)
                        iPos = iPos + (2 + 4 * iLen)
                    Next i
                    iPos += 5
                    iPos += 1 ' safety byte
                    ' Immunity check
                    Const iSizeImmunityChk As Integer = 8
                    ' The 8-byte block counts only if the array holds it and its last byte equals
                    ' the XOR of the first seven; only then is it added to the length. If the
                    ' array is too short, iSizeImmunityParameter keeps the caller's value.
                    If aReadData.Length >= iPos + iSizeImmunityChk Then
                        Dim iTestCheckSum2 As Byte = 0
                        ' check here bytes after the immunity check and the safety byte
                        For i As Integer = 0 To iSizeImmunityChk - 2
                            iTestCheckSum2 = iTestCheckSum2 Xor aReadData(iPos + i)
                        Next i
                        If iTestCheckSum2 = aReadData(iPos + iSizeImmunityChk - 1) Then
                            iPos += iSizeImmunityChk
                            iSizeImmunityParameter = iSizeImmunityChk
                        Else
                            iSizeImmunityParameter = 0
                        End If
                    End If

                End If
            Catch ex As Exception
                iPos = -1
            End Try
            ' Tested after the block is added, so a main area of 247 to 254 bytes followed by a
            ' block also gives -2.
            If iPos > 254 Then
                Return -2
            Else
                Return iPos
            End If

        End Function

    End Class

    ''' <summary>
    ''' Control of the new HS-Touch2 box
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Class HSTOUCH2
        Inherits UnknownDORTERIOControlUnit

        ''' <summary>
        ''' Shares "HSTOUCH" with the HSTOUCH class; only HSTOUCH_UI separates them.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "HSTOUCH"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.HSTOUCH_UI

        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.DORTERIOHandsetDevices

        Public Sub New(oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, Communication.EnumDeviceClass.DORTERIOHandsetDevices, HSTOUCH2.C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            Dim oBusType As IControlBox.EnumBUSType = IControlBox.EnumBUSType.UART
            ' IsCANDevice is False in both constructors, even when the second one receives a CAN
            ' bus type.
            Me.IsCANDevice = False
            Me.BusType = oBusType
        End Sub

        ''' <summary>
        ''' Constructor that allows to specify the internal BUS
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance"></param>
        ''' <param name="oBusType"></param>
        Public Sub New(oSerialInterfaceInstance As IPortWrapper, oBusType As IControlBox.EnumBUSType)
            MyBase.New(oSerialInterfaceInstance, Communication.EnumDeviceClass.DORTERIOHandsetDevices, HSTOUCH2.C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            Me.IsCANDevice = False
            Me.BusType = oBusType
        End Sub

        ''' <summary>
        ''' Stores the supported bootloader class: MK3
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property SupportedBootloader As EnumBootloaderClass
            Get
                Return SupportedBootloaderStatic
            End Get
        End Property

        ''' <summary>
        ''' Stores the supported bootloader class: MK3
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
            Get
                Return EnumBootloaderClass.LD_CYPRESS
            End Get
        End Property

        ''' <summary>
        ''' Initialize serial interface and DO A WAKE UP
        ''' </summary>
        ''' <returns>True if success</returns>
        ''' <remarks></remarks>
        Protected Overrides Function InitSerialInterfaceInternal() As SCommunicationError
            ' Every initialisation sends the wake-up first, and OK is returned even if that
            ' transfer fails.
            WakeUp()
            Return New SCommunicationError(ECommunicationError.OK)
        End Function

        ''' <summary>
        ''' Wake-Up the Touch 2, which is just stopping in the bootloader right now.
        ''' Kind of a hack, we just send crap, a lot of 254
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub WakeUp()
            ' Five bytes go out and nothing is expected back; the transfer result is ignored.
            Dim WriteBuffer() As Byte = New Byte() {&HFE, &HFE, &HFE, &HFE, &HFE}
            Dim ReadBuffer() As Byte = New Byte() {}

            TransferData(WriteBuffer, 5, ReadBuffer, 0, True)
        End Sub

        Public Overrides Function IsAlive() As Boolean
            Return MyBase.IsAlive(EControlTypeID.HSTOUCH2, False)
        End Function

        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            Return Me.GetVersion(EControlTypeID.HSTOUCH2, SVersionInfo, False, False)
        End Function

        Friend Function GetVersionSimpleOld2Digits() As String
            ' Always Nothing; callers must handle a missing value.
            Return Nothing
        End Function

        Friend Function GetVersionSimple() As String
            Return MyBase.GetVersionSimple(EControlTypeID.HSTOUCH2)
        End Function


        Public Overrides Function EnterBootloader() As SCommunicationError
            ' The DISCONNECT_DELAY pause follows the base call even when it reports an error.
            Dim CE As SCommunicationError = MyBase.EnterBootloader()
            ' This line is important - The Touch 2 drops back to vt100  (already done in parent)
            System.Threading.Thread.Sleep(DISCONNECT_DELAY)
            Return CE
        End Function

        ' Send SET PC commands so the HS-Touch will think it's connected to the Onsite
        Private Function SendPCConnected() As SCommunicationError
            Dim CommunicationError As New SCommunicationError
            Dim WriteBuffer() As Byte = CMD_SET_CONNECT_PC
            Dim ReadBuffer(0) As Byte

            CommunicationError = TransferData(WriteBuffer, CMD_SET_CONNECT_PC_LENGTH, ReadBuffer, 0, False)
            ' The command expects no reply; waits 100 ms before the next command.
            System.Threading.Thread.Sleep(100)
            Return CommunicationError
        End Function

        Private Function SendPCDisconnect() As SCommunicationError
            Dim CommunicationError As New SCommunicationError
            Dim WriteBuffer() As Byte = CMD_SET_DISCONNECT_PC
            Dim ReadBuffer(0) As Byte

            Return TransferData(WriteBuffer, CMD_SET_DISCONNECT_PC_LENGTH, ReadBuffer, 0, False)
        End Function

        Public Overrides Function Read(ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer) As SCommunicationError
            Dim oRes As New SCommunicationError

            ' Unlike HSTOUCH.Read, no structure check is made; the base result is returned as is.
            oRes = MyBase.Read(aReadData, lAddress, iBytesToRead)
            Return oRes ' received data >= 0
        End Function

        ''' <summary>
        ''' Check basic parameter image structure
        ''' </summary>
        ''' <param name="aReadData"></param>
        ''' <returns>true if OK</returns>
        ''' <remarks>Added in 1.1.x</remarks>
        Public Shared Function CheckParameterStructure(aReadData() As Byte) As Boolean

            ' Check checksum
            Dim iTestCheckSum As Byte = 0
            ' Same copy as HSTOUCH.CheckParameterStructure. A change to the image layout must be
            ' made in all three classes. The byte at L - S - 1 must equal the XOR of the bytes
            ' before it, with 0 < L < 253.
            If aReadData.Length > 0 AndAlso aReadData(0) = &HCA Then
                Dim iSizeImmunityParameter As Integer = 0
                Dim iParameterLen As Integer = GetParameterImageSizeUsed(aReadData, iSizeImmunityParameter)
                If aReadData.Length >= iParameterLen AndAlso iParameterLen > 0 And iParameterLen < 253 Then
                    Dim iCheckSumExpected As Byte = 0

                    ' 1) = MainLen - sizeImmunity - 1 -1)
                    ' The safety byte should not be included in the safety check checksum
                    For i As Integer = 0 To iParameterLen - (iSizeImmunityParameter) - 1 - 1
                        ' The expected value ends up as byte L - S - 1, one past the last XORed
                        ' byte.
                        iTestCheckSum = iTestCheckSum Xor aReadData(i)
                        iCheckSumExpected = aReadData(i + 1)
                    Next i

                    ' 2) sizeImmunity - 2 relevant bytes) = MainLen - sizeImmunity - 1 - 1 .....  MainLen-1
                    Dim iTestCheckSum2 As Byte = 0
                    Dim iCheckSumExpected2 As Byte = 0
                    ' Without an immunity block both values stay 0, so this part passes.
                    If iSizeImmunityParameter > 0 Then
                        For i As Integer = 0 To iSizeImmunityParameter - 2
                            iTestCheckSum2 = iTestCheckSum2 Xor aReadData(iParameterLen - iSizeImmunityParameter + i)
                        Next i
                        iCheckSumExpected2 = aReadData(iParameterLen - 1)

                    End If

                    If iTestCheckSum = iCheckSumExpected AndAlso iTestCheckSum2 = iCheckSumExpected2 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
                Return False

            End If
            Return False ' TEST true removed in 1.2.4 since it is not realized in HSTOUCH firmware

        End Function
        ''' <summary>
        ''' Get the image size of the stored image of a given image
        ''' </summary>
        ''' <param name="aReadData"></param>
        ''' <returns>The returned value will be the length of the given image. If the image is fragmented the value will be larger than the biggest segment length</returns>
        ''' <remarks>Added in 1.2.1 for program data upgrade</remarks>
        Public Shared Function GetParameterImageSizeUsed(aReadData As Byte()) As Integer
            Dim unused As Integer = 0
            Return GetParameterImageSizeUsed(aReadData, unused)
        End Function

        ''' <summary>
        ''' Get the image size of the stored image of a given image and the immunity parameter size existing
        ''' </summary>
        ''' <param name="aReadData"></param>
        ''' <param name="iSizeImmunityParameter"></param>
        ''' <returns>The returned value will be the length of the given image without any immunity parameters. If the image is fragmented the value will be larger than the biggest segment length</returns>
        ''' <remarks>Added in 1.2.3.1 for program data storage/load</remarks>
        Public Shared Function GetParameterImageSizeUsed(aReadData As Byte(), ByRef iSizeImmunityParameter As Integer) As Integer
            ' Same walk as HSTOUCH.GetParameterImageSizeUsed. Returns -1 for a missing marker, a
            ' short or Nothing array, or an index past the end, and -2 above 254.
            Dim iPos As Integer = -1
            Try
                If aReadData.Length >= 4 AndAlso aReadData(0) = &HCA Then
                    Dim iSegment As Byte = aReadData(1)
                    iPos = 1
                    iPos += 1
                    For i As Integer = 0 To iSegment - 1 ' 1..n segments included
                        Dim iLen As Integer = aReadData(iPos + 1)
                        iPos = iPos + (2 + 4 * iLen)
                    Next i
                    iPos += 5
                    iPos += 1 ' safety byte
                    ' Immunity check
                    Const iSizeImmunityChk As Integer = 8
                    ' The block counts only when present in the array and its last byte equals the
                    ' XOR of the other seven; otherwise the caller's size value stays.
                    If aReadData.Length >= iPos + iSizeImmunityChk Then
                        Dim iTestCheckSum2 As Byte = 0
                        ' check here bytes after the immunity check and the safety byte
                        For i As Integer = 0 To iSizeImmunityChk - 2
                            iTestCheckSum2 = iTestCheckSum2 Xor aReadData(iPos + i)
                        Next i
                        If iTestCheckSum2 = aReadData(iPos + iSizeImmunityChk - 1) Then
                            iPos += iSizeImmunityChk
                            iSizeImmunityParameter = iSizeImmunityChk
                        Else
                            iSizeImmunityParameter = 0
                        End If
                    End If

                End If
            Catch ex As Exception
                iPos = -1
            End Try
            If iPos > 254 Then
                Return -2
            Else
                Return iPos
            End If

        End Function

    End Class

    ''' <summary>
    ''' Control of the NEW HS-Touch GD32 box
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Class HSTouchGD32_UART
        Inherits UnknownDORTERIOControlUnit

        ''' <summary>
        ''' Identifier "Touch FX", paired with TOUCH_FX_GD32_UART.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "Touch FX"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.TOUCH_FX_GD32_UART

        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.DORTERIOHandsetDevices

        Public Sub New(oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, Communication.EnumDeviceClass.DORTERIOHandsetDevices, HSTouchGD32_UART.C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            Dim busTypeVar As IControlBox.EnumBUSType = IControlBox.EnumBUSType.UART
            ' IsCANDevice is False in both constructors, whatever bus type is passed.
            Me.IsCANDevice = False
            Me.BusType = busTypeVar
        End Sub

        ''' <summary>
        ''' Constructor that allows to specify the internal BUS
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance"></param>
        ''' <param name="oBusType"></param>
        Public Sub New(oSerialInterfaceInstance As IPortWrapper, oBusType As IControlBox.EnumBUSType)

            MyBase.New(oSerialInterfaceInstance, Communication.EnumDeviceClass.DORTERIOHandsetDevices, HSTouchGD32_UART.C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            Me.IsCANDevice = False
            Me.BusType = oBusType

        End Sub

        ''' <summary>
        ''' Stores the supported bootloader class
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property SupportedBootloader As EnumBootloaderClass
            Get
                Return SupportedBootloaderStatic
            End Get
        End Property

        ''' <summary>
        ''' Stores the supported bootloader class
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
            Get
                Return EnumBootloaderClass.MISADEX_UART
            End Get
        End Property

        ''' <summary>
        ''' Initialize serial interface
        ''' </summary>
        ''' <returns>True if success</returns>
        ''' <remarks></remarks>
        Protected Overrides Function InitSerialInterfaceInternal() As SCommunicationError
            ' Init whatever we want serial for the HSTOUCH...
            Return New SCommunicationError(ECommunicationError.OK)
        End Function

        ''' <summary>
        ''' Unlike HSTOUCH, no CAN flag is passed; the second argument is always False.
        ''' </summary>
        Public Overrides Function IsAlive() As Boolean
            ' BusType is UART by default for touch.
            Return MyBase.IsAlive(EControlTypeID.HSTOUCHGD, False)
        End Function

        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            Return Me.GetVersion(EControlTypeID.HSTOUCHGD, SVersionInfo, False, False)
        End Function

        Friend Function GetVersionSimpleOld2Digits() As String
            Return Nothing
        End Function

        Friend Function GetVersionSimple() As String
            Return MyBase.GetVersionSimple(EControlTypeID.HSTOUCHGD)
        End Function


        Public Overrides Function EnterBootloader() As SCommunicationError
            Dim CE As SCommunicationError = MyBase.EnterBootloader()
            ' The pause follows the base call regardless of its result.
            System.Threading.Thread.Sleep(DISCONNECT_DELAY)
            Return CE
        End Function

        ' Send SET PC commands so the HSTOUCH will think it's connected to the Onsite
        Private Function SendPCConnected() As SCommunicationError
            Dim CommunicationError As New SCommunicationError
            Dim WriteBuffer() As Byte = CMD_SET_CONNECT_PC
            Dim ReadBuffer(0) As Byte

            CommunicationError = TransferData(WriteBuffer, CMD_SET_CONNECT_PC_LENGTH, ReadBuffer, 0, False)
            System.Threading.Thread.Sleep(100)
            Return CommunicationError
        End Function

        Private Function SendPCDisconnect() As SCommunicationError
            Dim CommunicationError As New SCommunicationError
            Dim WriteBuffer() As Byte = CMD_SET_DISCONNECT_PC
            Dim ReadBuffer(0) As Byte

            Return TransferData(WriteBuffer, CMD_SET_DISCONNECT_PC_LENGTH, ReadBuffer, 0, False)
        End Function

        Public Overrides Function Read(ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer) As SCommunicationError
            Dim oRes As New SCommunicationError
            oRes = MyBase.Read(aReadData, lAddress, iBytesToRead)

            ' The "upgrade parameter" method calls this one to check if all parameters have been received.
            ' When the firmware is running but the parameters have been erased it returns erased data

            If oRes.IsError Then
                Return oRes
            Else
                ' A new OK result is built that carries only the byte count. No structure check is
                ' made, so callers must check the data themselves, for instance with
                ' CheckParameterStructure.
                Dim iRead As Integer = oRes.AffectedDataBytesOrElements
                Return New SCommunicationError(ECommunicationError.OK, iRead) ' here just return the read value
            End If

        End Function

        ''' <summary>
        ''' Check basic parameter image structure
        ''' </summary>
        ''' <param name="aReadData"></param>
        ''' <returns>true if OK</returns>
        ''' <remarks>Added in 1.1.x</remarks>
        Public Shared Function CheckParameterStructure(aReadData() As Byte) As Boolean

            ' Check checksum
            Dim iTestCheckSum As Byte = 0
            ' Same copy as HSTOUCH.CheckParameterStructure. Keep all three classes in step when
            ' the layout changes.
            If aReadData.Length > 0 AndAlso aReadData(0) = &HCA Then
                Dim iSizeImmunityParameter As Integer = 0
                Dim iParameterLen As Integer = GetParameterImageSizeUsed(aReadData, iSizeImmunityParameter)
                If aReadData.Length >= iParameterLen AndAlso iParameterLen > 0 And iParameterLen < 253 Then
                    Dim iCheckSumExpected As Byte = 0

                    ' 1) = MainLen - sizeImmunity - 1 -1)
                    ' The safety byte should not be included in the safety check checksum
                    For i As Integer = 0 To iParameterLen - (iSizeImmunityParameter) - 1 - 1
                        iTestCheckSum = iTestCheckSum Xor aReadData(i)
                        iCheckSumExpected = aReadData(i + 1)
                    Next i

                    ' 2) sizeImmunity - 2 relevant bytes) = MainLen - sizeImmunity - 1 - 1 .....  MainLen-1
                    Dim iTestCheckSum2 As Byte = 0
                    Dim iCheckSumExpected2 As Byte = 0
                    If iSizeImmunityParameter > 0 Then
                        For i As Integer = 0 To iSizeImmunityParameter - 2
                            iTestCheckSum2 = iTestCheckSum2 Xor aReadData(iParameterLen - iSizeImmunityParameter + i)
                        Next i
                        iCheckSumExpected2 = aReadData(iParameterLen - 1)

                    End If

                    If iTestCheckSum = iCheckSumExpected AndAlso iTestCheckSum2 = iCheckSumExpected2 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
                Return False

            End If
            Return False ' TEST true removed in 1.2.4 since it is not realized in HSTOUCH firmware

        End Function
        ''' <summary>
        ''' Get the image size of the stored image of a given image
        ''' </summary>
        ''' <param name="aReadData"></param>
        ''' <returns>The returned value will be the length of the given image. If the image is fragmented the value will be larger than the biggest segment length</returns>
        ''' <remarks>Added in 1.2.1 for program data upgrade</remarks>
        Public Shared Function GetParameterImageSizeUsed(aReadData As Byte()) As Integer
            Dim unused As Integer = 0
            Return GetParameterImageSizeUsed(aReadData, unused)
        End Function

        ''' <summary>
        ''' Get the image size of the stored image of a given image and the immunity parameter size existing
        ''' </summary>
        ''' <param name="aReadData"></param>
        ''' <param name="iSizeImmunityParameter"></param>
        ''' <returns>The returned value will be the length of the given image without any immunity parameters. If the image is fragmented the value will be larger than the biggest segment length</returns>
        ''' <remarks>Added in 1.2.3.1 for program data storage/load</remarks>
        Public Shared Function GetParameterImageSizeUsed(aReadData As Byte(), ByRef iSizeImmunityParameter As Integer) As Integer
            ' Same walk as HSTOUCH.GetParameterImageSizeUsed, with the same -1 and -2 results.
            Dim iPos As Integer = -1
            Try
                If aReadData.Length >= 4 AndAlso aReadData(0) = &HCA Then
                    Dim iSegment As Byte = aReadData(1)
                    iPos = 1
                    iPos += 1
                    For i As Integer = 0 To iSegment - 1 ' 1..n segments included
                        Dim iLen As Integer = aReadData(iPos + 1)
                        iPos = iPos + (2 + 4 * iLen)
                    Next i
                    iPos += 5
                    iPos += 1 ' safety byte
                    ' Immunity check
                    Const iSizeImmunityChk As Integer = 8
                    If aReadData.Length >= iPos + iSizeImmunityChk Then
                        Dim iTestCheckSum2 As Byte = 0
                        ' check here bytes after the immunity check and the safety byte
                        For i As Integer = 0 To iSizeImmunityChk - 2
                            iTestCheckSum2 = iTestCheckSum2 Xor aReadData(iPos + i)
                        Next i
                        If iTestCheckSum2 = aReadData(iPos + iSizeImmunityChk - 1) Then
                            iPos += iSizeImmunityChk
                            iSizeImmunityParameter = iSizeImmunityChk
                        Else
                            iSizeImmunityParameter = 0
                        End If
                    End If

                End If
            Catch ex As Exception
                iPos = -1
            End Try
            ' Tested after the block is added, so a block can push a valid main area over 254 and
            ' give -2.
            If iPos > 254 Then
                Return -2
            Else
                Return iPos
            End If

        End Function

    End Class

End Namespace
