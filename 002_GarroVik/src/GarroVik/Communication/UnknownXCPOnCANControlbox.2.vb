Imports Garrovik.Communication.ControlBox
Imports Garrovik.Communication.IControlBox
Imports LOGIClinkAPINet
Imports Garrovik.Communication.SerialPortWrapper

Namespace Garrovik.Communication

  ''' <exclude/>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
  Public Class UnknownXCPOnCANControlbox
    Inherits ControlBoxXCP
    Implements IMultiDeviceControlbox

    ' Definitions specific to controlbox to use. Can't be inherited from abstract class.
    Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.UnknownXCPOnCAN
    Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.XCPOnCANDevices
    Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX As Integer = 10000
    Private Const RECEIVE_THREAD_SLEEP_TIME_STATIC As Integer = 5

    ''' <summary>
    ''' The two discovery requests differ only in their last byte. Answers to the second one are
    ''' expected to carry complemented bytes.
    ''' </summary>
    Private Shared GET_SLAVE_ID As Byte() = New Byte() {&HF2, &HFF, &H58, &H43, &H50, &H0}
    Private Shared GET_SLAVE_ID_INVERSED As Byte() = New Byte() {&HF2, &HFF, &H58, &H43, &H50, &H1}
    Private Shared BROADCAST_ADRESS As Byte() = New Byte() {&H3, &HE0}

    ' The magic SEED that needs to be encrypted by the ControlboxSDK.dll
    Friend Shared SEED_PATTERN As Byte() = New Byte() {&H0, &H0, &H0, &H0}

    ' Sends 0xCF 0x02 to switch sending/receiving of data (only wakeup applioance) (USB2LogicDrive--> XCPOnCan device)
    Private CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE As Byte() = New Byte() {&HCF, &H2}
    'Sends 0xCF 0xFC as expected answer from USB2LogicDrive 
    Private CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER As Byte() = New Byte() {&HCF, &HFC}

#Region "Deprecated"
    ''' <summary>
    ''' <para>Use 'Version' property instead!</para>
    ''' </summary>
    ''' <remarks>Deprecated</remarks>
    Public Shared ReadOnly Property SupportedDevices As List(Of SDeviceClassification)
      Get
        ' A new list is built on each call, so changes made by callers do not persist.
        Return New List(Of SDeviceClassification) From {
          New SDeviceClassification(EnumDeviceClass.XCPOnCANDevices, enInternalProductType.LOGICDRIVE, EnumDevice.LOGICdrive, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, True),
          New SDeviceClassification(EnumDeviceClass.XCPOnCANDevices, enInternalProductType.LOGICDRIVE_KB, EnumDevice.LOGICdrive_KB, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, True)
        }
      End Get
    End Property
#End Region

    Public Overrides ReadOnly Property SupportedBootloader As EnumBootloaderClass
      Get
        Return SupportedBootloaderStatic
      End Get
    End Property

    Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
      Get
        Return EnumBootloaderClass.LD_CAN__FM3
      End Get
    End Property

    Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax As Integer
      Get
        Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX
      End Get
    End Property

    ''' <summary>
    ''' Polls every 5 ms until iBytesToReceive bytes are buffered. Returns the elapsed milliseconds,
    ''' or -1 once 100 ms have passed. Ticks are 100 ns, so ticks \ 10000 gives milliseconds.
    ''' </summary>
    Friend Shared Function WaitForBytesReceivedStatic(iBytesToReceive As Integer, oSerial As IPortWrapper) As Long
      Dim lAfterSend As Long
      Dim lStartTime As Long = Now.Ticks

      Do While oSerial.BytesToRead < iBytesToReceive
        System.Threading.Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME_STATIC)
        If (Now.Ticks - lStartTime) \ 10000 >= 100 Then ' Timeout
          lAfterSend = -1
          Return lAfterSend
        End If
      Loop
      lAfterSend = (Now.Ticks - lStartTime) \ 10000

      Return lAfterSend
    End Function

    ''' <summary>
    ''' Connected SerialPort is set to be ready for communication with ControlBox
    ''' </summary>
    ''' <returns>0 if executed succesfully,
    ''' -X in case of problem</returns>
    ''' <remarks>Should not be used to detected response to 'IsAlive' type of command.
    ''' Connection can be established with iDog after this command. However some controlboxes
    ''' need some time to initialize after call to this method(EA5134).
    ''' To check wheter device is ready either SendBurst method can be used which gives 
    ''' more time to EA5134 to be ready for communication.</remarks>
    Public Overrides Function InitSerialInterface() As Integer
      Return InitSerialInterface(oSerial, iTimeoutRead, iTimeoutWrite)
    End Function

    ''' <summary>
    ''' Sets 115200 baud, 8 data bits, even parity and one stop bit, then sets the adapter filter
    ''' and sniffer mode and sends a wake-up. Returns -4 if the filter fails, -5 if the mode switch
    ''' fails, -10 on any exception, otherwise 0.
    ''' </summary>
    Private Overloads Shared Function InitSerialInterface(oSerialPort As IPortWrapper, Optional iReadTimeout As Integer = 100, Optional iWriteTimeout As Integer = 100) As Integer
      Try
        With oSerialPort
          'Clear Inbuffer and Outbuffer (might cause problems with XCP V1.2 packets)
          .DiscardOutBuffer()
          .DiscardInBuffer()

          .DtrEnable = False
          .BaudRate = 115200
          .Parity = SerialPortWrapper.EParity.Even
          .DataBits = 8
          .StopBits = SerialPortWrapper.EStopBits.One
          .ReadTimeout = iReadTimeout
          .WriteTimeout = iWriteTimeout
        End With

        ' The filter is set before the mode switch. A failure in either returns before the wake-up
        ' is sent.
        If USB2LogicDrive.SetUSB2LogicDriveFilter(oSerialPort, USB2LogicDrive.EnumUSB2LogicDriveFilter.XCP_RX) <> 0 Then
          Return -4
        End If
        If USB2LogicDrive.SwitchUSB2LogicDriveMode(oSerialPort, USB2LogicDrive.EnumUSB2LogicDriveMode.CAN_SNIFFER) <> 0 Then
          Return -5
        End If

        ' This wake-up is sent on every call, including each IsAlive check.
        USB2LogicDrive.SendSystemWakeUp(oSerialPort, 20000)

      Catch ex As Exception
        Return -10
      End Try

      Return 0
    End Function

    Protected CMD_PARAMETER_XSAVE As Byte() = New Byte() {&H0, &HD2}
    Protected CMD_XSAVE_SUBCMD_APPLICATION_PARAMETER As Byte() = New Byte() {&H0, 0, 0, 11}
    Protected CMD_XSAVE_SUBCMD_ADATIVE_PARAMETER As Byte() = New Byte() {&H0, 0, 0, 3}
    Protected CMD_XSAVE_SUBCMD_FACTORY_PARAMETER As Byte() = New Byte() {&H0, 0, 0, 10}
    Protected CMD_XSAVE_SUBCMD_APPLICATION_AND_FACTORY_PARAMETER As Byte() = New Byte() {&H0, 0, 0, 1}

    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
      Me.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, "Unknown")
    End Sub

    Protected Sub New(oSerialInterfaceInstance As IPortWrapper, oCBType As EnumDevice, sCBName As String)
      MyBase.New(C_DEVICECLASS_TYPE, oCBType, sCBName)

      oSerial = oSerialInterfaceInstance

      ' Set inital values here if you need them
      Dim dicSupportedVariants2DeviceDisplays As New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
      SupportedDeviceTypeDeviceVariantDisplayNames = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))

      dicSupportedVariants2DeviceDisplays = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))

      dicSupportedVariants2DeviceDisplays.Add(enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay) From {
       New IControlBox.SDeviceDisplay(EnumDevice.LOGICdrive, LOGICDrive.C_CONTROLBOX_IDENTIFIER, LOGICDrive.C_CONTROLBOX_IDENTIFIER)})

      SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.LOGICDRIVE, dicSupportedVariants2DeviceDisplays)

      ' KB
      dicSupportedVariants2DeviceDisplays = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))

      dicSupportedVariants2DeviceDisplays.Add(enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay) From {
       New IControlBox.SDeviceDisplay(EnumDevice.LOGICdrive_KB, LOGICDriveKB.C_CONTROLBOX_IDENTIFIER, LOGICDriveKB.C_CONTROLBOX_IDENTIFIER)})

      SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.LOGICDRIVE_KB, dicSupportedVariants2DeviceDisplays)
      ' KB END

      Me.SupportedCBType2ProdInfo = New Dictionary(Of EnumDevice, SProduct)

      ' Builds one SProduct per device type from the display table and collects every variant
      ' listed for that type.
      For Each SupportedDeviceType As KeyValuePair(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))) In SupportedDeviceTypeDeviceVariantDisplayNames
        For Each SupportedDeviceVariant In SupportedDeviceType.Value
          For Each DeviceDisplay In SupportedDeviceVariant.Value
            If Not SupportedCBType2ProdInfo.ContainsKey(DeviceDisplay.DeviceType) Then
              SupportedCBType2ProdInfo.Add(DeviceDisplay.DeviceType, New SProduct(SupportedDeviceType.Key, New List(Of enInternalProductVariant)))
            End If
            If SupportedCBType2ProdInfo.ContainsKey(DeviceDisplay.DeviceType) Then
              SupportedCBType2ProdInfo(DeviceDisplay.DeviceType).ProductVariants.Add(SupportedDeviceVariant.Key)
            End If
          Next
        Next
      Next

      ' ContainsKey keeps the second Add from throwing if both identifiers are equal.
      SupportedDeviceNameEnums = New Dictionary(Of String, EnumDevice)
      If Not SupportedDeviceNameEnums.ContainsKey(LOGICDrive.C_CONTROLBOX_IDENTIFIER) Then
        SupportedDeviceNameEnums.Add(LOGICDrive.C_CONTROLBOX_IDENTIFIER, EnumDevice.LOGICdrive)
      End If
      If Not SupportedDeviceNameEnums.ContainsKey(LOGICDriveKB.C_CONTROLBOX_IDENTIFIER) Then
        SupportedDeviceNameEnums.Add(LOGICDriveKB.C_CONTROLBOX_IDENTIFIER, EnumDevice.LOGICdrive_KB)
      End If

      ' Remove NotDefined and Unknown Type and variants

      If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.NotDefined) Then
        SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.NotDefined)
      End If
      If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.UNKNOWN) Then
        SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.UNKNOWN)
      End If
    End Sub

    ''' <summary>
    ''' aSlaveAdress needs at least 4 bytes, in the layout Search4Slaves returns. Without these
    ''' addresses, TransferData returns -7 or -8.
    ''' </summary>
    Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal aSlaveAdress As Byte(), oCBType As EnumDevice, sCBName As String)
      Me.New(oSerialInterfaceInstance, oCBType, sCBName)

      Dim SVersionInfo As New IControlBox.StructVersionInfo(True)
      SVersionInfo.SendAddress = {aSlaveAdress(0), aSlaveAdress(1)}
      SVersionInfo.ReceiveAddress = {aSlaveAdress(2), aSlaveAdress(3)}

      Me.ControlboxVersionInfo = SVersionInfo
    End Sub

    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal aSlaveAdress As Byte())
      Me.New(oSerialInterfaceInstance, aSlaveAdress, C_CONTROLBOX_ENUM, "Unknown")
    End Sub

    ''' <summary>
    ''' Reads the 4-byte header first, then length byte + 1 more bytes for the payload and checksum.
    ''' For example, a header with length 3 yields an 8-byte packet. Returns the packet length, -7
    ''' after TransferRetriesRawPacket + 1 waits have timed out, or -1 on an exception.
    ''' </summary>
    Friend Overrides Function ReadRawXCPPacket(ByRef aPacketToReceiveBuf As Byte()) As Integer
      Dim listPacketBuf As New List(Of Byte)
      Dim intReadBytes As Integer = 0
      Dim bTimeout As Boolean = False
      ' Initial read length (does not include checksum)
      Dim intReadLength As Integer = 4
      Dim aBytesReceivedBuf As Byte()
      Dim intLoopCounter As Integer

      Try
        intLoopCounter = 0
        Do While intReadLength > 0 And bTimeout = False

          ' Correct for checksum
          ReDim aBytesReceivedBuf(intReadLength - 1)

          ' The counter is tested before it is incremented, so TransferRetriesRawPacket 0 ends the
          ' read on the first timeout.
          If WaitForBytesReceived(intReadLength) < 0 Then
            ' Packet incomplete --> timeout error
            ' bTimeout = True causes the funcion to return -7 (timeout)
            bTimeout = intLoopCounter >= TransferRetriesRawPacket
            intLoopCounter += 1
          Else
            intReadBytes = oSerial.Read(aBytesReceivedBuf, 0, intReadLength)
            ' A short read is not appended, and the same length is requested again.
            If intReadBytes = intReadLength Then
              If listPacketBuf.Count = 0 And intReadBytes = 4 Then
                ' Only for first round and if minmum packet is used
                ' If resource is unlocked, response may have CheckSum byte
                intReadLength = aBytesReceivedBuf(3) + 1
              Else
                intReadLength = 0
              End If

              listPacketBuf.AddRange(aBytesReceivedBuf)
            End If
          End If
        Loop
      Catch ex As Exception
        Return -1
      Finally
        ' This runs on every exit, so the caller always gets the bytes collected so far, also with
        ' -1 or -7.
        aPacketToReceiveBuf = listPacketBuf.ToArray
      End Try

      If bTimeout = True Then
        Return -7
      End If
      Return aPacketToReceiveBuf.Length
    End Function


    ''' <summary>
    ''' Sends &amp;H42, SendAddress(0), SendAddress(1), the payload length, the payload and a
    ''' checksum, which is iDataBytesToSend + 5 bytes in all. The expected answer is
    ''' iDataBytesToReceive + 5 bytes. On success it returns the payload count, e.g. 3 for an 8-byte
    ''' answer. Bad arguments or missing addresses give -5 to -8. Other failures give -1, -2, -42,
    ''' -3 or -254, in that order of priority.
    ''' </summary>
    Friend Overrides Function TransferData(ByRef aDataToSend As Byte(), iDataBytesToSend As Integer, ByRef aDataToReceive As Byte(), iDataBytesToReceive As Integer, intBurstCount As Integer) As Integer
      ' Transfers data. Depending on the Overrides this means: "userof class protocol" or pure "XCP-on-CAN" communication.
      ' aDataToSend:             Data to send including the user protocol selector
      ' iDataBytesToSend:        Number of bytes to send, 0 to 8
      ' aDataToReceive:          Received data returned by the controlbox including the user protocol selector(not checksum)
      ' iDataBytesToReceive      Number of bytes to receive as indicated in the controlbox response
      ' intBurstCount            Number of times this command is send without waiting for an response
      Dim intReadBytes As Integer
      Dim aToSend As Byte()
      Dim aReceive As Byte()
      ' Timeout (no response within time limit)
      Dim bTimeout As Boolean = False
      Dim bCheckSum As Boolean = False
      Dim bErrorCode As Boolean = False
      Dim bUserProtocol As Boolean = False
      Dim bAddress As Boolean = False
      Dim iReceiveLength As Integer

      If iDataBytesToSend < 0 Or iDataBytesToSend > 8 Then
        Return -5
      End If
      If iDataBytesToReceive < 0 Or iDataBytesToReceive > 13 Then
        Return -6
      End If
      If Me.ControlboxVersionInfo.SendAddress Is Nothing OrElse Me.ControlboxVersionInfo.SendAddress.Length < 2 Then
        Return -7
      End If
      If Me.ControlboxVersionInfo.ReceiveAddress Is Nothing OrElse Me.ControlboxVersionInfo.ReceiveAddress.Length < 2 Then
        Return -8
      End If

      ' Overall length of a response from a controlbox (always at least one byte)
      ' The response has a header and a checksum which is not deliverd by iDataBytesToReceive
      If iDataBytesToReceive <= 0 Then
        iReceiveLength = 0
        aReceive = Nothing
      Else
        iReceiveLength = iDataBytesToReceive + 5
        ReDim aReceive(iReceiveLength - 1)
      End If

      ' Creates an array which length is not given by iDataBytesToSend
      ReDim aToSend(3 + iDataBytesToSend + 1)

      ' Establish checksum
      aToSend(0) = &H42
      aToSend(1) = Me.ControlboxVersionInfo.SendAddress(0)
      aToSend(2) = Me.ControlboxVersionInfo.SendAddress(1)
      aToSend(3) = iDataBytesToSend
      ' aDataToSend is copied whole from index 4. If it is longer than iDataBytesToSend + 1,
      ' CopyTo throws. Only its first iDataBytesToSend bytes are covered by the length byte,
      ' because the next slot is overwritten by the checksum.
      aDataToSend.CopyTo(aToSend, 4)
      aToSend(aToSend.Length - 1) = CalculateCheckSum(aToSend, aToSend.Length)

      If RaiseDoEvents Then
        System.Windows.Forms.Application.DoEvents()
      End If

      For intLoopCounter As Integer = 0 To TransferRetriesData
        Dim sErrorPacket As New SErrorPacket
        ' ErrorPacketInfo is cleared on every attempt and set only when that attempt gets an error
        ' packet.
        ErrorPacketInfo = New SErrorPacket

        intReadBytes = TransferRawPacket(aToSend, aToSend.Length, aReceive, iReceiveLength, sErrorPacket)

        ' iReceiveLength 0 means no answer is awaited: the first send returns 0 and
        ' TransferRetriesData is not used.
        If iReceiveLength = 0 Then
          Return 0
        End If

        If sErrorPacket.PacketType = EnumPacketType.ERROR_MESSAGE Then
          Dim intErrorVal As Byte = CByte(sErrorPacket.ErrorCode)
          bErrorCode = True
          ErrorPacketInfo = sErrorPacket
          ' With TransferRetriesDataOnErrorReturn False, an error packet ends the loop at once
          ' instead of resending.
          If TransferRetriesDataOnErrorReturn = False Then
            Exit For
          End If
          ' Command will be repeated
        Else
          bErrorCode = False
          If intReadBytes <> iReceiveLength Then
            bTimeout = True
            bCheckSum = False
            bUserProtocol = False
            bAddress = False
            Dim strTimeoutData As String = ""
            For inCounter As Integer = 0 To aReceive.Length - 1
              strTimeoutData = strTimeoutData & Format(aReceive(inCounter), "X2") & " "
            Next
          Else
            'No error so far
            bTimeout = False
            If aReceive(0) = &H42 Then
              ' &H42 means only USBCAN provided in response                      ' USBCAN
              bUserProtocol = False
            Else
              ' User protocol other than user commands provided in response        USBLIN
              ' Could be a response that informs about the product type e.g  N  C  P " "  0
              bUserProtocol = True
            End If

            ' Check if response is from the controlbox we asked for.
            If aReceive(1) = ControlboxVersionInfo.ReceiveAddress(0) And _
               aReceive(2) = ControlboxVersionInfo.ReceiveAddress(1) Then

              bAddress = False
            Else
              bAddress = True
            End If

            ' bCheckSum marks a length byte that differs from iDataBytesToReceive, or a trailing
            ' checksum mismatch found below.
            If aReceive(3) = iDataBytesToReceive Then
              bCheckSum = False
            Else
              bCheckSum = True
              Dim strErrorCode As String = ""
              For inCounter As Integer = 0 To aReceive.Length - 1
                strErrorCode = strErrorCode & Format(aReceive(inCounter), "X2") & " "
              Next
            End If
          End If
        End If

        If bUserProtocol = False And bCheckSum = False And bTimeout = False And bAddress = False Then
          ' The payload is copied only when the trailing checksum matches, and aDataToReceive must
          ' hold aReceive(3) bytes. A mismatch sets bCheckSum, so the packet is sent again on the
          ' next pass. After the copy, intReadBytes drops from iReceiveLength to
          ' iDataBytesToReceive.
          If CalculateCheckSum(aReceive, aReceive.Length - 1) <> aReceive(aReceive.Length - 1) Then
            bCheckSum = True
          Else
            ' Successful reception of a packet with a user protocol
            Array.Copy(aReceive, 4, aDataToReceive, 0, CInt(aReceive(3)))
            ' Decrement by header und user command
            ' return value of aRaw function called at the beginning of the procedure
            intReadBytes -= 5
            Exit For
          End If
        End If
      Next

      ' Flags are checked in this order, so a timeout hides every other fault.
      If bTimeout = True Then
        Return -1
      ElseIf bCheckSum = True Then
        Return -2
      ElseIf bUserProtocol = True Then
        Return -42
      ElseIf bAddress = True Then
        Return -3
      ElseIf bErrorCode = True Then
        Return -254
      Else
        ' If every thing went well and no errors occured:
        ' +++ the value of readBytes is changed in the for statement(intReadBytes -= 5). 
        ' +++ the value is exactly the length of received bytes - command length - address
        ' +++ first two bytes from the aReceive
        Return intReadBytes
      End If
    End Function
#Region "Public Methods"

#Region "Plug and Detection functions"
    Public Function Search4Slaves(ByRef lbSlaveList As List(Of Byte()), ByRef oResult As IMultiDeviceControlbox.EnumCANError) As Integer Implements IMultiDeviceControlbox.Search4Slaves
      Return Search4SlavesInternal(lbSlaveList, oSerial, oResult)
    End Function

    ''' <summary>
    ''' Every port setting that InitSerialInterface changes is saved here and restored in Finally.
    ''' The caller's configuration therefore survives the early -10 return and any exception. The
    ''' instance overload does not reconfigure the port first.
    ''' </summary>
    Public Shared Function Search4Slaves(ByRef lbSlaveList As List(Of Byte()), ByVal oSerial As IPortWrapper, ByRef oResult As IMultiDeviceControlbox.EnumCANError) As Integer
      Dim bDTR As Boolean = oSerial.DtrEnable
      Dim iBaudRate As Integer = oSerial.BaudRate
      Dim eParityValue As EParity = oSerial.Parity
      Dim iDataBits As Integer = oSerial.DataBits
      Dim eStopBitsValue As EStopBits = oSerial.StopBits
      Dim iReadTimeout As Integer = oSerial.ReadTimeout
      Dim iWriteTimeout As Integer = oSerial.WriteTimeout

      Try
        If InitSerialInterface(oSerial, 100, 100) < 0 Then
          Return -10
        End If

        Return Search4SlavesInternal(lbSlaveList, oSerial, oResult)
      Finally
        oSerial.DtrEnable = bDTR
        oSerial.BaudRate = iBaudRate
        oSerial.Parity = eParityValue
        oSerial.DataBits = iDataBits
        oSerial.StopBits = eStopBitsValue
        oSerial.ReadTimeout = iReadTimeout
        oSerial.WriteTimeout = iWriteTimeout
      End Try

    End Function

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Structure SSlaveAdress
      Implements IComparable
      Implements IComparer

      Public aSlaveAdress As Byte()

      ''' <summary>
      ''' Orders by byte 0, then by byte 1. Bytes 2 and 3 are ignored, so entries with the same send
      ''' address compare equal. Both arguments must be SSlaveAdress values with at least two bytes,
      ''' or DirectCast or the indexing throws.
      ''' </summary>
      Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim xSSlaveAdress As SSlaveAdress = DirectCast(x, SSlaveAdress)
        Dim ySSlaveAdress As SSlaveAdress = DirectCast(y, SSlaveAdress)
        Dim iRefValue As Integer = 0

        If xSSlaveAdress.aSlaveAdress(0) < ySSlaveAdress.aSlaveAdress(0) Then
          iRefValue = -1
        ElseIf xSSlaveAdress.aSlaveAdress(0) = ySSlaveAdress.aSlaveAdress(0) Then
          If xSSlaveAdress.aSlaveAdress(1) < ySSlaveAdress.aSlaveAdress(1) Then
            iRefValue = -1
          ElseIf xSSlaveAdress.aSlaveAdress(1) > ySSlaveAdress.aSlaveAdress(1) Then
            iRefValue = 1
          Else
            iRefValue = 0
          End If
        Else
          iRefValue = 1
        End If

        Return iRefValue
      End Function

      Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return Me.Compare(Me, obj)
      End Function
    End Structure

    Private Shared Function Search4SlavesInternal(ByRef lbSlaveList As List(Of Byte()), oSerial As IPortWrapper, ByRef oResult As IMultiDeviceControlbox.EnumCANError) As Integer
      Dim aReceive As Byte()
      Dim aStoreSTxID As New List(Of SSlaveAdress)()
      Dim aStoreSRxID As New List(Of SSlaveAdress)()
      Dim oSlaveAdress As New SSlaveAdress
      Dim intReceiveNumber As Integer = 0

      oResult = IMultiDeviceControlbox.EnumCANError.UNKNOWN

      Try
        If oSerial.IsOpen() = False Then
          Return -12
        End If

        oSerial.DiscardInBuffer()
        oSerial.DiscardOutBuffer()

        ' The request goes to the broadcast address so every unit on the bus answers. Input is
        ' cleared first so stale bytes are not taken as answers.
        intReceiveNumber = XCPonCanSendOnly(GET_SLAVE_ID, oSerial)
        If intReceiveNumber < 0 Then
          Return intReceiveNumber
        End If
      Catch ex As Exception
        Return -13
      End Try

      Try
        Do
          ReDim aReceive(11)

          ' Each answer must be a full frame with 8 data bytes. Any negative result ends the
          ' collection without failing the search. This covers the normal timeout after the last
          ' answer as well as a checksum or framing error.
          intReceiveNumber = XCPonCanReceiveOnly(aReceive, 12, oSerial)

          If intReceiveNumber >= 0 Then
            ' Indices 4 to 6 are data bytes 1 to 3 of the answer. A wrong value here aborts the
            ' whole search, not just this answer.
            If aReceive(4) <> &H58 Then
              Return -58
            ElseIf aReceive(5) <> &H43 Then
              Return -43
            ElseIf aReceive(6) <> &H50 Then
              Return -50
            End If

            ' After the shift, indices 9 and 10 are data bytes 6 and 7, and indices 0 and 1 are
            ' the CAN ID the answer came from. The entry is laid out as the constructor taking
            ' aSlaveAdress expects: bytes 0-1 become SendAddress and bytes 2-3 ReceiveAddress.
            oSlaveAdress.aSlaveAdress = {aReceive(9), _
                                         aReceive(10), _
                                         aReceive(0), _
                                         aReceive(1)}
            aStoreSTxID.Add(oSlaveAdress)
          End If
        Loop Until intReceiveNumber <= 0
      Catch ex As Exception
        Return -14
      End Try

      If aStoreSTxID.Count = 0 Then
        Return -15
      End If

      Try
        ' Send "GET_SLAVE_ID" with reverse Bit string to get response from Slave Node
        oSerial.DiscardInBuffer()
        oSerial.DiscardOutBuffer()

        intReceiveNumber = XCPonCanSendOnly(GET_SLAVE_ID_INVERSED, oSerial)

      Catch ex As Exception
        Return -16
      End Try

      If intReceiveNumber < 0 Then
        Return intReceiveNumber
      End If

      Try
        Do
          ReDim aReceive(11)
          intReceiveNumber = XCPonCanReceiveOnly(aReceive, 12, oSerial)

          If intReceiveNumber >= 0 Then
            ' An answer to the inverted request must carry the bitwise complement of the bytes
            ' checked in the first pass, e.g. &H58 Xor &HFF = &HA7.
            If aReceive(4) <> &HA7 Then
              Return -167
            ElseIf aReceive(5) <> &HBC Then
              Return -188
            ElseIf aReceive(6) <> &HAF Then
              Return -175
            End If

            oSlaveAdress.aSlaveAdress = {aReceive(9), _
                                         aReceive(10), _
                                         aReceive(0), _
                                         aReceive(1)}

            aStoreSRxID.Add(oSlaveAdress)
          End If
        Loop Until intReceiveNumber <= 0
      Catch ex As Exception
        Return -7
      End Try

      If aStoreSTxID.Count = 0 Then
        Return -1
      End If
      ' Both passes must find the same slaves. A count difference returns -2 and leaves oResult at
      ' UNKNOWN. Differing entries are reported below with DIFFERENT_NUMBER_OF_SLAVES_DETECTED.
      If aStoreSTxID.Count <> aStoreSRxID.Count Then
        Return -2
      End If

      ' Sort arrays 
      aStoreSTxID.Sort()
      ' Sorting uses SSlaveAdress.CompareTo, which orders by bytes 0 and 1 only. This lines up the
      ' entries of both passes position by position when their send addresses differ.
      aStoreSRxID.Sort()

      For intStoreCounter As Integer = 0 To aStoreSTxID.Count - 1
        ' Compare if the STxIDLists and the RTxIDLists have the same elments at the same position
        If aStoreSTxID(intStoreCounter).aSlaveAdress.Length <> 4 Or _
           aStoreSRxID(intStoreCounter).aSlaveAdress.Length <> 4 Then

          Return -4
        End If

        If aStoreSTxID(intStoreCounter).aSlaveAdress(0) <> aStoreSRxID(intStoreCounter).aSlaveAdress(0) Or _
           aStoreSTxID(intStoreCounter).aSlaveAdress(1) <> aStoreSRxID(intStoreCounter).aSlaveAdress(1) Or _
           aStoreSTxID(intStoreCounter).aSlaveAdress(2) <> aStoreSRxID(intStoreCounter).aSlaveAdress(2) Or _
           aStoreSTxID(intStoreCounter).aSlaveAdress(3) <> aStoreSRxID(intStoreCounter).aSlaveAdress(3) Then

          oResult = IMultiDeviceControlbox.EnumCANError.DIFFERENT_NUMBER_OF_SLAVES_DETECTED
          Return -252
        End If

        ' Evaluate TX address twice
        ' USBCAN2 device might sometimes reply a message key despite correct ID seed, 
        ' only first message from controlbox is an answer in case of iCAN detection
        If intStoreCounter = 0 Then
          ' oSlaveAdress holds the previous entry. The list is sorted by bytes 0 and 1, so equal
          ' send addresses are adjacent and comparing with the previous entry finds every
          ' duplicate TX address.
          oSlaveAdress = aStoreSTxID(0)
        Else
          ' This test is done even before counting for possible slaves to avoid unexpected behaviour when connecting multiple EA5006/5007 devices
          If oSlaveAdress.aSlaveAdress(0) = aStoreSTxID(intStoreCounter).aSlaveAdress(0) And oSlaveAdress.aSlaveAdress(1) = aStoreSTxID(intStoreCounter).aSlaveAdress(1) Then
            oResult = IMultiDeviceControlbox.EnumCANError.DUPLICATE_TX_ADDRESS_ERROR
            Return -250
          End If
          ' The RX address is compared with every earlier entry, because equal RX addresses need
          ' not be adjacent in send-address order.
          For intPrevCounter As Integer = 0 To intStoreCounter - 1
            If aStoreSTxID(intPrevCounter).aSlaveAdress(2) = aStoreSTxID(intStoreCounter).aSlaveAdress(2) And aStoreSTxID(intPrevCounter).aSlaveAdress(3) = aStoreSTxID(intStoreCounter).aSlaveAdress(3) Then
              oResult = IMultiDeviceControlbox.EnumCANError.DUPLICATE_RX_ADDRESS_ERROR
              Return -251
            End If
          Next
          oSlaveAdress = aStoreSTxID(intStoreCounter)
        End If
      Next

      ' Entries are appended and lbSlaveList is not cleared. It must not be Nothing, and the
      ' returned count includes anything it already held.
      For inCounter As Integer = 0 To aStoreSTxID.Count - 1
        lbSlaveList.Add(aStoreSTxID(inCounter).aSlaveAdress)
      Next

      oResult = IMultiDeviceControlbox.EnumCANError.NONE
      Return lbSlaveList.Count
    End Function

    Friend Shared Function XCPonCanSendOnly(ByVal aToSend As Byte(), oSerial As IPortWrapper) As Integer
      ' The frame is &H42, the broadcast address, the payload length, the payload and a checksum
      ' over every byte before it. A 6-byte GET_SLAVE_ID gives an 11-byte frame and a return value
      ' of 7, the payload plus checksum.
      Dim aCommandWithHeaderAndChSum As Byte() = New Byte() {&H42, BROADCAST_ADRESS(0), BROADCAST_ADRESS(1), CByte(aToSend.Length)}

      Try
        ReDim Preserve aCommandWithHeaderAndChSum(3 + aToSend.Length + 1)
        aToSend.CopyTo(aCommandWithHeaderAndChSum, 4)
        aCommandWithHeaderAndChSum(aCommandWithHeaderAndChSum.Length - 1) = CalculateCheckSum(aCommandWithHeaderAndChSum, aCommandWithHeaderAndChSum.Length - 1)

        oSerial.Write(aCommandWithHeaderAndChSum, 0, aCommandWithHeaderAndChSum.Length)
        Return aCommandWithHeaderAndChSum.Length - 4

      Catch ex As Exception
        Return -1
      End Try
    End Function

    Friend Shared Function XCPonCanReceiveOnly(ByRef aReceive As Byte(), iLength As Integer, oSerial As IPortWrapper) As Integer
      Dim intReadBytes As Integer = 0
      ' Issue[EA10150]	#740	CAN baud rate must be specified in USB_CAN_SDK
      ' The USB device is receiving now on all baud rates. 
      ' Avoids missing bytes for faster baudrates.


      Try
        ' One extra byte is read for the checksum, so the caller's 12 becomes a 13-byte read.
        iLength += 1
        ReDim aReceive(iLength - 1)
        ' WaitForBytesReceivedStatic always gives up after 100 ms, whatever the port's ReadTimeout
        ' is. During discovery, this quiet period after the last answer is what ends the
        ' collection.
        If WaitForBytesReceivedStatic(iLength, oSerial) < 0 Then
          Return -1
        End If
        If oSerial.BytesToRead >= iLength Then
          intReadBytes = oSerial.Read(aReceive, 0, iLength)
          If intReadBytes <> iLength Then
            Return -4
          End If

          If aReceive(aReceive.Length - 1) <> CalculateCheckSum(aReceive, aReceive.Length - 1) Then
            Return -3
          End If
        Else
          Return -2
        End If
      Catch ex As Exception
        Return -4
      End Try

      ' A 13-byte read 42 a0 a1 08 d0..d7 ck is shifted left by one byte and cut to 4 + length
      ' bytes, leaving a0 a1 08 d0..d7 ck. After this, index 2 holds the length and data byte k
      ' sits at index 3 + k. A length byte of 8 fills the 13 bytes exactly. A frame that does not
      ' start with &H42 returns -42.
      If aReceive(0) = &H42 Then
        'overwrites the first byte with last 19 bytes 
        Array.Copy(aReceive, 1, aReceive, 0, 3 + aReceive(3) + 1) '(this function will helps for iCan ,Can network)
        ReDim Preserve aReceive(3 + aReceive(2) + 1 - 1)
        ' A full 13-byte read returns 12, the count without the dropped &H42 header byte.
        Return intReadBytes - 1
      Else
        Return -42
      End If
    End Function

#End Region

#Region "Firmware flash(iCAN, USBCAN, CAN)"

    ''' <summary>
    ''' The S0 reset is sent only after a GLOBAL or FACTORY_OR_PRODUCTION commit, and only when
    ''' bAvoidS0 is False. A failed reset is reported as -40.
    ''' </summary>
    Protected Overrides Function ParameterCommitSuccessPostHook(EParameterType As EnumParameterType, bAvoidS0 As Boolean) As Integer
      ' ICAN requires an reset after a parameter commit if factory parameters a written
      ' 
      ' Transfer communication to default to send the reset command
      Dim iSuperiorReturnValue As Integer

      If bAvoidS0 = False AndAlso _
         (EParameterType = EnumParameterType.PARAMETER_GLOBAL Or EParameterType = EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) Then
        iSuperiorReturnValue = SendS0ResetCommand()
      Else
        Return 0
      End If

      If iSuperiorReturnValue < 0 Then
        iSuperiorReturnValue = -40
      End If

      Return iSuperiorReturnValue
    End Function
#End Region

#Region "Parameter handling, SmartParameters, AutomaticCommit"
    ''' <summary>
    ''' Reads the value for a given parameter
    ''' </summary>
    ''' <param name="iParameterID">Parameter to read, iCAN parameter mapping is used</param>
    ''' <param name="aReadData">
    ''' <para>Read data buffer</para>
    ''' <para>Align the byte order in that way, e.g when Short the LSB comes first. Littel Endian. Except for 8 bit values</para></param>
    ''' <param name="iBytesToRead">Bytes to read</param>
    ''' <param name="bFirstRead">If True locks the communication and sets CRO to transfer settings</param>
    ''' <returns>0 if executed successfully,
    ''' -X in case of problem</returns>
    ''' <remarks>In iCAN byte 0 of the data block read from the device represents the first byte in the CanTx list.</remarks>
    Public Overloads Function Read(iParameterID As Integer, ByRef aReadData As Byte(), iBytesToRead As Integer, bFirstRead As Boolean) As Integer
      Return Read(EnumParameterType.PARAMETER_GLOBAL, iParameterID, aReadData, iBytesToRead, bFirstRead)
    End Function

    ''' <summary>
    ''' Reads the value for a given parameter
    ''' </summary>
    ''' <param name="oParameterType">Type of parameter, ratio, factory or application parameter</param>
    ''' <param name="iParameterID">Parameter to read, iCAN parameter mapping is used</param>
    ''' <param name="aReadData">
    ''' <para>Read data buffer</para>
    ''' <para>Align the byte order in that way, e.g when Short the LSB comes first. Littel Endian. Except for 8 bit values</para></param>
    ''' <param name="iBytesToRead">Bytes to read</param>
    ''' <param name="bFirstRead">If True locks the communication and sets CRO to transfer settings</param>
    ''' <returns>0 if executed successfully,
    ''' -X in case of problem</returns>
    ''' <remarks>In iCAN byte 0 of the data block read from the device represents the first byte in the CanTx list.</remarks>
    Public Overrides Function Read(oParameterType As EnumParameterType, iParameterID As Integer, ByRef aReadData As Byte(), iBytesToRead As Integer, bFirstRead As Boolean) As Integer
      Dim ReadingSucess As Integer
      Dim CRO As Integer
      ' aReadData is replaced by a new array of iBytesToRead bytes, so iBytesToRead 0 gives an
      ' empty array.
      ReDim aReadData(iBytesToRead - 1)
      Dim aCMD As Byte() = New Byte(CMD_USER_COMMAND_READ_SINGLE_PARAMETER.Length + 1) {}
      Array.Copy(CMD_USER_COMMAND_READ_SINGLE_PARAMETER, aCMD, CMD_USER_COMMAND_READ_SINGLE_PARAMETER.Length)

      ' Only the low 16 bits of iParameterID are sent, high byte first. On a little-endian host
      ' GetBytes is reversed to big-endian and bytes 2 and 3 are taken, so 0x0102 becomes 01 02.
      Dim aIDBytes As Byte() = BitConverter.GetBytes(iParameterID)
      If BitConverter.IsLittleEndian Then
        Array.Reverse(aIDBytes)
      End If

      ' Copy the 2 bytes of the parameter ID to the command array directly behind the command
      Array.Copy(aIDBytes, 2, aCMD, CMD_USER_COMMAND_READ_SINGLE_PARAMETER.Length, 2)


      ' With bFirstRead False, no unlock is sent and CRO keeps its default 0, so the check below
      ' passes. An earlier call must have done the unlock.
      If bFirstRead = True Then
        CRO = UnlockProtectedRessource(Communication.ControlBoxXCP.EnumRESOURCES.MTAandDAQ)
      End If

      If CRO < 0 Then
        Return -10
      End If
      ReadingSucess = XCPUserCommand(aCMD, aReadData, iBytesToRead)

      If ReadingSucess <> 0 Then
        Return -20
      End If

      Return 0
    End Function
    ''' <summary>
    ''' Writes the given value to the EA5134
    ''' </summary>
    ''' <param name="iParameterID"> Parameter to write</param>
    ''' <param name="aWriteData">
    ''' <para>Data to write (only the value WITHOUT iParameterID and length)</para>
    ''' <para>Align the byte order in that way, e.g when Short the LSB comes first. Littel Endian. Except for 8 bit values</para></param>
    ''' <param name="bFirstWrite">If True locks the communication and sets CRO to transfer settings</param>
    ''' <returns>0 if executed successfully, 
    ''' -X in case of problem </returns>
    ''' <remarks></remarks>
    Public Overloads Function Write(iParameterID As Integer, aWriteData As Byte(), bFirstWrite As Boolean) As Integer
      Return Write(EnumParameterType.PARAMETER_GLOBAL, iParameterID, aWriteData, bFirstWrite)
    End Function
    ''' <summary>
    ''' Writes the given value to the EA5134
    ''' </summary>
    ''' <param name="oParameterType">Type of parameter, ratio, factory or application parameter</param>
    ''' <param name="iParameterID"> Parameter to write</param>
    ''' <param name="aWriteData">
    ''' <para>Data to write (only the value WITHOUT iParameterID and length)</para>
    ''' <para>Align the byte order in that way, e.g when Short the LSB comes first. Littel Endian. Except for 8 bit values</para></param>
    ''' <param name="bFirstWrite">If True locks the communication and sets CRO to transfer settings</param>
    ''' <returns>0 if executed successfully, 
    ''' -X in case of problem </returns>
    ''' <remarks></remarks>
    Public Overrides Function Write(oParameterType As EnumParameterType, iParameterID As Integer, aWriteData As Byte(), bFirstWrite As Boolean) As Integer
      Dim WrittinigSucess As Integer
      Dim CRO As Integer
      ' The layout is the command bytes, then 2 ID bytes, then the value. aWriteData must not be
      ' Nothing.
      Dim aCMD As Byte() = New Byte(CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length + 2 + aWriteData.Length - 1) {}
      Array.Copy(CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER, aCMD, CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length)

      Dim aIDBytes As Byte() = BitConverter.GetBytes(iParameterID)
      If BitConverter.IsLittleEndian Then
        Array.Reverse(aIDBytes)
      End If

      ' Copy the 2 bytes of the parameter ID to the command array directly behind the command
      Array.Copy(aIDBytes, 2, aCMD, CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length, 2)

      Array.Copy(aWriteData, 0, aCMD, CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length + 2, aWriteData.Length)

      If bFirstWrite = True Then
        CRO = UnlockProtectedRessource(Communication.ControlBoxXCP.EnumRESOURCES.MTAandDAQ)
      End If

      If CRO < 0 Then
        Return -10
      End If
      WrittinigSucess = XCPUserCommand(aCMD)

      If WrittinigSucess <> 0 Then
        Return -20
      End If
        Return 0

    End Function

    Public Overrides Function SingleParameterCommit(EParameterType As EnumParameterType) As Integer
      Dim iReturnValue As Integer = 0


      ' Flags are handled in the order GLOBAL, FACTORY_OR_PRODUCTION, ADAPTIVE. The first failure
      ' returns at once and leaves earlier commits in place.
      If (EParameterType And EnumParameterType.PARAMETER_GLOBAL) = EnumParameterType.PARAMETER_GLOBAL Then
        ' Commit application and factory parameters
        iReturnValue = SingleParameterCommitInternal(EnumParameterType.PARAMETER_GLOBAL)

        If iReturnValue < 0 Then
          Return iReturnValue
        End If
      End If

      If (EParameterType And EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) = EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION Then
        ' Commit factory parameters only
        iReturnValue = SingleParameterCommitInternal(EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION)

        If iReturnValue < 0 Then
          Return iReturnValue
        End If
      End If

      If (EParameterType And EnumParameterType.PARAMETER_ADAPTIVE) = EnumParameterType.PARAMETER_ADAPTIVE Then
        ' Commit adaptive parameters only
        iReturnValue = SingleParameterCommitInternal(EnumParameterType.PARAMETER_ADAPTIVE)

        If iReturnValue < 0 Then
          Return iReturnValue
        End If
      End If

      ' Returns -1 only when none of the three flags is set, in which case nothing was sent.
      If (EParameterType And EnumParameterType.PARAMETER_GLOBAL) <> EnumParameterType.PARAMETER_GLOBAL And _
          (EParameterType And EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) <> EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION And _
          (EParameterType And EnumParameterType.PARAMETER_ADAPTIVE) <> EnumParameterType.PARAMETER_ADAPTIVE Then
        Return -1
      End If

      Return 0
    End Function

    Protected Overridable Function SingleParameterCommitInternal(ByVal EParameterType As EnumParameterType) As Integer
      Dim iReturnValue As Integer
      Dim aCMD_Data As Byte() = New Byte(3) {}

      Select Case EParameterType
        Case EnumParameterType.PARAMETER_GLOBAL
          aCMD_Data = CMD_XSAVE_SUBCMD_APPLICATION_PARAMETER
        Case EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
          aCMD_Data = CMD_XSAVE_SUBCMD_FACTORY_PARAMETER
        Case EnumParameterType.PARAMETER_ADAPTIVE
          aCMD_Data = CMD_XSAVE_SUBCMD_ADATIVE_PARAMETER
        Case Else
          Return -1
      End Select

      ' The layout is the commit command, the 2-byte XSAVE code and then the 4-byte subcommand.
      ' For GLOBAL it ends in 00 00 00 0B.
      Dim aCMD As Byte() = New Byte(CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length + CMD_PARAMETER_XSAVE.Length + aCMD_Data.Length - 1) {}
      Array.Copy(CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER, aCMD, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length)
      Array.Copy(CMD_PARAMETER_XSAVE, 0, aCMD, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length, 2)
      Array.Copy(aCMD_Data, 0, aCMD, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length + 2, aCMD_Data.Length)

      ' The resource is unlocked on every commit, not only the first one.
      iReturnValue = UnlockProtectedRessource(Communication.ControlBoxXCP.EnumRESOURCES.MTAandDAQ)

      If iReturnValue < 0 Then
        Return -10
      End If

      Dim iTimeout As Integer
      Dim iRawReadRetries As Integer
      Dim iDataReadRetries As Integer
      Dim bDataReadOnErrorRetries As Boolean

      ' Configuration part to read data of the controlbox parameters
      iTimeout = ReadTimeout
      iRawReadRetries = TransferRetriesRawPacket
      iDataReadRetries = TransferRetriesData
      bDataReadOnErrorRetries = TransferRetriesDataOnErrorReturn

      Try
        ReadTimeout = TIMEOUT_PARAMETER_COMMIT
      Catch ex As Exception
        Return -15
      End Try

      ' The save is sent exactly once, with TIMEOUT_PARAMETER_COMMIT as read timeout. The previous
      ' timeout and retry settings are restored before the result is checked, so they also come
      ' back after a failed command.
      TransferRetriesRawPacket = 0
      TransferRetriesData = 0
      TransferRetriesDataOnErrorReturn = False

      ' If the command answer has lost or there is no answer, timeout takes 90 sec, so the USB2LogicDrive is listening once again with 20000ms.
      ' System response should suffice here
      iReturnValue = XCPUserCommand(aCMD)

      ' System response should suffice here
      Try
        ReadTimeout = iTimeout
      Catch ex As Exception
        Return -20
      End Try

      TransferRetriesRawPacket = iRawReadRetries
      TransferRetriesData = iDataReadRetries
      TransferRetriesDataOnErrorReturn = bDataReadOnErrorRetries
      If iReturnValue <> 0 Then
        Return -30
      End If

      Return 0
    End Function
    ' ==========================================================================================================
    Friend Overrides Function UnlockProtectedRessource(ERessourceToUnlock As ControlBoxXCP.EnumRESOURCES) As Integer
      ' Programming uses the UnknownXCPControlbox seed with the standard XCP seed type. Every
      ' other resource uses this class's SEED_PATTERN with the LOGICDRIVE seed type.
      If ERessourceToUnlock = Communication.ControlBoxXCP.EnumRESOURCES.Programming Then
        Return XCPUnlockProtectedRessource(ERessourceToUnlock, UnknownXCPControlbox.SEED_PATTERN, ControlBoxXCP.EnumSeedType.STANDARDXCP)
      Else
        Return XCPUnlockProtectedRessource(ERessourceToUnlock, SEED_PATTERN, ControlBoxXCP.EnumSeedType.LOGICDRIVE)
      End If
    End Function

    Protected Overrides Function BeginParameterDownloadAdaptive() As Integer
      ' Units reporting a user command protocol above 0.0 use the generic path. Older units get
      ' the dedicated begin command.
      If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(0, 0)) > 0 Then
        Return BeginParameterDownloadInternal(EnumParameterType.PARAMETER_ADAPTIVE)
      End If

      Return BeginParameterDownloadBase(CMD_USER_COMMAND_BEGIN_ADAPTIVE_PARAMETER_DOWNLOAD)
    End Function

    Protected Overrides Function ParameterCommitAdaptive(ByRef oCommitError As EnumXCPCommitError) As Integer
      If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(0, 0)) > 0 Then
        Return ParameterCommit(EnumParameterType.PARAMETER_ADAPTIVE, True, oCommitError)
      End If

      ' On this legacy path a fresh EnumXCPCommitError is passed, so oCommitError keeps the value
      ' the caller gave it.
      Return ParameterCommitBase(CMD_USER_COMMAND_COMMIT_ADAPTIVE_PARAMETERS, New EnumXCPCommitError)
    End Function

    Protected Overrides Function BeginParameterDownloadFactory() As Integer
      If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(0, 0)) > 0 Then
        Return BeginParameterDownloadInternal(EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION)
      End If

      Return BeginParameterDownloadBase(CMD_USER_COMMAND_BEGIN_FACTORY_PARAMETER_DOWNLOAD)
    End Function

    Protected Overrides Function ParameterCommitFactory(bAvoidS0 As Boolean, ByRef oCommitError As EnumXCPCommitError) As Integer
      Dim iCommitFactoryParameters As Integer
      Dim iSuccessPostHook As Integer

      If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(0, 0)) > 0 Then
        Return ParameterCommitInternal(EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, oCommitError)
      End If

      ' The post hook, which may send the S0 reset, runs only after a successful legacy commit.
      iCommitFactoryParameters = ParameterCommitBase(CMD_USER_COMMAND_COMMIT_FACTORY_PARAMETERS, New EnumXCPCommitError)
      If iCommitFactoryParameters < 0 Then
        Return iCommitFactoryParameters
      End If

      iSuccessPostHook = ParameterCommitSuccessPostHook(EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0)

      Return iSuccessPostHook
    End Function

    ''' <summary>
    ''' Get the software version of the different software parts and the hardware version
    ''' </summary>
    ''' <param name="SVersionInfo">Return the version Information structure</param>
    ''' <returns>0 if executed successfully,
    ''' -X in case of problem</returns>
    ''' <remarks>
    ''' </remarks>
    Public NotOverridable Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As Integer
      Dim iReturn As Integer = GetVersionInternal(SVersionInfo)

      ' These fields are set only on success. Because the method is NotOverridable, subclasses
      ' cannot change them.
      If iReturn = 0 Then
        SVersionInfo.DeviceClass = EnumDeviceClass.XCPOnCANDevices
        SVersionInfo.MultiDeviceSupport = True
        SVersionInfo.CANDevice = True

        SVersionInfo.Endianess = IControlBox.enEndian.BigEndian
      End If

      Return iReturn
    End Function
#End Region

#Region "Firmwareflash and bootloader"
    ''' <summary>
    ''' Switch XCP-on-CAN AdapterBoard in Sniffer mode (send burst), waiting for initial answer
    ''' </summary>
    ''' <returns>0 if no error, </returns>
    ''' <remarks></remarks>
    Public Overrides Function SendBurst() As Boolean
      ' Wait for the System wake up to be send
      SendSystemWakeUp(20000)

      Return IsOnline()
    End Function

    Public Overrides Function IsOnline() As Boolean
      Return IsAlive(-1, -1)
    End Function

    ''' <summary>
    ''' Check if device is alive (only internally used)
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function IsAlive() As Boolean
      ' Makes up to three connection attempts: a plain check, a check after an extra wake-up, and
      ' a last one after 150 ms. Each attempt re-runs InitSerialInterface, which sends a wake-up
      ' of its own.
      Dim iDateTimeNow As DateTime = DateTime.Now

      ' Autodetect every second
      ' Otherwise time is increased after every retry (sendBurst, etc.)
      ' no further auto check and no retries
      If IsAlive(-1, -1) = True Then
        Return True
      End If

      ' Increased the sleep time between the retries
      ' If the system wake up starts as to late
      If SendBurst() = True Then
        Return True
      End If

      System.Threading.Thread.Sleep(150)

      If IsOnline() Then
        Return True
      End If

      Return False
    End Function

    ''' <summary>
    ''' Negative arguments select the defaults ReadTimeout 100 and TransferRetriesData 5. Raw packet
    ''' retries are 0, and an error answer is sent again. The caller's settings are restored before
    ''' the result is evaluated, also when the connect fails.
    ''' </summary>
    Public Overloads Function IsAlive(intNumberOfRetries As Integer, intTimeout As Integer) As Boolean
      Dim iReturnValue As Integer
      Dim iTimeout As Integer
      Dim iRawReadRetries As Integer
      Dim iDataReadRetries As Integer
      Dim bDataOnErrorReadRetries As Boolean


      ' The port is set up again first, which resets the line settings and sends a wake-up.
      iReturnValue = InitSerialInterface()

      If iReturnValue < 0 Then
        Return False
      End If

      ' Configuration part to read data of the controlbox parameters
      iTimeout = ReadTimeout
      iRawReadRetries = TransferRetriesRawPacket
      iDataReadRetries = TransferRetriesData
      bDataOnErrorReadRetries = TransferRetriesDataOnErrorReturn

      Try
        If intTimeout >= 0 Then
          ReadTimeout = intTimeout
        Else
          ReadTimeout = 100
        End If
      Catch ex As Exception
        Return False
      End Try

      ' IEstablish that the next answer form the controlbox should be recocgnized
      TransferRetriesRawPacket = 0

      If intNumberOfRetries >= 0 Then
        TransferRetriesData = intNumberOfRetries
      Else
        TransferRetriesData = 5
      End If

      ' Establish that the next answer from the controlbox should cause a retransfer
      TransferRetriesDataOnErrorReturn = True

      iReturnValue = XCPConnect(EConnectMode, SConnectInfo)


      Try
        ReadTimeout = iTimeout
      Catch ex As Exception
        Return False
      End Try

      TransferRetriesRawPacket = iRawReadRetries
      TransferRetriesData = iDataReadRetries
      TransferRetriesDataOnErrorReturn = bDataOnErrorReadRetries

      If iReturnValue < 0 Then
        Return False
      End If

      Return True
    End Function

    ''' <summary>
    ''' Sends the system wake up signal to USB2LogicDrive
    ''' </summary>
    ''' <param name="iTime">Time to wait for the response to be send</param>
    ''' <returns>0 if everything works well</returns>
    ''' <remarks></remarks>
    Public Function SendSystemWakeUp(iTime As Integer) As Integer
      Return USB2LogicDrive.SendSystemWakeUp(oSerial, iTime)
    End Function


    ''' <summary>
    ''' <para>Send the reset command to the boot loader</para>
    ''' </summary>
    ''' <returns>0 if executed succesfully, 
    ''' -X in case of problem</returns>
    ''' <remarks>The baudrate is changed to 115200 after S0.
    ''' The initialisation function of the serial port has to be called again</remarks>
    Public Overrides Function SendS0ResetCommand() As Integer
      Dim iReturnValue As Integer

      ' From user command protocol 1.1 on, the reset command takes a mode byte, 0 for S0. Older
      ' units get the dedicated S0 command.
      If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(1, 1)) >= 0 Then
        Const MODE_S0 As Byte = 0
        Dim aCMD = New Byte(1) {}
        aCMD(0) = CMD_USER_COMMAND_RESET(0)
        aCMD(1) = MODE_S0

        iReturnValue = XCPUserCommand(aCMD)
      Else
        iReturnValue = XCPUserCommand(CMD_USER_COMMAND_DO_S0)
      End If

      If iReturnValue <> 0 Then
        Return -10
      End If

      Return 0
    End Function

    Public Overrides Function SendS0ReloadDefault() As Integer
      Dim iReturnValue As Integer

      ' Same scheme with mode 1. ReconnectAfterFlashing is called only on success, and its result
      ' does not change the 0 returned.
      If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(1, 1)) >= 0 Then
        Const MODE_RELOAD_DEFAULT As Byte = 1
        Dim aCMD = New Byte(1) {}
        aCMD(0) = CMD_USER_COMMAND_RESET(0)
        aCMD(1) = MODE_RELOAD_DEFAULT

        iReturnValue = XCPUserCommand(aCMD)
      Else
        iReturnValue = XCPUserCommand(CMD_USER_COMMAND_RELOAD_DEFAULT_ADAPTIVE_PARAMETERS)
      End If

      If iReturnValue <> 0 Then
        Return -10
      Else
        ReconnectAfterFlashing()
      End If

      Return 0
    End Function

#End Region

#End Region

  End Class
End Namespace
