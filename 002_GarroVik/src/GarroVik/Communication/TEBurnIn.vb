' Drives a burn-in test board over a serial port with a small byte protocol and fits it into the
' ControlBox interface. Requests normally go through TransferData, which wraps the payload as
' [length, data..., checksum], retries, and checks the reply's length byte and checksum. Below it,
' TransferRawPacket clears the buffers, writes, polls for the expected byte count and reads.
' Connect and IsAlive apply the port settings through InitSerialInterface before querying the
' version, while the other commands assume those settings are already in place. Timeouts and retry
' counts live in per-instance fields, and EnterBootloader briefly overrides one of them.
Option Strict On
Option Explicit On

Imports System
Imports System.Math
Imports System.Array
Imports System.ComponentModel

Imports System.Collections.Generic

Namespace Garrovik.Communication


    ''' <summary>
    ''' Klasse fur TEBurnIn Board
    ''' </summary>
    ''' <remarks></remarks>
    <EditorBrowsableAttribute(EditorBrowsableState.Always)> _
    Public Class TEBurnIn : Inherits ControlBox

#Region "----- Konstanten -----"

        ' --- disconnect delay ---
        Friend Const DISCONNECT_DELAY As Integer = 500

        ' --- paket identifier ---
        Protected Const C_PACKET_IDENTIFIER As Integer = &HD

        ' --- timeouts, retries ---
        Const RECEIVE_THREAD_SLEEP_TIME As Integer = 5
        ''' <summary>
        ''' Milliseconds allowed for WaitForBytesReceived polling; InitSerialInterface also writes
        ''' this value to the port ReadTimeout.
        ''' </summary>
        Const TIMEOUT_READ As Integer = 100

        Const TIMEOUT_WRITE As Integer = 100

        Const TIMEOUT_CONNECTION_CHECK As Integer = 100
        Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000

        ''' <summary>
        ''' Retry counts serve as the upper bound of 0 To N loops, so 0 here means one attempt and 2
        ''' below means three.
        ''' </summary>
        Const TRANSFER_RETRIES_RAW_PACKET As Integer = 0
        Const TRANSFER_RETRIES_DATA As Integer = 2
        Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 5

        ' --- com object ---
        Friend oSerial As IPortWrapper

#End Region 'Konstanten

#Region "----- Klassenvariablen -----"

        ' --- timeout and retry values ---
        Private iTimeoutRead As Integer = TIMEOUT_READ
        Private iTimeoutWrite As Integer = TIMEOUT_WRITE

        ''' <summary>
        ''' EnterBootloader raises this to 2 for its own exchange and restores the saved value
        ''' afterwards.
        ''' </summary>
        Private iTransferRetriesRawPacket As Integer = TRANSFER_RETRIES_RAW_PACKET
        ''' <summary>
        ''' With the default 2, TransferData makes up to three attempts that each wait about 100 ms,
        ''' so a silent board fails after at least roughly 300 ms.
        ''' </summary>
        Private iTransferRetriesData As Integer = TRANSFER_RETRIES_DATA


#End Region 'Klassenvariablen

#Region "----- Klassenkonstanten -----"

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "TE-BurnIn-Device"
        Friend Shared C_CONTROLBOX_DISPLAYNAME As String = C_CONTROLBOX_IDENTIFIER
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = Communication.EnumDevice.TE_BURNIN

#End Region 'Klassenkonstanten


#Region "----- Konstruktoren, Destruktoren -----"

        ''' <summary>
        ''' The port wrapper is only stored here; no settings are applied until InitSerialInterface
        ''' runs, which Connect and IsAlive call.
        ''' </summary>
        Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            ' Registered under the TestDevices class, which GetVersion also reports.
            MyBase.New(EnumDeviceClass.TestDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            oSerial = oSerialInterfaceInstance
        End Sub

#End Region '----- Konstruktoren, Destruktoren -----


#Region "----- Properties -----"

        ''' <summary>
        ''' Gets the serial port instance used by this object.
        ''' </summary>
        ''' <returns>The serial port instance</returns>
        Public ReadOnly Property SerialPort() As IPortWrapper
            Get
                Return (oSerial)
            End Get
        End Property

#End Region '----- Properties -----

        ''' <summary>
        ''' Returns -5 when the port cannot be configured and -10 when the board does not answer the
        ''' version query; IsAlive configures the port a second time.
        ''' </summary>
        Public Overrides Function Connect() As Integer
            If InitSerialInterface() < 0 Then Return (-5)
            If IsAlive() = False Then
                Return (-10)
            Else
                Return (0)
            End If
        End Function

        ''' <summary>
        ''' Leaves the port untouched and always reports success.
        ''' </summary>
        Public Overrides Function Disconnect() As Integer

            Return (0)

        End Function


        ''' <summary>
        ''' Sends an unframed bootloader request and accepts only the exact three-byte reply 02 06
        ''' 00.
        ''' </summary>
        Public Overrides Function EnterBootloader() As Integer
            Dim abDataToSend() As Byte
            Dim abDataToReceive(2) As Byte
            Dim iReturnValue As Integer
            Dim iSaveRetries As Integer

            ReDim abDataToSend(3)

            ' The bytes are 02 75 0D plus a sum checksum: 0x02 + 0x75 + 0x0D = 0x84, so the wire
            ' bytes are 02 75 0D 84. The packet goes straight to TransferRawPacket, so no length
            ' byte is prefixed.
            abDataToSend(0) = &H2
            abDataToSend(1) = &H75
            abDataToSend(2) = C_PACKET_IDENTIFIER

            abDataToSend(3) = CalculateCheckSum(abDataToSend, (abDataToSend.Length - 1))

            ' Raises raw retries to 2 (three attempts) for this command only; TransferRawPacket
            ' reports failures as -3 instead of throwing, so the restore on the next line is
            ' reached.
            iSaveRetries = iTransferRetriesRawPacket
            iTransferRetriesRawPacket = 2
            iReturnValue = TransferRawPacket(abDataToSend, abDataToSend.Length, abDataToReceive, abDataToReceive.Length)
            iTransferRetriesRawPacket = iSaveRetries

            ' A negative error, a short read, or three bytes with any other content all map to
            ' -20.
            If (iReturnValue >= 0) AndAlso (iReturnValue = 3) AndAlso _
               (abDataToReceive(0) = &H2) And (abDataToReceive(1) = &H6) And (abDataToReceive(2) = &H0) Then
                Return (0)
            Else
                Return (-20)
            End If

        End Function

        ''' <summary>
        ''' User commands are unlocked first; a failed unlock returns -10 without sending the
        ''' bootloader request.
        ''' </summary>
        Public Overrides Function GotoBootloader() As Integer
            If SendCMDEnabled() < 0 Then Return (-10)

            Return (EnterBootloader())

        End Function

        '''<summary>
        ''' Liest die Firmware-Version (10 Zeichen) aus. Erwartet wird eine Antwort von 12 Bytes.
        '''</summary>
        Private Function GetVersionSimple() As String
            ' After framing by TransferData this goes out as 02 76 0D 85, because 0x02 + 0x76 +
            ' 0x0D = 0x85.
            Dim abDataToSend(1) As Byte
            ' The reply payload is 12 bytes: the 0x06 acknowledge, ten version characters, then
            ' the packet identifier 0x0D.
            Dim abDataToReceive(11) As Byte
            Dim iReturnValue As Integer
            Dim strReturnValue As String = Nothing

            abDataToSend(0) = &H76
            abDataToSend(1) = C_PACKET_IDENTIFIER

            iReturnValue = TransferData(abDataToSend, abDataToSend.Length, abDataToReceive, abDataToReceive.Length)
            If (iReturnValue >= 0) AndAlso (iReturnValue = abDataToReceive.Length) AndAlso _
               (abDataToReceive(0) = &H6) And (abDataToReceive(abDataToReceive.Length - 1) = C_PACKET_IDENTIFIER) Then
                ' strReturnValue stays Nothing on any failed check, which callers test for; on
                ' success it always holds exactly ten characters.
                strReturnValue = ""
                For i As Integer = 1 To 10
                    ' Each of bytes 1 to 10 becomes one character through Chr, skipping the
                    ' acknowledge byte and the trailing identifier.
                    strReturnValue &= Chr(abDataToReceive(i))
                Next
            End If

            Return (strReturnValue)
        End Function
        '''<summary>
        ''' Für das TE BurnIn
        '''</summary>
        Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As Integer
            Dim svSpecialVersionInfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
            Dim sVersion As String
            Dim sDeviceTypeName As String = GetDeviceTypeName()
            sVersion = GetVersionSimple()

            ' A failed query returns -10 before any field of SVersionInfo is written.
            If sVersion Is Nothing Then
                Return (-10)
            End If


            Try
                SVersionInfo.FirmwareVersion = New System.Version(sVersion)
            Catch ex As Exception
                Return (-11)
            End Try

            ' The board reports only a firmware version, so every other version field is filled
            ' with zeros.
            SVersionInfo.FactoryConfigVersion = New System.Version(0, 0, 0, 0)
            SVersionInfo.AdaptiveConfigVersion = New System.Version(0, 0, 0, 0)
            SVersionInfo.UserCMDProtocolVersion = New System.Version(0, 0)

            SVersionInfo.OSVersion = New System.Version(0, 0, 0, 0)
            SVersionInfo.BootloaderVersion = New System.Version(0, 0, 0, 0)
            SVersionInfo.DiagVersion = New System.Version(0, 0, 0, 0)

            SVersionInfo.SendAddress = {}
            SVersionInfo.ReceiveAddress = {}
            SVersionInfo.NetworkNodeIdentification = New IControlBox.SNetworkNodeIdentification
            SVersionInfo.CANDevice = False

            SVersionInfo.DeviceClass = EnumDeviceClass.TestDevices


            SVersionInfo.SecretLevel = 0
            ' ConfigVersion mirrors the firmware version, since no separate config version is
            ' read.
            SVersionInfo.ConfigVersion = SVersionInfo.FirmwareVersion

            SVersionInfo.DeviceName = sDeviceTypeName

            SVersionInfo.DisplayName = sDeviceTypeName

            SVersionInfo.DeviceType = "TE-Control-Unit"
            SVersionInfo.ProductVariant = enInternalProductVariant.STANDARD
            SVersionInfo.ProductLine = EnumProductLine.UNKNOWN
            SVersionInfo.FirmwarePlatformType = EnumFWPlatformType.UNKNOWN
            'Bei Burndevice nicht gemessen, denke es ist little... 
            SVersionInfo.Endianess = IControlBox.enEndian.LittleEndian

            SVersionInfo.AdditionalInfo = ""
            SVersionInfo.ModuleSupport = False
            SVersionInfo.BLEFirmwareVersion = New Version(0, 0, 0, 0)
            SVersionInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
            SVersionInfo.ExternalDeviceList = New List(Of IControlBox.SExtDeviceItem)()
            ' ControlboxVersionInfo is updated only after a successful query has filled every
            ' field.
            ControlboxVersionInfo = SVersionInfo

            Return (0)
        End Function
        ''' <summary>
        ''' Reconfigures the port and then sends a version query, so each call costs a full round
        ''' trip.
        ''' </summary>
        Public Overrides Function IsAlive() As Boolean
            Dim iReturnValue As Integer

            Try
                iReturnValue = InitSerialInterface()
            Catch ex As Exception
                Return (False)
            End Try

            If iReturnValue < 0 Then Return (False)
            ' GetVersionSimple returns Nothing on failure, and VB string comparison treats Nothing
            ' as equal to "", so a failure yields False here.
            If GetVersionSimple() <> "" Then Return (True)
            Return (False)
        End Function

        Overrides Function IsOnline() As Boolean
            ' Performs the same check as IsAlive, including reconfiguring the port.
            Return (IsAlive())
        End Function


#Region "----- Low Level Funktionalität -----"


        ''' <summary>
        ''' Temporär für SMARTboxenn
        ''' </summary>
        ''' <param name="iBytesToReceive"></param>
        ''' <remarks></remarks>
        Friend Overrides Function WaitForBytesReceived(ByVal iBytesToReceive As Integer) As Long
            ' Polls BytesToRead every 5 ms until the requested count is buffered. It returns -1
            ' once iTimeoutRead milliseconds have passed, otherwise the elapsed milliseconds; a
            ' request for 0 bytes returns 0 at once.
            Dim iZeitstempel As Long = Now.Ticks
            While oSerial.BytesToRead < iBytesToReceive
                System.Threading.Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME)
                ' --- timeout prüfen ---
                If (Now.Ticks - iZeitstempel) \ TimeSpan.TicksPerMillisecond >= iTimeoutRead Then Return (-1)
            End While
            Return ((Now.Ticks - iZeitstempel) \ TimeSpan.TicksPerMillisecond)
        End Function


        ''' <summary>
        ''' Sums the first iBytes bytes modulo 256 and returns 0 when iBytes is 0. Both directions
        ''' apply it to every byte except the final checksum byte.
        ''' </summary>
        Friend Shared Function CalculateCheckSum(ByVal aData() As Byte, ByVal iBytes As Integer) As Byte
            Dim bCheckSum As Byte = 0

            For iI As Integer = 0 To iBytes - 1
                bCheckSum = CByte((CInt(bCheckSum) + aData(iI)) And &HFF)
            Next iI

            Return (bCheckSum)
        End Function

#End Region 'Low Level Funktionalität

        ''' <remarks></remarks>
        Public Overrides Function InitSerialInterface() As Integer
            ' Applies 115200 baud, 8 data bits, no parity, one stop bit and DTR off. It returns -1
            ' for any port type other than a serial port and -10 if any setting throws.
            Try

                ' --- control and read initial line states ---

                If oSerial.PortType = IPortWrapper.EPortType.SERIALPORT Then

                    With oSerial

                        ' --- handle serial interface objects ---
                        .DiscardOutBuffer()
                        ' The buffers are discarded before reconfiguring, so stale bytes from an
                        ' earlier exchange are not read as a reply.
                        .DiscardInBuffer()
                        .DtrEnable = False
                        .BaudRate = 115200
                        .Parity = SerialPortWrapper.EParity.None
                        .DataBits = 8
                        .StopBits = SerialPortWrapper.EStopBits.One
                        .ReadTimeout = iTimeoutRead
                        .WriteTimeout = iTimeoutWrite

                    End With

                Else
                    Return (-1)
                End If

            Catch ex As Exception
                Return (-10)
            End Try

            Return (0)
        End Function

        ''' <summary>
        ''' Schaltet User-Kommandos frei
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function SendCMDEnabled() As Integer

            ' The unlock command is 6F 31 0D; the expected two-byte payload is 0x06 followed by
            ' the packet identifier.
            Dim abDataToSend(2), abDataToReceive(1) As Byte
            Dim iBytesReceived As Integer

            abDataToSend(0) = &H6F
            abDataToSend(1) = &H31
            abDataToSend(2) = C_PACKET_IDENTIFIER

            iBytesReceived = TransferData(abDataToSend, abDataToSend.Length, abDataToReceive, abDataToReceive.Length)

            If (iBytesReceived >= 0) AndAlso (iBytesReceived = abDataToReceive.Length) AndAlso _
               (abDataToReceive(0) = &H6) And (abDataToReceive(1) = C_PACKET_IDENTIFIER) Then
                Return (0)
            Else
                Return (-10)
            End If

        End Function

        '''<summary>
        ''' Handelt das Senden und Empfangen der Rohdaten ohne jegliche Wandlung, Adressierung und Checksummenberechnung
        ''' </summary>
        ''' <param name="aPacketToSend">Buffer mit zu sendendem Paket</param>
        ''' <param name="iBytesToSend">unadressierte Zahl an Bytes die versendet werden sollen (aPacketToSend.Length sicher gültig)</param>
        ''' <param name="aPacketToReceive">Buffer für das zu empfangene Paket</param>
        ''' <param name="iBytesToReceive">unadressierte Zahl an Bytes die empfangen werden sollen (überflüssig? aPacketToReceive.Length sicher gültig)</param>
        ''' <returns>Anzahl der Empfangenen Bytes; negativer Wert bei Fehler</returns>
        '''<remarks></remarks>
        Friend Function TransferRawPacket(ByRef aPacketToSend() As Byte, _
                   ByVal iBytesToSend As Integer, _
                   ByRef aPacketToReceive() As Byte, _
                   ByVal iBytesToReceive As Integer) As Integer

            Dim iCount As Integer
            Dim iBytesReceived As Integer = 0

            Try

                ' Runs iTransferRetriesRawPacket + 1 attempts, clearing both buffers before each
                ' write so a late reply to the previous attempt is not taken for this one.
                For iJ As Integer = 0 To iTransferRetriesRawPacket

                    ' --- clear in buffer ---
                    oSerial.DiscardInBuffer()
                    oSerial.DiscardOutBuffer()

                    ' --- send data ---
                    oSerial.Write(aPacketToSend, 0, iBytesToSend)

                    ' --- wait for response ---
                    If WaitForBytesReceived(iBytesToReceive) >= 0 Then

                        ' --- read data ---
                        iBytesReceived = oSerial.Read(aPacketToReceive, 0, iBytesToReceive)
                        System.Windows.Forms.Application.DoEvents()            ' guenstiger Zeitpunkt fuer viele UI Updates

                        ' --- all bytes read? ---
                        If iBytesReceived = iBytesToReceive Then Exit For
                    End If
                Next iJ

                ' When every attempt fails, this returns the last read count, or 0 if every wait
                ' timed out; callers therefore compare against the expected length rather than
                ' only the sign.
                Return iBytesReceived

            Catch ex As Exception
                ' Any exception from the port becomes -3.
                Return (-3)
            End Try

        End Function


        ''' <summary>
        ''' Behandelt das Senden/Empfangen von Daten über die serielle Schnittstelle, inkl. Berechung der Checksumme, adressierung und Check bei Falschadressierung
        ''' </summary>
        ''' <param name="aDataToSend">Buffer mit zu sendendem Paket (Quasi RAW)</param>
        ''' <param name="iDataBytesToSend">Zahl an Bytes die versendet werden sollen, doppelt zu aDataToSend.Length</param>
        ''' <param name="aDataToReceive">Buffer für zu empfangene Daten</param>
        ''' <param name="iDataBytesToReceive">Zahl an Bytes die empfangen werden sollen (Daten ohne Länge und Checksumme)</param>
        ''' <returns>Anzahl empfangener Daten; negativer Wert bei Timeout, Fehler oder Adressierungsproblemen</returns>
        '''<remarks></remarks>
        Friend Function TransferData(ByVal aDataToSend() As Byte, _
           ByVal iDataBytesToSend As Integer, _
           ByRef aDataToReceive() As Byte, _
           ByVal iDataBytesToReceive As Integer) As Integer


            ' The outgoing frame is [length, data..., checksum], two bytes longer than the
            ' payload.
            Dim aNestedPacketToSend(iDataBytesToSend + 1) As Byte
            Dim aNestedPacketToReceive() As Byte
            Dim iNestedPacketBytesToReceive As Integer
            Dim bAddressOK As Boolean = False
            Dim bChecksumOK As Boolean = False
            Dim bTimeout As Boolean = False
            Dim iReturnValue As Integer

            ' Payload sizes outside 0 to 2048 are rejected before anything is sent.
            If ((iDataBytesToSend < 0) Or (iDataBytesToSend > 2048)) Then Return (-4)
            If ((iDataBytesToReceive < 0) Or (iDataBytesToReceive > 2048)) Then Return (-5)


            ' With nothing to receive, the loop below returns 0 after the first send without
            ' checking any reply.
            If iDataBytesToReceive <= 0 Then
                ReDim aNestedPacketToReceive(0)
                iNestedPacketBytesToReceive = 0
            Else
                ' The expected reply is a length byte, the payload and a checksum, which is
                ' payload + 2 bytes.
                ReDim aNestedPacketToReceive(iDataBytesToReceive + 1)
                iNestedPacketBytesToReceive = aNestedPacketToReceive.Length
            End If

            Copy(aDataToSend, 0, aNestedPacketToSend, 1, iDataBytesToSend)

            ' The length byte can only hold 0 to 255; CByte raises OverflowException for larger
            ' payloads, and this line is outside any Try.
            aNestedPacketToSend(0) = CByte(iDataBytesToSend)
            aNestedPacketToSend(aNestedPacketToSend.Length - 1) = CalculateCheckSum(aNestedPacketToSend, (aNestedPacketToSend.Length - 1))

            ' Repeats the whole raw exchange up to iTransferRetriesData + 1 times; only a reply
            ' that passes all three checks returns early.
            For iAnz As Integer = 0 To iTransferRetriesData

                iReturnValue = TransferRawPacket(aNestedPacketToSend, aNestedPacketToSend.Length, aNestedPacketToReceive, iNestedPacketBytesToReceive)


                ' --- nothing to receive? ---
                If iNestedPacketBytesToReceive = 0 Then Return (0) ' --- Yes => all OK ---

                ' A raw error such as -3 becomes -5 here, which never equals the expected count,
                ' so it is counted as a timeout.
                If (iReturnValue - 2) = iDataBytesToReceive Then
                    bTimeout = False

                    ' --- check address ---
                    If aNestedPacketToReceive(0) = (iReturnValue - 2) Then
                        bAddressOK = False

                        ' --- check checksum ---
                        If aNestedPacketToReceive(aNestedPacketToReceive.Length - 1) = CalculateCheckSum(aNestedPacketToReceive, (aNestedPacketToReceive.Length - 1)) Then
                            bChecksumOK = False
                            Copy(aNestedPacketToReceive, 1, aDataToReceive, 0, iReturnValue - 2)
                            Return (iReturnValue - 2)
                        Else
                            bChecksumOK = True                 ' --- no => Bad checksum transmitted ---
                        End If
                    Else
                        ' bAddressOK and bChecksumOK are set True when their check fails, so True
                        ' marks an error; bAddressOK is cleared again when a later attempt passes
                        ' the length-byte check.
                        bAddressOK = True                      ' --- no => Wrong address transmitted ---
                    End If
                Else
                    bTimeout = True                            ' --- no => Timeout while receiving ---
                End If
            Next iAnz

            ' --- Return error value ---
            If bTimeout Then
                ' The code reported reflects the last attempt: -1 for a wrong reply length, -2 for
                ' a mismatched length byte, -3 for a bad checksum.
                Return (-1)
            ElseIf bAddressOK Then
                Return (-2)
            ElseIf bChecksumOK Then
                Return (-3)
            Else
                Return (iReturnValue)
            End If

        End Function

    End Class

End Namespace
