Option Strict On
Option Explicit On
Imports System.Threading
Imports System.ComponentModel

Namespace GarroVik.Communication
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class USB2LDHandset

        Private oSerialPort As IPortWrapper

        Public Enum enUSB2LogicDriveHSError
            NONE_ERROR = 0              '0x00
            WRONG_MODE					    '0x01: Returned, if the <ADDR> byte is not 0xFF
            WRONG_ARGUMENT					      '0x02: Returned, if a wrong argument is send to the USB2LD
            TIMEOUT_ERROR				    '0x03: Set instead of 0xFF, if the USB2LD did not found the answer of the module ( if response flag is set )
            UNKNOW_ERROR = 255				      '0xFF: Returned, if no handler was found for the specified command
        End Enum

        '*******************************************************************************************************************************
        '*******************************************************************************************************************************
        '* Function Name  : USB2LDHandset
        '* Description    : Konstruktor, welcher ein gültiges Serialport in Parameterform übergeben bekommt
        '* Params         : 
        '					(1): oSerialPort -> Objekt des Serialports an welchen die USB2LogicDrive angeschlossen ist
        Public Sub New(oSerialPort As IPortWrapper)
            Me.oSerialPort = oSerialPort

            ' Constructing the object already sends the mode and filter commands over the port.
            ' The result is not kept here; call SetHandsetModeActive directly to see it.
            Me.SetHandsetModeActive()


        End Sub


        '*******************************************************************************************************************************
        '*******************************************************************************************************************************
        '* Function Name  : InitSerialInterface
        '* Note           :BlockMode=None
        Public Function InitSerialInterface() As SCommunicationError
            Return USB2LOGICdrive.InitSerialInterface(Me.oSerialPort, 100, 100)
        End Function

        Public Function SetHandsetModeActive() As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.OK)
            oError = USB2LOGICdrive.SwitchMode(oSerialPort, USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2HSEMULATION_CANSNIFFER, USB2LOGICdrive.EnumUSB2LogicDriveHSBusMode.NONE)
            ' The filter is only set after a successful mode switch; otherwise the mode-switch
            ' error is returned.
            If oError.IsError = False Then
                oError = USB2LOGICdrive.SetFilter(oSerialPort, USB2LOGICdrive.EnumUSB2LogicDriveFilter.XCP_RX)
            End If

            Return oError
        End Function
        Public Function TransferData(ByRef aDataToSend() As Byte, iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, iDataBytesToReceive As Integer, ByRef oPacketInfo As ControlBox.SErrorPacket) As SCommunicationError

            Dim oResponseError As SCommunicationError
            Dim iLoopCounter As Integer = 0
            Dim bPacketError As Boolean
            oResponseError = New SCommunicationError(0)      '@CR083150: Parameter expects one argument not none use 0 instead!

            'Wrong number of bytes to send / receive
            If iDataBytesToSend < 0 Or iDataBytesToSend > 255 Then Return New SCommunicationError(ECommunicationError.WRONG_NUMBER_OF_BYTES_TO_SEND_OR_RECEIVE)
            If iDataBytesToReceive < 0 Or iDataBytesToReceive > 254 Then Return New SCommunicationError(ECommunicationError.WRONG_NUMBER_OF_BYTES_TO_SEND_OR_RECEIVE)

            ' The loop runs while the counter is 0 to 3, so up to four attempts are made in total.
            Do
                oPacketInfo = New ControlBox.SErrorPacket
                ' iDataBytesToSend sets how much is sent; the array length of aDataToReceive sets
                ' how much is expected, so it must be sized to the full expected reply. It is
                ' replaced by TransferRawPacket's array.
                oResponseError = Me.TransferRawPacket(aDataToSend, iDataBytesToSend, aDataToReceive, aDataToReceive.Length, oPacketInfo)

                'timeout error (return NW_ERR_INVALID_DATA because response has no data) -> fatal error, no more tries, send TransferRawPacket response back
                If oResponseError.AffectedDataBytesOrElements = 0 Then
                    Return oResponseError
                End If
                ' Success needs the reply length to equal the receive buffer length; any other
                ' count is retried.
                If oResponseError.AffectedDataBytesOrElements = aDataToReceive.Length Then
                    bPacketError = False
                    Exit Do
                End If
                bPacketError = True
                iLoopCounter += 1
            Loop While iLoopCounter <= 3

            ' After the last attempt, an error from TransferRawPacket takes precedence over the
            ' generic INVALID_RESPONSE.
            If oResponseError.IsError Then
                Return oResponseError
                'no response error, but no response data expected and wrong num AffectedDataBytesOrElements return (According to (1) RESPONSE_TIMEOUT, error_bytes = 0)
            ElseIf bPacketError Then
                Return New SCommunicationError(ECommunicationError.INVALID_RESPONSE)
            Else
                Return oResponseError
            End If
        End Function


        '*******************************************************************************************************************************
        '*******************************************************************************************************************************
        '* Function Name  : TransferRawPacket
        '* Description    : Tauscht mit der angeschlossenen USB2LogicDriveSingle die gewünschten Daten. In aDataToReceive muss genügend 
        '                   Speicher allokiert sein, damit die Daten ankommen können.
        '* Params         : 
        '					(1): sDataToSend            -> Formatierte Daten welche versendet werden sollen
        '					(2): iDataBytesToSend       -> Anzahl Bytes welche versendet werden sollen
        '					(3): aDataToReceive         -> Objekt welches die empfangenen Bytedaten aufnimmt
        '					(4): iDataBytesToReceive    -> Anzahl Bytes welche vom USBLogicdrive empfangen werden sollen
        '* Note 		 : Es können alle Parameter als NULL übergeben werden, jedoch ist dann sicherzustellen, dass 
        '				   die Anzahl Bytes zum Senden (iDataBytesToSend), resp. empfangen (iDataBytesToReceive), auf 0 gesetzt wird.
        '				 - Empfangenes Handshake wird nicht in das Objekt aDataToReceive übertragen; Es wird davon ausgegangen, das das 
        '                  Handshake bereits empfangen wurde.

        Friend Function TransferRawPacket(ByRef aPacketToSend() As [Byte], iBytesToSend As Integer, ByRef aPacketToReceive() As [Byte], iBytesToReceive As Integer, ByRef oPacketInfo As ControlBox.SErrorPacket) As SCommunicationError
            Dim iOverheadBytes As Integer = 2
            ' Three bytes hold 0xFF, the command or error marker, and the error code of an error
            ' reply.
            Dim aReceiveHead As Byte() = New Byte(2) {}
            '0xFF / CMD / LEN / DAT0.. DAT254 / ADC
            Try
                'Init Output packet

                oPacketInfo = New ControlBox.SErrorPacket
                Dim iIndex As Integer = 0                                              '@CR083150
                'Send Data
                Me.oSerialPort.DiscardInBuffer()
                ' Both buffers are emptied before writing so leftover bytes from an earlier
                ' exchange are not read as this reply's head.
                Me.oSerialPort.DiscardOutBuffer()
                Me.oSerialPort.Write(aPacketToSend, 0, iBytesToSend)
                'receive first bytes 0xFF CMD / ERR LEN or ERR
                '(1) Wait until the port has in minimum 2 bytes
                If WaitForBytesReceived(iOverheadBytes) < 0 Then Return New SCommunicationError(ECommunicationError.INVALID_RESPONSE)
                '(2) Read in minimum 2 bytes, to check if its no error
                If Me.oSerialPort.Read(aReceiveHead, 0, 2) < 2 Then Return New SCommunicationError(ECommunicationError.INVALID_RESPONSE)

                'First byte is always 0xFF
                If aReceiveHead(1) = 254 Then
                    ' A second byte of 254 marks an error reply, which carries exactly one more
                    ' byte, the error code.
                    WaitForBytesReceived(1)
                    'Response cannot be received
                    aPacketToReceive = Nothing
                    Me.oSerialPort.Read(aReceiveHead, 2, 1)

                    oPacketInfo.RawDataPacket = aReceiveHead
                    oPacketInfo.PacketType = ControlBox.EnumPacketType.ERROR_MESSAGE
                    ' The error byte is cast unchecked, so values outside the enum pass through as
                    ' plain numbers.
                    oPacketInfo.ErrorCode = CType(aReceiveHead(2), enUSB2LogicDriveHSError)
                    Dim oReturnError As New SCommunicationError(ECommunicationError.ERROR_RESPONSE_RECEIVED, New SCommunicationError.SErrorSpecifier(Of ControlBox.SErrorPacket)(oPacketInfo))

                    Return oReturnError
                Else
                    ' iBytesToReceive counts the whole reply, including the two head bytes already
                    ' read, so only the remainder is still awaited.
                    Dim iBytesToRead As Integer = iBytesToReceive - iOverheadBytes          '@CR083150
                    If WaitForBytesReceived(iBytesToRead) < 0 Then Return New SCommunicationError(ECommunicationError.INVALID_RESPONSE)


                    ' ReDim Preserve keeps the two head bytes already read, so the returned array
                    ' is the whole reply starting with 0xFF. For example, iBytesToReceive = 10
                    ' gives indices 0 to 9, with 8 of them read below.
                    ReDim Preserve aReceiveHead(iBytesToReceive - 1)


                    If Me.oSerialPort.Read(aReceiveHead, 2, iBytesToRead) < iBytesToRead Then Return New SCommunicationError(ECommunicationError.INVALID_RESPONSE)
                    aPacketToReceive = aReceiveHead
                    oPacketInfo.PacketType = ControlBox.EnumPacketType.DATA_PACKET
                    Return New SCommunicationError(ECommunicationError.OK, aReceiveHead.Length)
                End If
            Catch excp As Exception
                ' Every exception is reported as SERIALPORT_ACCESS_DENIED, whatever its cause; the
                ' exception itself travels inside the error.
                oPacketInfo.PacketType = ControlBox.EnumPacketType.UNKNOWN
                Return New SCommunicationError(ECommunicationError.SERIALPORT_ACCESS_DENIED, excp)
            End Try
        End Function

        '*******************************************************************************************************************************
        '*******************************************************************************************************************************
        '* Function Name  : USB2LD_WaitFoorBytesReceived
        '* Description    : Wartet, bis der USB2LogicDriveSingle-Buffer genügend Daten bereitstellt.
        Private Function WaitForBytesReceived(iBytesToReceive As Integer) As Long
            Dim lStartTime As Long
            Const DEFAULT_RESPONSE_TIMEOUT As Integer = 50
            lStartTime = DateAndTime.Now.Ticks
            '1 Tick = 100 Nanosekunden. Diese Werte müssen deshalb entsprechend umgewandelt werden -> Millisekunden
            While Me.oSerialPort.BytesToRead < iBytesToReceive
                ' Polling every 5 ms means the wait can overrun 50 ms by up to one sleep.
                Thread.Sleep(5)
                ' One tick is 100 ns, so dividing by 10000 gives milliseconds. For example, 500000
                ' ticks is 50 ms, which reaches the timeout.
                If ((DateAndTime.Now.Ticks - lStartTime) \ 10000) >= DEFAULT_RESPONSE_TIMEOUT Then
                    Return -1
                End If
            End While
            ' Returns the elapsed milliseconds on success and -1 on timeout.
            Return (DateAndTime.Now.Ticks - lStartTime) \ 10000
        End Function

    End Class
End Namespace
