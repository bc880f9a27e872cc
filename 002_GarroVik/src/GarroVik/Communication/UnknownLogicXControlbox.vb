' Talks to a family of serial-attached control units through an IPortWrapper. Each request is
' framed as command bytes plus an XOR checksum, and each reply is checked for an acknowledge byte,
' the requested data and a trailing checksum. The public operations (version, name, lock state,
' memory read, write, clear and image, reset) go through TransferData, which adds and checks the
' framing and retries, down to TransferRawPacket, which writes the packet and polls the port until
' the expected byte count arrives. Unlock and name queries build their own checksummed packets and
' call TransferRawPacket directly. All methods share one port and the timeout and retry fields,
' which IsAlive briefly lowers for a quick probe and then restores.
Option Explicit On
Option Strict On
Namespace Garrovik.Communication

  '''<summary>General class used to represent an abstraction of the Logic devices. Additional settings for the serial interface can be made.</summary>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
  Public Class UnknownLogicXControlbox
    Inherits ControlBox

#Region "Constants"
    Private Const RECEIVE_THREAD_SLEEP_TIME As Integer = 10  'Specifies the delay between two attempts trying to read bytes from serial interface in milliseconds.
    Private Const TIMEOUT_READ As Integer = 1000  'Specifies the maximum time to wait for a succesfully reading from serial interface in milliseconds.
    Private Const TIMEOUT_WRITE As Integer = 1000  'Specifies the maximum time to wait for a succesfully writing to serial interface in milliseconds.
    ''' <summary>
    ''' Read timeout in milliseconds that IsAlive applies while probing, so a silent unit is given
    ''' up on quickly.
    ''' </summary>
    Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100
    ''' <summary>
    ''' Extra attempts after the first in TransferRawPacket; with 1, each raw packet is sent up to
    ''' twice.
    ''' </summary>
    Private Const TRANSFER_RETRIES_RAW_PACKET As Integer = 1
    ''' <summary>
    ''' Extra attempts after the first in TransferData, each of which runs the full set of raw
    ''' attempts.
    ''' </summary>
    Private Const TRANSFER_RETRIES_DATA As Integer = 1
    '
    'Protocoll constants
    Public Const CONTROLBOX_CONFIRMBYTE_LOGIC_S As Byte = &HC3
    ''' <summary>
    ''' Like the byte above, an acknowledge byte: TransferData accepts a reply whose first byte is
    ''' any of these three, and GetControlboxName uses them to tell the unit families apart.
    ''' </summary>
    Public Const CONTROLBOX_CONFIRMBYTE_LOGIC_K As Byte = &HE9
    Public Const CONTROLBOX_CONFIRMBYTE_CBXi As Byte = &HE7
    ''' <summary>
    ''' Upper bound for the send and receive data lengths in TransferData and the size of the image
    ''' MemoryGetImage builds; the &amp;H800 addresses walked by MemoryClear and MemoryGetImage
    ''' equal this value.
    ''' </summary>
    Public Const EEPROM_SIZE As Integer = 2048
    Public Const EEPROM_WRITE_1BYTE As Byte = &H14 'Opcode to write one byte to control unit memory
    Public Const EEPROM_WRITE_2BYTES As Byte = &H15
    ''' <summary>
    ''' &amp;H21 and &amp;H22 are the command bytes Read sends for a single byte and for a pair; the
    ''' pair write &amp;H15 above is used by Write, WatchdogReset, DataSave and DataClear.
    ''' </summary>
    Public Const EEPROM_READ_1BYTE As Byte = &H21
    Public Const EEPROM_READ_2BYTES As Byte = &H22
    ''' <summary>
    ''' Same values as the first bytes BoxUnlock and BoxMasterUnlock put in their packets.
    ''' </summary>
    Public Const CONTROLBOX_UNLOCK As Byte = &H91
    Public Const CONTROLBOX_MASTER_UNLOCK As Byte = &H90
    Public Const EEPROM_WERKAUFTRAG_LOGICS As Integer = &H490
    Public Const EEPROM_SERIAL_LOGICS As Integer = &H492
    Public Const EEPROM_TESTCHECK_LOGICS As Integer = &H495
#End Region

#Region "Members"
    ''' <summary>
    ''' Setting this pushes the value to the port at once; InitSerialInterface reapplies the stored
    ''' value, so it survives a reinitialization.
    ''' </summary>
    Public Property ReadTimeout As Integer
      Get
        Return iTimeoutRead
      End Get
      Set(value As Integer)
        iTimeoutRead = value
        oSerial.ReadTimeout = iTimeoutRead
      End Set
    End Property
    Public Property WriteTimeout As Integer
      Get
        Return iTimeoutWrite
      End Get
      Set(value As Integer)
        iTimeoutWrite = value
        oSerial.WriteTimeout = iTimeoutWrite
      End Set
    End Property
    ''' <summary>
    ''' Retries after the first attempt: 0 means one send, and a negative value makes
    ''' TransferRawPacket send nothing and return 0.
    ''' </summary>
    Public Property TransferRetriesRawPacket As Integer
      Get
        Return iTransferRetriesRawPacket
      End Get
      Set(value As Integer)
        iTransferRetriesRawPacket = value
      End Set
    End Property
    ''' <summary>
    ''' Retries after the first TransferData attempt; a negative value skips its transfer loop
    ''' entirely and TransferData returns 0.
    ''' </summary>
    Public Property TransferRetriesData As Integer
      Get
        Return iTransferRetriesData
      End Get
      Set(value As Integer)
        iTransferRetriesData = value
      End Set
    End Property

    Private iTimeoutRead As Integer = TIMEOUT_READ
    Private iTimeoutWrite As Integer = TIMEOUT_WRITE
    Private iTransferRetriesRawPacket As Integer = TRANSFER_RETRIES_RAW_PACKET
    Private iTransferRetriesData As Integer = TRANSFER_RETRIES_DATA
    ''' <summary>
    ''' The single port every transfer in this class uses; it is assigned in the constructor and
    ''' configured by InitSerialInterface.
    ''' </summary>
    Protected Friend oSerial As IPortWrapper

    ''' <summary>
    ''' Defaults the public constructor passes to the base class; derived classes supply their own
    ''' type and name through the protected constructor.
    ''' </summary>
    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "Unknown"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.UnknownLogicX
    Friend Shared C_DEVICECLASS_TYPE As Communication.EnumDeviceClass = Communication.EnumDeviceClass.LogicXDevices
#End Region

#Region "Constructors"
    Public Sub New(oSerialInterfaceInstance As IPortWrapper)
      Me.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    End Sub
    ''' <summary>
    ''' Each instance gets fresh dictionaries: the name map keys the four known identifiers to their
    ''' device enums, and the display-name dictionary starts empty.
    ''' </summary>
    Protected Sub New(oSerialInterfaceInstance As IPortWrapper, oCBType As Communication.EnumDevice, sCBName As String)
      MyBase.New(C_DEVICECLASS_TYPE, oCBType, sCBName)
      oSerial = oSerialInterfaceInstance

      SupportedDeviceTypeDeviceVariantDisplayNames = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
      SupportedDeviceNameEnums = New Dictionary(Of String, Communication.EnumDevice)

      ' ContainsKey keeps Add from throwing if two identifiers happen to be equal.
      If (SupportedDeviceNameEnums.ContainsKey(LogicS.C_CONTROLBOX_IDENTIFIER) = False) Then SupportedDeviceNameEnums.Add(LogicS.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.LogicS)
      If (SupportedDeviceNameEnums.ContainsKey(LogicB.C_CONTROLBOX_IDENTIFIER) = False) Then SupportedDeviceNameEnums.Add(LogicB.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.LogicB)
      If (SupportedDeviceNameEnums.ContainsKey(LogicK.C_CONTROLBOX_IDENTIFIER) = False) Then SupportedDeviceNameEnums.Add(LogicK.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.LogicK)
      If (SupportedDeviceNameEnums.ContainsKey(CBXi.C_CONTROLBOX_IDENTIFIER) = False) Then SupportedDeviceNameEnums.Add(CBXi.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.CBXI)

      If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.NotDefined) Then SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.NotDefined)
      If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.UNKNOWN) Then SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.UNKNOWN)
    End Sub
#End Region

#Region "Internal communication"
    ''' <summary>
    ''' XOR of the first iBytes bytes, starting from zero, so zero bytes gives 0. Example:
    ''' {&amp;H22, &amp;H80, &amp;H00} gives &amp;H22 Xor &amp;H80 = &amp;HA2, then Xor &amp;H00 =
    ''' &amp;HA2. A receiver checks a packet by XORing every byte before the checksum and comparing
    ''' the result with the last byte.
    ''' </summary>
    Public Shared Function CalculateCheckSum(ByRef aData() As Byte, ByVal iBytes As Integer) As Byte
      Dim bChecksum As Byte = 0
      For i As Integer = 0 To iBytes - 1
        bChecksum = bChecksum Xor aData(i)
      Next
      Return bChecksum
    End Function
    ''' <summary>
    ''' CRC over the character codes of the string, processing the most significant bit of each
    ''' first, with generator &amp;H1021 and a register that starts at 0; the &amp;H7FFF mask before
    ''' each shift keeps 16 bits. Example: one character with code 1 leaves the register at 0 for
    ''' bits 7 to 1, then bit 0 differs from the register's top bit, so the result is 0 * 2 Xor
    ''' &amp;H1021 = &amp;H1021. An empty string returns 0.
    ''' </summary>
    Public Function CalculateCRC16(ByVal strInput As String) As Integer
      ' Masks 1, 2, 4 up to 128, used to test each data bit.
      Dim iBit(0 To 7) As Integer
      For i As Integer = 0 To 7
        iBit(i) = CInt(Math.Pow(2, i))
      Next
      'CRC-Register initialisieren
      Dim lReg As Long = 0
      Dim iData As Integer
      Dim index As Integer
      Dim iLen As Integer
      'Alle Bytes des Prüfstrings durchlaufen
      iLen = Len(strInput)
      For index = 1 To iLen
        'Byte zur Bearbeitung auswaehlen
        iData = Asc(Mid(strInput, index, 1))
        For bit As Integer = 7 To 0 Step -1
          'Wenn das H-Bit des aeltesten CRC-Bytes
          'ungleich dem momentanen Datenbit ist,
          'erfolgt XOR-Verknuepfung mit dem Generatorpolynom
          Dim tmp As Boolean = ((lReg And &H8000) = &H8000) Xor ((iData And iBit(bit)) = iBit(bit))
          'CRC-Register um ein Bit weiterschieben
          lReg = (lReg And &H7FFF) * 2
          If (tmp = True) Then lReg = lReg Xor CLng(&H1021)
        Next

      Next
      ' The register never exceeds 16 bits, so CInt cannot overflow.
      Return CInt(lReg)

    End Function

    ''' <summary>
    ''' Polls every 10 ms until at least iBytesToReceive bytes are buffered. DateTime ticks are 100
    ''' ns, so dividing by 10000 gives milliseconds. Returns the elapsed milliseconds, or -1 once
    ''' iTimeoutRead is reached; a request for 0 bytes returns at once with about 0.
    ''' </summary>
    Friend Overrides Function WaitForBytesReceived(ByVal iBytesToReceive As Integer) As Long

      'Start time
      Dim dtTime As DateTime = Now()

      While (oSerial.BytesToRead < iBytesToReceive)
        'Delay thread to avoid processor overload.
        Threading.Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME)
        'Exit sub if timeout is reached
        If (((Now.Ticks - dtTime.Ticks) \ 10000) >= iTimeoutRead) Then Return -1
      End While

      Return (Now.Ticks - dtTime.Ticks) \ 10000

    End Function

    ''' <summary>
    ''' Applies 9600 baud, 8 data bits, even parity and one stop bit with DTR off, after emptying
    ''' both buffers; it does not open the port itself. Returns 0, or -10 if the wrapper throws.
    ''' </summary>
    Public Overrides Function InitSerialInterface() As Integer
      Try
        With oSerial
          .DiscardOutBuffer()
          .DiscardInBuffer()
          .DtrEnable = False
          .BaudRate = 9600
          .Parity = SerialPortWrapper.EParity.Even
          .DataBits = 8
          .StopBits = SerialPortWrapper.EStopBits.One
          .ReadTimeout = iTimeoutRead
          .WriteTimeout = iTimeoutWrite
        End With
      Catch ex As Exception
        'Unable to open serial interface
        Return -10
      End Try
      Return 0
    End Function
    ''' <summary>
    ''' Sends iBytesToSend bytes exactly as given, adding no checksum, and reads iBytesToReceive
    ''' bytes into aPacketToReceive. It makes TransferRetriesRawPacket + 1 attempts, clearing both
    ''' buffers before each so leftovers from an earlier try are not taken as the reply, and stops
    ''' at the first full read. Returns the count of the last read, 0 if every attempt timed out
    ''' before any read, or -3 if the port throws.
    ''' </summary>
    Public Function TransferRawPacket(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As Integer

      'Bytes read replaces by Read(Sub)
      Dim iBytesRead As Integer = 0

      Try
        For iTransferRetryIterator As Integer = 0 To iTransferRetriesRawPacket
          'Clear both send and receive buffers of serial port to avoid any logical conflicts.
          oSerial.DiscardInBuffer()
          oSerial.DiscardOutBuffer()

          'Write the numbers of bytes to communication port
          oSerial.Write(aPacketToSend, 0, iBytesToSend)


          'Wait for bytes need to be received
          If (WaitForBytesReceived(iBytesToReceive) < 0) Then
            'Timeout - Port does not react
          Else
            'Proceed to read data from port as all needed bytes are already in buffer.
            iBytesRead = oSerial.Read(aPacketToReceive, 0, iBytesToReceive)

            ' DoEvents processes pending window messages, so UI event handlers can run in the
            ' middle of a transfer.
            System.Windows.Forms.Application.DoEvents()

            If (iBytesRead <> iBytesToReceive) Then
              'Insufficient bytes read.
              'Do nothing to force another transfer if retry iterator is not greater then retries
            Else
              'Everything was fine, number of wanted bytes successfully read.
              'Exit For Loop with succsess
              Exit For
            End If
          End If

        Next

        Return iBytesRead

      Catch ex As Exception
        'Somthing went wrong. 
        'Do not read timestamp, exit sub with fail
        Return -3
      End Try
    End Function
    ''' <summary>
    ''' Appends an XOR checksum to aDataToSend and expects a reply of one acknowledge byte,
    ''' iDataBytesToReceive data bytes and a checksum. On success the data bytes alone are copied
    ''' into aDataToReceive, which must already hold that many, and their count is returned. With 0
    ''' to receive, the packet is sent and 0 returned without looking at any reply. Errors: -4 or -5
    ''' for a length outside 0 to EEPROM_SIZE, -1 wrong reply length, -2 unknown ack byte, -3
    ''' checksum mismatch.
    ''' </summary>
    Public Function TransferData(ByRef aDataToSend() As Byte, ByVal iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer) As Integer

      ' One extra element holds the checksum: 3 data bytes give a 4-byte raw packet.
      Dim aRawPacketToSend() As Byte = New Byte(0 To iDataBytesToSend) {}
      Dim aRawPacketToReceive() As Byte
      Dim bRetValue As Integer
      Dim bIsRawPacketToReceiveCheckSumFailed As Boolean = False
      Dim bIsRawPacketToReceiveWrongAck As Boolean = False
      Dim bIsRawPacketToReceiveOther As Boolean = False
      Dim iRawPacketLength As Integer

      If (iDataBytesToSend < 0 Or iDataBytesToSend > EEPROM_SIZE) Then
        'Deviation of command line
        Return -4
      End If
      If (iDataBytesToReceive < 0 Or iDataBytesToReceive > EEPROM_SIZE) Then
        'Deviation of command line
        Return -5
      End If

      'Resulting size of receive buffer is plus one ack byte plus one checksum byte
      Dim iResultingReceiveBufferSize As Integer
      If iDataBytesToReceive <= 0 Then
        ReDim aRawPacketToReceive(0 To 0)
        iResultingReceiveBufferSize = 0
      Else
        ' Ack plus data plus checksum: 4 data bytes make a 6-byte buffer, indices 0 to 5.
        ReDim aRawPacketToReceive(0 To iDataBytesToReceive + 1)
        iResultingReceiveBufferSize = aRawPacketToReceive.Length
      End If

      Array.Copy(aDataToSend, aRawPacketToSend, iDataBytesToSend)
      aRawPacketToSend(iDataBytesToSend) = CalculateCheckSum(aDataToSend, iDataBytesToSend)

      ' Each attempt resends the same raw packet and TransferRawPacket retries inside it, so the
      ' defaults allow up to 2 × 2 sends.
      For iTransferIterator As Integer = 0 To iTransferRetriesData
        'Transferring the raw data packet...
        bRetValue = TransferRawPacket(aRawPacketToSend, aRawPacketToSend.Length, aRawPacketToReceive, iResultingReceiveBufferSize)

        'Check if ack only was asked for, exit sub after success
        If iResultingReceiveBufferSize = 0 Then
          'Receive was not necessary. Command transfered sucessfully.
          Return 0
        End If

        ' TransferRawPacket returns the raw count, so the two framing bytes are subtracted; its -3
        ' for a port exception never matches and is reported as a wrong length.
        If (bRetValue - 2 = iDataBytesToReceive) Then
          'Correct number of bytes read...
          bIsRawPacketToReceiveOther = False
          If (aRawPacketToReceive(0) = CONTROLBOX_CONFIRMBYTE_LOGIC_S Or _
            aRawPacketToReceive(0) = CONTROLBOX_CONFIRMBYTE_LOGIC_K Or _
            aRawPacketToReceive(0) = CONTROLBOX_CONFIRMBYTE_CBXi) Then
            bIsRawPacketToReceiveWrongAck = False
            ' The checksum covers the ack byte as well as the data.
            If (aRawPacketToReceive(aRawPacketToReceive.Length - 1) = CalculateCheckSum(aRawPacketToReceive, aRawPacketToReceive.Length - 1)) Then
              bIsRawPacketToReceiveCheckSumFailed = False
              Array.Copy(aRawPacketToReceive, 1, aDataToReceive, 0, bRetValue - 2)
              Return bRetValue - 2
            Else
              bIsRawPacketToReceiveCheckSumFailed = True
            End If
          Else
            bIsRawPacketToReceiveWrongAck = True
          End If
        Else
          bIsRawPacketToReceiveOther = True
          'Wrong number of bytes read...
        End If
      Next

      ' The code always describes the last attempt: a wrong length sets Other, and any reply of
      ' the right length clears Other and sets or clears WrongAck, so this priority order matches
      ' the final failure.
      If bIsRawPacketToReceiveOther = True Then
        Return -1
      ElseIf bIsRawPacketToReceiveWrongAck = True Then
        Return -2
      ElseIf bIsRawPacketToReceiveCheckSumFailed = True Then
        Return -3
      Else
        ' Reached only when TransferRetriesData is negative and the loop never ran, giving 0.
        Return bRetValue
      End If

    End Function

    ''' <summary>
    ''' Requests the two bytes at address &amp;H8000 (command &amp;H22, then address high and low
    ''' byte) and requires the reply to echo that address. The version is reply byte 3, a dot, then
    ''' byte 2, both in decimal: a reply {&amp;H80, &amp;H00, &amp;H22, &amp;H01} gives "1.34".
    ''' Returns Nothing on any failure; callers test it with = "", which VB treats as equal to
    ''' Nothing.
    ''' </summary>
    Private Function GetVersionSimple() As String
      Dim aSendBuffer(0 To 2), aReceiveBuffer(0 To 3) As Byte
      Dim iReadBytes As Integer
      Dim sReadableData As String = Nothing
      aSendBuffer(0) = &H22
      aSendBuffer(1) = &H80
      aSendBuffer(2) = &H0
      'Try to read firmware version from control box
      iReadBytes = TransferData(aSendBuffer, 3, aReceiveBuffer, 4)
      If iReadBytes >= 0 Then
        If iReadBytes = 4 Then
          'Command succesful 
          If aReceiveBuffer(0) = aSendBuffer(1) And aReceiveBuffer(1) = aSendBuffer(2) Then
            ' Concatenating a Byte with a String turns the byte into its decimal text.
            sReadableData = aReceiveBuffer(3) & "." & aReceiveBuffer(2)
          End If
        End If
      End If
      Return sReadableData
    End Function
    ''' <summary>
    ''' Reads two bytes at &amp;H8008, then repeats GetVersionSimple's request for major.minor and
    ''' appends reply byte 2 as a third part, or 0 when that byte equals the minor number. Example:
    ''' simple version "1.34" with byte 2 = 34 gives "1.34.0"; byte 2 = 5 gives "1.34.5". Returns
    ''' Nothing on failure, which GetVersion maps to -10.
    ''' </summary>
    Private Function GetVersionExtended() As String
      Dim aSendBuffer(0 To 2), aReceiveBuffer(0 To 3) As Byte
      Dim iReadBytes As Integer
      Dim sReadableData As String = Nothing
      Dim sResultVersion As String
      Dim iResulteminorVersion As Integer
      aSendBuffer(0) = &H22
      aSendBuffer(1) = &H80
      aSendBuffer(2) = &H8
      'Try to read firmware version from control box
      iReadBytes = TransferData(aSendBuffer, 3, aReceiveBuffer, 4)
      If iReadBytes >= 0 Then
        If iReadBytes = 4 Then
          'Command succesful 
          If aReceiveBuffer(0) = aSendBuffer(1) And aReceiveBuffer(1) = aSendBuffer(2) Then
            sReadableData = Me.GetVersionSimple
            ' A Nothing result also fails this test.
            If (sReadableData <> "") Then
              If CInt(sReadableData.Split(CChar("."))(1)) = aReceiveBuffer(2) Then
                iResulteminorVersion = 0
              Else
                iResulteminorVersion = aReceiveBuffer(2)
              End If
              sReadableData += "." & iResulteminorVersion
            End If
          End If
        End If
      End If
      Return sReadableData
    End Function
    ''' <summary>
    ''' Writes &amp;H15, &amp;H0F into the two bytes at &amp;H8000 with the pair-write command and
    ''' asks for no reply; the result of that transfer is not used. A unit that keeps answering
    ''' throughout the 5 s also ends with -1.
    ''' </summary>
    Public Function WatchdogReset() As Integer
      Dim iIterator As Integer
      Dim aSendBuffer(0 To 4) As Byte
      aSendBuffer(0) = &H15
      aSendBuffer(1) = &H80
      aSendBuffer(2) = &H0
      aSendBuffer(3) = &H15
      aSendBuffer(4) = &HF
      TransferData(aSendBuffer, 5, Nothing, 0)

      Dim dtTime As DateTime = Now()

      Dim bWentOffline As Boolean = False
      ' Polls IsAlive for up to 5 s. Each check can take roughly 200 ms with IsAlive's settings,
      ' so the loop may run slightly over. Returns 1 once the unit answers again after a failed
      ' check, -1 otherwise.
      While (Now.Ticks - dtTime.Ticks) \ 10000 < 5000
        ' Each IsAlive call also reapplies the port settings.
        If Not Me.IsAlive() Then
          bWentOffline = True
        ElseIf bWentOffline Then
          Return 1
        End If
      End While
      Return -1

    End Function
    ''' <summary>
    ''' DataSave must succeed before the watchdog reset is sent; the first negative code is
    ''' returned, otherwise 1. ParameterCommit relies on this result.
    ''' </summary>
    Public Function Reset() As Integer
      Dim iRetVal As Integer
      iRetVal = Me.DataSave
      If (iRetVal < 0) Then
        Return iRetVal
      End If

      iRetVal = Me.WatchdogReset
      If (iRetVal < 0) Then
        Return iRetVal
      End If

      Return 1
    End Function

    ''' <summary>
    ''' Writes &amp;H15, &amp;H0F at address &amp;H8002 and expects four data bytes back, whose byte
    ''' 1 must echo the address low byte. Returns 4 on success, a TransferData error, -10 for a
    ''' wrong count or -11 for a wrong echo; success is delayed by 500 ms before returning.
    ''' </summary>
    Public Function DataSave() As Integer
      Dim aSendBuffer(0 To 4) As Byte
      Dim aReceiveBuffer(0 To 3) As Byte
      Dim iBytesRead As Integer
      aSendBuffer(0) = &H15
      aSendBuffer(1) = &H80
      aSendBuffer(2) = &H2
      aSendBuffer(3) = &H15
      aSendBuffer(4) = &HF
      iBytesRead = TransferData(aSendBuffer, 5, aReceiveBuffer, 4)
      If (iBytesRead < 0) Then Return iBytesRead
      If (iBytesRead <> 4) Then Return -10
      If (aReceiveBuffer(1) <> aSendBuffer(2)) Then Return -11
      ControlBox.WaitMS(500)
      Return iBytesRead
    End Function
    ''' <summary>
    ''' Same exchange and return codes as DataSave, sent to address &amp;H8001.
    ''' </summary>
    Public Function DataClear() As Integer
      Dim aSendBuffer(0 To 4) As Byte
      Dim aReceiveBuffer(0 To 3) As Byte
      Dim iBytesRead As Integer
      aSendBuffer(0) = &H15
      aSendBuffer(1) = &H80
      aSendBuffer(2) = &H1
      aSendBuffer(3) = &H15
      aSendBuffer(4) = &HF
      iBytesRead = TransferData(aSendBuffer, 5, aReceiveBuffer, 4)
      If (iBytesRead < 0) Then Return iBytesRead
      If (iBytesRead <> 4) Then Return -10
      If (aReceiveBuffer(1) <> aSendBuffer(2)) Then Return -11
      ControlBox.WaitMS(500)
      Return iBytesRead
    End Function

    ''' <summary>
    ''' Reads the firmware version first and fails with -20 if none. For a minor number below
    ''' &amp;H22 (34) it reports unlocked and returns 0 without a query; "1.33" ends there, "1.34"
    ''' goes on. Otherwise it reads two bytes at &amp;H8007 and takes the state from bit 3
    ''' (&amp;H08) of reply byte 2. Returns 4 on success; a wrong echo also returns 4 but leaves
    ''' bLockedState unchanged, and transfer failures return their negative code.
    ''' </summary>
    Public Function BoxGetLockedState(ByRef bLockedState As Boolean) As Integer
      Dim iRetVal As Integer
      Dim aSendBuffer(0 To 2) As Byte
      Dim aReceiveBuffer(0 To 3) As Byte
      Dim sTMP As String = Me.GetVersionSimple

      If sTMP = "" Then Return -20

      If CInt(sTMP.Split(CChar("."))(1)) < &H22 Then
        'receive command not supported in this firmware versions
        bLockedState = False
        Return 0
      Else
        aSendBuffer(0) = &H22
        aSendBuffer(1) = &H80
        aSendBuffer(2) = &H7
        iRetVal = TransferData(aSendBuffer, 3, aReceiveBuffer, 4)
        If (iRetVal >= 0) Then
          If (iRetVal = 4) Then
            If (aReceiveBuffer(0) = aSendBuffer(1) And aReceiveBuffer(1) = aSendBuffer(2)) Then
              If (aReceiveBuffer(2) And &H8) = &H8 Then
                bLockedState = True
              Else
                bLockedState = False
              End If
              Return iRetVal
            Else
              Return iRetVal
            End If

          Else
            Return iRetVal
          End If
        Else
          Return iRetVal
        End If
      End If


    End Function
    ''' <summary>
    ''' Reads the locked state first, then sends the unlock command with the CRC16 of strPassword
    ''' and an XOR checksum straight through TransferRawPacket, because the packet is already
    ''' complete. The four-byte reply must carry a valid checksum in byte 3 (-30 if not) and echo
    ''' both CRC bytes (-31 if not); then the locked state is read again and its result returned. A
    ''' short raw read is returned as its non-negative count. Example: CRC &amp;H1021 gives the
    ''' packet &amp;H91, &amp;H10, &amp;H21, &amp;HA0.
    ''' </summary>
    Public Function BoxUnlock(ByRef bLockedState As Boolean, ByVal strPassword As String) As Integer
      Dim iRetVal, iCRC16 As Integer
      Dim aSendBuffer(0 To 3) As Byte
      Dim aReceiveBuffer(0 To 3) As Byte

      iRetVal = Me.BoxGetLockedState(bLockedState)
      If iRetVal < 0 Then
        Return iRetVal
      End If

      iCRC16 = Me.CalculateCRC16(strPassword)
      'Unlock command
      aSendBuffer(0) = &H91
      ' On a little-endian machine BitConverter index 1 is bits 8 to 15, so the CRC goes out high
      ' byte first.
      aSendBuffer(1) = System.BitConverter.GetBytes(iCRC16)(1)
      aSendBuffer(2) = System.BitConverter.GetBytes(iCRC16)(0)
      aSendBuffer(3) = CalculateCheckSum(aSendBuffer, 3)
      iRetVal = Me.TransferRawPacket(aSendBuffer, 4, aReceiveBuffer, 4)
      If iRetVal >= 0 Then
        If iRetVal = 4 Then
          'command successful
          If aReceiveBuffer(3) = CalculateCheckSum(aReceiveBuffer, 3) Then
            If aReceiveBuffer(1) = aSendBuffer(1) And aReceiveBuffer(2) = aSendBuffer(2) Then
              iRetVal = Me.BoxGetLockedState(bLockedState)
              Return iRetVal
            Else
              Return -31
            End If
          Else
            Return -30
          End If
        Else
          Return iRetVal
        End If
      Else
        Return iRetVal
      End If

    End Function

    ''' <summary>
    ''' Sends the master unlock packet with two zero bytes and waits for no reply, for which
    ''' TransferRawPacket returns 0. The locked state is read before and after, and 0 is returned
    ''' when both reads succeed, so whether the unit unlocked shows only in bLockedState.
    ''' </summary>
    Public Function BoxMasterUnlock(ByRef bLockedState As Boolean) As Integer
      Dim iRetVal As Integer
      Dim aSendBuffer(0 To 3) As Byte
      Dim aReceiveBuffer(0 To 0) As Byte

      iRetVal = Me.BoxGetLockedState(bLockedState)
      If iRetVal < 0 Then Return iRetVal

      aSendBuffer(0) = &H90
      aSendBuffer(1) = &H0
      aSendBuffer(2) = &H0
      aSendBuffer(3) = CalculateCheckSum(aSendBuffer, 3)
      iRetVal = Me.TransferRawPacket(aSendBuffer, 4, aReceiveBuffer, 0)
      If iRetVal < 0 Then Return iRetVal

      iRetVal = Me.BoxGetLockedState(bLockedState)
      If iRetVal < 0 Then
        Return iRetVal
      Else
        Return 0
      End If

    End Function
    ''' <summary>
    ''' Sends the same request as GetVersionSimple, but as a hand-built raw packet so the ack byte,
    ''' which TransferData strips, can be examined. The 6-byte reply is ack, address echo, two data
    ''' bytes and checksum. The ack byte picks the family; for the LogicS ack, raw byte 4, which
    ''' GetVersionSimple shows as the major number, tells &amp;H3 from &amp;H5. Returns Nothing on
    ''' any failure, which GetVersion maps to -20.
    ''' </summary>
    Public Function GetControlboxName() As String
      'Try to read board identification string
      Dim aSendBuffer(0 To 3), aReceiveBuffer(0 To 5) As Byte
      Dim iRetVal As Integer
      Dim sBoardID As String = Nothing
      Dim bConfirmByteCheckSum As Byte
      aSendBuffer(0) = &H22
      aSendBuffer(1) = &H80
      aSendBuffer(2) = &H0
      aSendBuffer(3) = CalculateCheckSum(aSendBuffer, 3)

      iRetVal = Me.TransferRawPacket(aSendBuffer, 4, aReceiveBuffer, 6)
      If iRetVal >= 0 Then
        If iRetVal = 6 Then
          'command successful
          bConfirmByteCheckSum = CalculateCheckSum(aReceiveBuffer, 5)
          If aReceiveBuffer(5) = bConfirmByteCheckSum Then
            If aReceiveBuffer(1) = aSendBuffer(1) And aReceiveBuffer(2) = aSendBuffer(2) Then
              If aReceiveBuffer(0) = CONTROLBOX_CONFIRMBYTE_LOGIC_K Then
                sBoardID = "LogicK"
              ElseIf aReceiveBuffer(0) = CONTROLBOX_CONFIRMBYTE_CBXi Then
                sBoardID = "CBX-i"
              ElseIf aReceiveBuffer(0) = CONTROLBOX_CONFIRMBYTE_LOGIC_S Then
                If aReceiveBuffer(4) = &H3 Then
                  sBoardID = "LogicS"
                ElseIf aReceiveBuffer(4) = &H5 Then
                  sBoardID = "LogicB"
                Else
                  sBoardID = "Unknown-LogicS"
                End If
              Else
                sBoardID = "Unknown"
              End If

            End If
          End If
        End If
      End If


      Return sBoardID

    End Function
    ''' <summary>
    ''' Writes &amp;HFF to every byte, two at a time over 1024 transfers, and stops at the first
    ''' write that does not return 2, returning its negative code. Earlier pairs stay written.
    ''' Returns EEPROM_SIZE when all succeed.
    ''' </summary>
    Public Function MemoryClear() As Integer
      Dim iWriteIterator As Integer
      Dim aTest(0 To 1) As Byte
      aTest(0) = &HFF
      aTest(1) = &HFF
      Dim iRetVal As Integer

      'Clear all bytes in eeprom
      For iWriteIterator = 0 To &H800 - 1 Step 2


        iRetVal = Me.Write(aTest, iWriteIterator, 2)
        If iRetVal <> 2 Then
          Return iRetVal
        End If
      Next


      Return EEPROM_SIZE

    End Function
    ''' <summary>
    ''' Reads the whole memory two bytes at a time into a local buffer and assigns it to
    ''' aImageBuffer only after every read succeeded. On failure the caller's array is left as it
    ''' was and the Read error is returned; success returns EEPROM_SIZE.
    ''' </summary>
    Public Function MemoryGetImage(ByRef aImageBuffer() As Byte) As Integer
      Dim iReadIterator, iBytes As Integer
      Dim aReadBuffer(0 To 1) As Byte
      Dim aMemoryImageBuffer(0 To EEPROM_SIZE - 1) As Byte

      For iReadIterator = 0 To &H800 - 1 Step 2
        iBytes = Me.Read(aReadBuffer, iReadIterator, 2)
        If iBytes = 2 Then
          'Correct number of bytes read
          Array.Copy(aReadBuffer, 0, aMemoryImageBuffer, iReadIterator, 2)
        Else
          'Access to memory failed
          Return iBytes
        End If
      Next

      aImageBuffer = aMemoryImageBuffer
      Return EEPROM_SIZE

    End Function
#End Region

#Region "Interface requirement by ControlBox"

    ''' <summary>
    ''' Applies the port settings, then probes with IsAlive, which applies them once more. Returns
    ''' -5 if InitSerialInterface fails, -10 if the unit does not answer, 0 otherwise.
    ''' </summary>
    Public Overrides Overloads Function Connect() As Integer

      '
      'Initialize serial interface
      '

      If (Me.InitSerialInterface() < 0) Then
        'Try to open serial interface
        Return -5
      End If
      'Initialize has no result as it can fail even if port is not open
      'Default values and port settings are set manually after port is open

      '
      'Check if there is a connection to LOGIClinkOS
      '
      If (Not (Me.IsAlive())) Then
        Return -10
      End If

      Return 0

    End Function

    ''' <summary>
    ''' Leaves the port as it is and always reports success.
    ''' </summary>
    Public Overrides Function Disconnect() As Integer
      Return 0
    End Function

    ''' <summary>
    ''' Passes the packet through unchanged: the caller supplies the checksum and must parse ack and
    ''' checksum in the reply.
    ''' </summary>
    Friend Overrides Function Command(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As Integer
      Return Me.TransferRawPacket(aPacketToSend, iBytesToSend, aPacketToReceive, iBytesToReceive)
    End Function

    ''' <summary>
    ''' Reads pairs with command &amp;H22 and, for an odd count, one last byte with &amp;H21,
    ''' filling aReadData from index 0. Each reply must echo the address. Errors: -11 for a wrong
    ''' echo, -10 for a wrong data length, or the TransferData code, with bytes already read left in
    ''' aReadData. Returns the number of bytes stored. Example: address 10 and 5 bytes reads pairs
    ''' at 10 and 12, then one byte at 14.
    ''' </summary>
    Public Overrides Function Read(ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As Integer

      Dim aSendBuffer(0 To 2), aReceiveBuffer(0 To 3) As Byte
      Dim lIterator As Long

      'Check if one byte must be read
      Dim bReadOneByte As Boolean = False
      If (iBytesToRead Mod 2 <> 0) Then
        bReadOneByte = True
        iBytesToRead -= 1
      End If

      Dim iBytesRead As Integer
      Dim iResultingReadByte As Integer = 0
      'Read blocks of 2 bytes 
      For lIterator = lAddress To lAddress + iBytesToRead - 1 Step 2
        aSendBuffer(0) = &H22
        ' On a little-endian machine BitConverter indices 1 and 0 are bits 8 to 15 and 0 to 7, so
        ' the address goes out high byte first and only its low 16 bits are used.
        aSendBuffer(1) = System.BitConverter.GetBytes(lIterator)(1)
        aSendBuffer(2) = System.BitConverter.GetBytes(lIterator)(0)

        iBytesRead = TransferData(aSendBuffer, 3, aReceiveBuffer, 4)
        If iBytesRead >= 0 Then
          'Data transfer was successful
          If iBytesRead = 4 Then
            'Command successfull
            If aReceiveBuffer(0) = aSendBuffer(1) And aReceiveBuffer(1) = aSendBuffer(2) Then
              'read successful, fill buffer
              aReadData(iResultingReadByte) = aReceiveBuffer(2)
              aReadData(iResultingReadByte + 1) = aReceiveBuffer(3)
              iResultingReadByte = iResultingReadByte + 2
            Else
              Return -11
            End If
          Else
            Return -10
          End If
        Else
          Return iBytesRead
        End If
      Next

      'Read one more byte if necessary
      If bReadOneByte = True Then
        aSendBuffer(0) = &H21
        aSendBuffer(1) = System.BitConverter.GetBytes(lIterator)(1)
        aSendBuffer(2) = System.BitConverter.GetBytes(lIterator)(0)
        ' The single-byte reply holds the two-byte address echo plus one data byte.
        iBytesRead = TransferData(aSendBuffer, 3, aReceiveBuffer, 3)
        If iBytesRead >= 0 Then
          'Data transfer was successful
          If iBytesRead = 3 Then
            'Command successfull
            If aReceiveBuffer(0) = aSendBuffer(1) And aReceiveBuffer(1) = aSendBuffer(2) Then
              'read successful, refill buffer
              aReadData(iResultingReadByte) = aReceiveBuffer(2)
              iResultingReadByte = iResultingReadByte + 1

            Else
              Return -11
            End If
          Else
            Return -10
          End If
        Else
          Return iBytesRead
        End If
      End If

      Return iResultingReadByte

    End Function
    ''' <summary>
    ''' Works like Read: pairs with &amp;H15 and a trailing odd byte with &amp;H14, taking data from
    ''' aWriteData at the offset address minus lAddress. Each reply is one data byte that must equal
    ''' the address low byte. Returns the bytes written, or -11, -10 or the TransferData code at the
    ''' first failing step, with earlier writes already applied. Example: address 4 and 3 bytes
    ''' writes data 0 and 1 at 4 and 5, then data 2 at 6.
    ''' </summary>
    Public Overrides Function Write(aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As Integer

      Dim aSendBuffer(0 To 4), aReceiveBuffer(0 To 2) As Byte
      Dim lIterator As Long

      'Check if one byte must be written
      Dim bWriteOneByte As Boolean = False
      If (iBytesToWrite Mod 2 <> 0) Then
        bWriteOneByte = True
        iBytesToWrite -= 1
      End If

      Dim iBytesRead As Integer
      Dim iResultingReadByte As Integer = 0
      'Write blocks of 2 bytes 
      For lIterator = lAddress To lAddress + iBytesToWrite - 1 Step 2
        aSendBuffer(0) = &H15
        aSendBuffer(1) = System.BitConverter.GetBytes(lIterator)(1)
        aSendBuffer(2) = System.BitConverter.GetBytes(lIterator)(0)
        aSendBuffer(3) = aWriteData(CInt(lIterator - lAddress))
        aSendBuffer(4) = aWriteData(CInt(lIterator + 1 - lAddress))

        iBytesRead = TransferData(aSendBuffer, 5, aReceiveBuffer, 1)
        If iBytesRead >= 0 Then
          'Data transfer was successful
          If iBytesRead = 1 Then
            'Command successfull
            If aReceiveBuffer(0) = aSendBuffer(2) Then
              'write successful, fill buffer
              iResultingReadByte = iResultingReadByte + 2
            Else
              Return -11
            End If
          Else
            Return -10
          End If
        Else
          Return iBytesRead
        End If
      Next
      'Write one more byte if necessary
      If bWriteOneByte = True Then
        'Different opcode and write on byte less (data position) 
        aSendBuffer(0) = &H14
        aSendBuffer(1) = System.BitConverter.GetBytes(lIterator)(1)
        aSendBuffer(2) = System.BitConverter.GetBytes(lIterator)(0)
        aSendBuffer(3) = aWriteData(CInt(lIterator - lAddress))

        iBytesRead = TransferData(aSendBuffer, 4, aReceiveBuffer, 1)
        If iBytesRead >= 0 Then
          'Data transfer was successful
          If (iBytesRead = 1) Then
            'Command successfull
            If aReceiveBuffer(0) = aSendBuffer(2) Then
              'Write successful
              iResultingReadByte = iResultingReadByte + 1
            Else
              Return -11
            End If
          Else
            Return -10
          End If
        Else
          Return iBytesRead
        End If
      End If


      Return iResultingReadByte

    End Function

    ''' <summary>
    ''' Same as IsAlive, including its port reinitialization.
    ''' </summary>
    Public Overrides Function IsOnline() As Boolean
      Return Me.IsAlive
    End Function

    ''' <summary>
    ''' Reinitializes the port, then probes with GetVersionSimple using a 100 ms read timeout, one
    ''' raw attempt and two data attempts. It restores the previous timeout and retry counts
    ''' afterwards. Returns True only when a version string came back.
    ''' </summary>
    Public Overrides Function IsAlive() As Boolean
      Dim iReadTimeoutBackup, iTransferRetriesRawPacketBackup, iTransferRetriesDataBackup As Integer
      Dim sSimpleVersion As String = Nothing
      '
      'Initialize serial interface
      '
      Try
        Me.InitSerialInterface()
      Catch ex As Exception
        Return False
      End Try

      iReadTimeoutBackup = Me.ReadTimeout
      iTransferRetriesRawPacketBackup = Me.TransferRetriesRawPacket
      iTransferRetriesDataBackup = Me.TransferRetriesData

      Try
        Me.ReadTimeout = TIMEOUT_CONNECTION_CHECK
      Catch ex As Exception
        Return False
      End Try
      Me.TransferRetriesRawPacket = 0
      Me.TransferRetriesData = 1
      'Check if the communication can be triggered
      sSimpleVersion = Me.GetVersionSimple()
      'Reset timeoutread to backup value
      Try
        Me.ReadTimeout = iReadTimeoutBackup
      Catch ex As Exception
        Return False
      End Try
      Me.TransferRetriesRawPacket = iTransferRetriesRawPacketBackup
      Me.TransferRetriesData = iTransferRetriesDataBackup

      If sSimpleVersion <> "" Then
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Needs both the extended firmware version and the unit name and returns -10 or -20 if either
    ''' read fails. The rest of the structure gets zero versions, empty collections and fixed
    ''' product values, and ConfigVersion copies FirmwareVersion. The filled structure is also
    ''' stored in ControlboxVersionInfo.
    ''' </summary>
    Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As Integer
      Dim iRetValue As Integer
      Dim CVI_DeviceAdditionalInfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)

      Dim sFWVersion As String = Me.GetVersionExtended()
      If sFWVersion Is Nothing Then Return -10
      Dim sBoxName As String = Me.GetControlboxName()
      If sBoxName Is Nothing Then Return -20

      SVersionInfo.FactoryConfigVersion = New Version(0, 0, 0, 0)
      SVersionInfo.AdaptiveConfigVersion = New Version(0, 0, 0, 0)
      SVersionInfo.UserCMDProtocolVersion = New Version(0, 0)
      SVersionInfo.OSVersion = New Version(0, 0, 0, 0)
      SVersionInfo.BootloaderVersion = New Version(0, 0, 0, 0)
      SVersionInfo.DiagVersion = New Version(0, 0, 0, 0)
      SVersionInfo.SendAddress = New Byte() {}
      SVersionInfo.ReceiveAddress = New Byte() {}
      SVersionInfo.NetworkNodeIdentification = New IControlBox.SNetworkNodeIdentification()
      SVersionInfo.CANDevice = False

      SVersionInfo.DeviceClass = Communication.EnumDeviceClass.LogicXDevices
      ' "1.34.0" becomes a Version with major 1, minor 34, build 0; System.Version throws on a
      ' string it cannot parse.
      SVersionInfo.FirmwareVersion = New System.Version(sFWVersion)
      SVersionInfo.SecretLevel = 0
      SVersionInfo.ConfigVersion = SVersionInfo.FirmwareVersion

      SVersionInfo.DeviceName = sBoxName
      SVersionInfo.DisplayName = sBoxName
      SVersionInfo.DeviceType = "Control-Unit"
      SVersionInfo.ProductVariant = enInternalProductVariant.STANDARD
      SVersionInfo.ProductLine = Communication.EnumProductLine.OFFICE
      SVersionInfo.FirmwarePlatformType = Communication.EnumFWPlatformType.OFFICE
      SVersionInfo.AdditionalInfo = ""

      SVersionInfo.MFChannels = 0
      SVersionInfo.PWMChannels = 0

      SVersionInfo.SensorEnabled = False
      SVersionInfo.ModuleSupport = False
      SVersionInfo.BLEFirmwareVersion = New Version(0, 0, 0, 0)
      SVersionInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
      SVersionInfo.ExternalDeviceList = New List(Of IControlBox.SExtDeviceItem)()

      Me.SetDeviceDisplayName(Me, SVersionInfo)

      Me.ControlboxVersionInfo = SVersionInfo

      Return 0
    End Function

    Public Overrides Function GetChecksum(ByRef EChecksumType As IControlBox.EnumChecksumType, ByRef lCalculatedChecksum As Long, ByVal lAddress As Long, ByVal lBlockSize As Long) As Integer
      Return 0
    End Function

    ''' <summary>
    ''' Commits by running Reset, a data save followed by a watchdog reset; bAvoidS0 does not change
    ''' the behaviour, and any negative Reset result becomes -10.
    ''' </summary>
    Public Overrides Function ParameterCommit(ByVal bAvoidS0 As Boolean) As Integer
      If Me.Reset() < 0 Then
        Return -10
      Else
        Return 0
      End If

    End Function
#End Region
  End Class
End Namespace
