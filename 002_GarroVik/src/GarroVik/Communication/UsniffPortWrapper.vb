' Adapts the inherited port wrapper to devices found through a WMI query on Win32_SerialPort,
' showing their COM names with a USNIFF prefix and adding data-acquisition commands. The
' constructor registers ParseUart and UARTNacCheck for channels 0 to 8 in the inherited lookup
' tables. Incoming Misc frames carrying static or dynamic list data then become UartEventArgs and
' are raised as events. OpenAbstract enables trace on channels 0 to 7 and polls the device
' timestamp, and CloseAbstract sends Stop to the same channels. Most commands come in pairs, one
' aimed at EChannel.USniff and one at a caller-given channel, and each sends a fixed 10-byte
' payload.
Option Explicit On
Option Strict On
Imports System.Math
Imports System.Management

Namespace GarroVik.Communication
    Public Class UsniffPortWrapper
        Inherits ChantalPortWrapper

        ''' <summary>
        ''' Matched as a substring of PNPDeviceID in the GetUSniffPorts query, alongside the vendor
        ''' substring.
        ''' </summary>
        Friend Const C_USNIFF_PID As String = "PID_1337"
        ''' <summary>
        ''' Replaces the leading "COM" in every name shown to callers, so COM7 is exposed as
        ''' USNIFF7, and PortName's setter reverses the mapping.
        ''' </summary>
        Public Const C_PORTNAME_PREFIX As String = "USNIFF"

        ''' <summary>
        ''' Raised by ParseUart for TxStaticList frames, and ReceiveDynamicDAQ below for
        ''' TxDynamicList frames; both carry the channel, a copy of the payload and the converted
        ''' device timestamp.
        ''' </summary>
        Public Event ReceiveStaticDAQ As EventHandler(Of UartEventArgs)
        Public Event ReceiveDynamicDAQ As EventHandler(Of UartEventArgs)

#Region "Internal stuff"
        ''' <summary>
        ''' Tag passed with every message by the forwarding helpers in this region, which only add
        ''' it and call the shared Communication routines.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "USNIFF"
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub
#End Region

#Region "Dll name"
        Public Overrides Property PortName As String
            Get
                ' Drops the first three characters of the underlying name, whatever they are, and
                ' prepends the prefix: COM12 becomes USNIFF12.
                Return C_PORTNAME_PREFIX & oSerialPort.PortName.Substring("COM".Length)
            End Get
            Set(value As String)
                ' Drops the first six characters of the value and prepends COM: USNIFF12 becomes
                ' COM12. A value shorter than six characters makes Substring throw.
                oSerialPort.PortName = "COM" & value.Substring(C_PORTNAME_PREFIX.Length)
            End Set
        End Property
        Public Overrides ReadOnly Property PortType As IPortWrapper.EPortType
            Get
                Return IPortWrapper.EPortType.USNIFF
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            ' Covers nine channel values, 0 to 8. The ContainsKey checks keep any entry already
            ' present and avoid a second entry for the same key.
            For iChannel = 0 To 8
                If Not dicParseLookUp.ContainsKey(CType(iChannel, EChannel)) Then dicParseLookUp.Add(CType(iChannel, EChannel), AddressOf ParseUart)
                If Not dicNacCheck.ContainsKey(CType(iChannel, EChannel)) Then dicNacCheck.Add(CType(iChannel, EChannel), AddressOf UARTNacCheck)
            Next
        End Sub
#End Region

#Region "Support Functions"
        ''' <summary>
        ''' Handles frames dispatched through dicParseLookUp. Only Misc frames with the TxStaticList
        ''' or TxDynamicList subcommand are acted on, and all others are ignored.
        ''' </summary>
        Private Sub ParseUart(ByVal bChannel As Byte,
                              ByVal bCommand As Byte,
                              ByVal bSubCommand As Byte,
                              ByVal iPayLoadSize As Integer,
                              ByVal aData() As Byte)

            'We received some unsoliticed UART data.
            If bCommand = CByte(ECommand.Misc) Then
                If bSubCommand = CByte(EDAQCmd.TxStaticList) OrElse bSubCommand = CByte(EDAQCmd.TxDynamicList) Then
                    'The Uart data is inside the data field.
                    Dim byPayLoad(0 To iPayLoadSize - 1) As Byte
                    ' The event gets its own copy of the first iPayLoadSize bytes, with the
                    ' trailing timestamp bytes still included.
                    Array.Copy(aData, 0, byPayLoad, 0, iPayLoadSize)
                    'As last 4 char's of the PayLoad we have the timestamp. This is in byte array form.
                    'It is at the end of the message. Since we have no subcommand.
                    Dim uTimestamp As UInt32 = BitConverter.ToUInt32(aData, iPayLoadSize - CInt(4))
                    ' The raw device timestamp goes to CheckTimeDrift before GetDateTimeSamp
                    ' converts it into the event's Received date.
                    CheckTimeDrift(uTimestamp)
                    Dim eaArgs As New UartEventArgs(CInt(bChannel), byPayLoad, GetDateTimeSamp(uTimestamp))
                    If bSubCommand = CByte(EDAQCmd.TxStaticList) Then
                        RaiseEvent ReceiveStaticDAQ(Me, eaArgs)
                    Else
                        RaiseEvent ReceiveDynamicDAQ(Me, eaArgs)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns False for frames whose channel byte is at most 8 and whose command byte is
        ''' Trace, or Misc with one of the four list or stimulus subcommands; otherwise True. For
        ''' example, {x, 3, Misc, StaticStimulus} gives False and {x, 9, …} gives True. It reads
        ''' indices 1 to 3, so the payload must hold at least four bytes.
        ''' </summary>
        Private Function UARTNacCheck(ByVal aPayload() As Byte) As Boolean
            If aPayload(1) >= 0 AndAlso aPayload(1) <= 8 Then
                Select Case aPayload(2)
                    Case CByte(ECommand.Trace)
                        Return False
                    Case CByte(ECommand.Misc)
                        Select Case aPayload(3)
                            Case CByte(EDAQCmd.TxStaticList), CByte(EDAQCmd.TxDynamicList), CByte(EDAQCmd.StaticStimulus), CByte(EDAQCmd.DynamicStimulus)
                                Return False
                        End Select
                End Select
            End If
            Return True
        End Function

        ''' <summary>
        ''' Sends Stop with ten zero bytes to channels 0 through 7 through Write rather than
        ''' TransferCommand, and no result is examined.
        ''' </summary>
        Protected Overrides Sub CloseAbstract()

            For iChan As Integer = 0 To 7
                Write(CType(iChan, EChannel), ECommand.Misc, EDAQCmd.Stop, New Byte(0 To 9) {})
            Next
        End Sub
        Protected Overrides Sub OpenAbstract()

            ' A four-byte buffer shared by both loops, sized for the timestamp reply in the second
            ' loop.
            Dim aOutData(0 To 3) As Byte
            'First enable UART processing for all LIN channels.
            For iChan As Integer = 0 To 7
                ' Enables trace processing on each channel with a one-byte zero input and a
                ' one-byte reply. The pause and both discards keep leftover bytes from being read
                ' by the next transfer.
                TransferData(CType(iChan, EChannel), ECommand.Trace, ETraceCmd.Enable, CInt(1), New Byte(0 To 0) {}, CInt(1), aOutData)
                Threading.Thread.Sleep(20)
                oSerialPort.DiscardInBuffer()
                oSerialPort.DiscardOutBuffer()
            Next iChan

            ' Requests the device timestamp five times on EChannel.Device, expecting four bytes
            ' each time. The replies and results are not checked, and each request is followed by
            ' a 50 ms pause and a buffer flush.
            For iAttempts As Integer = 0 To 4
                TransferData(EChannel.Device, ECommand.Open, EUSniffCmd.GetTimeStamp, CInt(1), New Byte(0 To 0) {}, CInt(4), aOutData)
                Threading.Thread.Sleep(50)
                oSerialPort.DiscardInBuffer()
                oSerialPort.DiscardOutBuffer()
            Next iAttempts
        End Sub

        ''' <summary>
        ''' Gets all available ports.
        ''' </summary>
        Public Overrides Function GetAvailablePorts() As String()
            ' Queries WMI again on every call, exactly as GetPortNames does.
            Return GetUSniffPorts.ToArray
        End Function
        ''' <summary>
        ''' This is a small hack and should be ported to every port wrapper.
        ''' The ports returned are treated as NOT opened - yet it can be opened
        ''' </summary>
        Public Overrides Function GetPortNames() As String()

            Return GetUSniffPorts.ToArray
        End Function
        ''' <summary>
        ''' Gets all available ports.
        ''' </summary>
        Public Shared Function GetUSniffPorts() As List(Of String)

            Dim oRet As New List(Of String)
            ' Both the vendor substring and C_USNIFF_PID must appear in PNPDeviceID. No match
            ' gives an empty list.
            Using oSearch As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2",
                                 "SELECT * FROM Win32_SerialPort WHERE PNPDeviceID LIKE '%VID_2E77%' AND PNPDeviceID LIKE '%" & C_USNIFF_PID & "%'")
                Using oResults As ManagementObjectCollection = oSearch.Get
                    For Each oUSniff As ManagementObject In oResults
                        ' Disposes each ManagementObject as soon as its DeviceID has been read.
                        Using oUSniff
                            Dim sDeviceID As String = oUSniff("DeviceID").ToString
                            ' Remove(0, 3) drops the first three characters of a DeviceID such as
                            ' COM5, giving USNIFF5, in the same format the PortName setter
                            ' accepts.
                            oRet.Add(C_PORTNAME_PREFIX & sDeviceID.Remove(0, 3))
                        End Using
                    Next
                End Using
            End Using
            Return oRet
        End Function

        Public Function StartDAQ() As SCommunicationError

            ' Start command with ten zero bytes to EChannel.USniff. The channel overload below
            ' logs at debug level 1 first and sends the same frame to the given channel.
            Return TransferCommand(EChannel.USniff, ECommand.Misc, EDAQCmd.Start, CInt(10), New Byte(0 To 9) {})
        End Function
        Public Function StartDAQ(ByVal iChannel As Integer) As SCommunicationError

            ShowVerboseDebugMessage("StartDAQ_" & iChannel.ToString, 1)
            Return TransferCommand(CType(iChannel, EChannel), ECommand.Misc, EDAQCmd.Start, CInt(10), New Byte(0 To 9) {})
        End Function
        Public Function StopDAQ() As SCommunicationError

            Return TransferCommand(EChannel.USniff, ECommand.Misc, EDAQCmd.Stop, CInt(10), New Byte(0 To 9) {})
        End Function
        Public Function StopDAQ(ByVal iChannel As Integer) As SCommunicationError

            ShowVerboseDebugMessage("StopDAQ_" & iChannel.ToString, 1)
            Return TransferCommand(CType(iChannel, EChannel), ECommand.Misc, EDAQCmd.Stop, CInt(10), New Byte(0 To 9) {})
        End Function
        ''' <summary>
        ''' Initialize a readout sequence, but not yet start reading values. Therefore all dynamic values can be used to configure the readout
        ''' </summary>
        Public Function InitDAQList() As SCommunicationError

            ' Same ten-byte zero frame as StartDAQ, with the InitList subcommand.
            Return TransferCommand(CType(EChannel.USniff, EChannel), CType(ECommand.Misc, ECommand), EDAQCmd.InitList, CInt(10), New Byte(0 To 9) {})
        End Function
        Public Function InitDAQList(ByVal iChannel As Integer) As SCommunicationError

            ShowVerboseDebugMessage("InitDAQ_" & iChannel.ToString, 1)
            Return TransferCommand(CType(iChannel, EChannel), CType(ECommand.Misc, ECommand), EDAQCmd.InitList, CInt(10), New Byte(0 To 9) {})
        End Function
        Public Function SetStaticList(ByVal liStaticParameter As List(Of Integer)) As SCommunicationError

            Dim aPayload(0 To 9) As Byte
            Dim iIndex As Integer = CInt(0)

            ' More than ten IDs is rejected before anything is sent, because the payload has
            ' exactly ten slots.
            If liStaticParameter.Count > 10 Then
                Return New SCommunicationError(ECommunicationError.VALUE_NOT_IN_RANGE_ERROR)
            End If

            ' Writes each ID into the next slot, and unused slots stay zero: [3, 7] gives {3, 7,
            ' 0, 0, 0, 0, 0, 0, 0, 0}. An ID outside 0 to 255 makes CByte throw OverflowException.
            liStaticParameter.ForEach(Sub(x)
                                          aPayload(iIndex) = CByte(x)
                                          iIndex += CInt(1)
                                      End Sub)

            Return TransferCommand(CType(EChannel.USniff, EChannel), CType(ECommand.Misc, ECommand), EDAQCmd.SetStaticList, CInt(10), aPayload)
        End Function


        Public Function SetStaticList(ByVal iChannel As Integer, ByVal liStaticParameter As List(Of Integer)) As SCommunicationError

            Dim aPayload(0 To 9) As Byte
            Dim iIndex As Integer = CInt(0)

            ' Same ten-slot limit and layout as the overload above, sent to the caller's channel
            ' after a debug message.
            If liStaticParameter.Count > 10 Then
                Return New SCommunicationError(ECommunicationError.VALUE_NOT_IN_RANGE_ERROR)
            End If

            ShowVerboseDebugMessage("SetStaticList_" & iChannel.ToString, 1)
            liStaticParameter.ForEach(Sub(x)
                                          aPayload(iIndex) = CByte(x)
                                          iIndex += CInt(1)
                                      End Sub)

            Return TransferCommand(CType(iChannel, EChannel), CType(ECommand.Misc, ECommand), EDAQCmd.SetStaticList, CInt(10), aPayload)
        End Function
        ''' <summary>
        ''' Sends one SetDynamicList frame per tuple, in list order, and returns the first error.
        ''' Frames already sent stay in effect, and an empty list returns OK without sending
        ''' anything.
        ''' </summary>
        Public Function SetDynamicList(ByVal liDynamicParameter As List(Of Tuple(Of Byte, Byte, Int64))) As SCommunicationError
            Dim seError As New SCommunicationError(ECommunicationError.OK)

            For Each e As Tuple(Of Byte, Byte, Int64) In liDynamicParameter

                seError = SetDynamicList(e.Item1, e.Item2, e.Item3)

                If seError.IsError Then Exit For

            Next

            Return seError

        End Function
        Public Function SetDynamicList(ByVal iUID As Byte, ByVal iSize As Byte, ByVal uAddress As Int64) As SCommunicationError

            Dim aPayload(0 To 9) As Byte

            aPayload(0) = iUID
            aPayload(1) = iSize
            ' Layout: byte 0 is the UID, byte 1 the size, and bytes 2 to 5 the lowest four address
            ' bytes in host order, with bytes 6 to 9 zero. On a little-endian host, &H12345678
            ' gives bytes 78 56 34 12.
            Array.Copy(BitConverter.GetBytes(uAddress), 0, aPayload, 2, 4)
            Return TransferCommand(CType(EChannel.USniff, EChannel), CType(ECommand.Misc, ECommand), EDAQCmd.SetDynamicList, CInt(10), aPayload)
        End Function

        ''' <summary>
        ''' Per-channel counterpart of the list overload above, stopping at the first failing item.
        ''' </summary>
        Public Function SetDynamicList(ByVal iChannel As Integer, ByVal liDynamicParameter As List(Of Tuple(Of Byte, Byte, Int64))) As SCommunicationError
            Dim seError As New SCommunicationError(ECommunicationError.OK)

            For Each e As Tuple(Of Byte, Byte, Int64) In liDynamicParameter

                seError = SetDynamicList(iChannel, e.Item1, e.Item2, e.Item3)

                If seError.IsError Then Exit For

            Next

            Return seError

        End Function

        Public Function SetDynamicList(ByVal iChannel As Integer, ByVal iUID As Byte, ByVal iSize As Byte, ByVal uAddress As Int64) As SCommunicationError

            ' Same payload layout as the USniff overload, sent to the caller's channel.
            Dim aPayload(0 To 9) As Byte

            aPayload(0) = iUID
            aPayload(1) = iSize

            ShowVerboseDebugMessage("SetDynamicList_" & iChannel.ToString, 1)
            Array.Copy(BitConverter.GetBytes(uAddress), 0, aPayload, 2, 4)
            Return TransferCommand(CType(iChannel, EChannel), CType(ECommand.Misc, ECommand), EDAQCmd.SetDynamicList, CInt(10), aPayload)
        End Function

        Public Function SetTimeslice(ByVal iTimeslice As Integer) As SCommunicationError
            Dim aPayload(0 To 9) As Byte
            ' The range check keeps Convert.ToUInt16 from overflowing. An out-of-range value
            ' returns an error with nothing sent.
            If iTimeslice < 0 OrElse 65535 < iTimeslice Then
                Return New SCommunicationError(ECommunicationError.VALUE_NOT_IN_RANGE_ERROR)
            End If
            ' Bytes 0 and 1 hold the timeslice in host order, and the rest stay zero: 1000
            ' (&H03E8) gives E8 03 on a little-endian host.
            Array.Copy(BitConverter.GetBytes(Convert.ToUInt16(iTimeslice)), 0, aPayload, 0, 2)
            Return TransferCommand(CType(EChannel.USniff, EChannel), CType(ECommand.Misc, ECommand), EDAQCmd.SetTimeslice, CInt(10), aPayload)
        End Function

        ''' <summary>
        ''' Same range check and layout as above, addressed to the caller's channel.
        ''' </summary>
        Public Function SetTimeslice(ByVal iChannel As Integer, ByVal iTimeslice As Integer) As SCommunicationError
            Dim aPayload(0 To 9) As Byte
            If iTimeslice < 0 OrElse 65535 < iTimeslice Then
                Return New SCommunicationError(ECommunicationError.VALUE_NOT_IN_RANGE_ERROR)
            End If

            ShowVerboseDebugMessage("SetTimeslice_" & iChannel.ToString, 1)
            Array.Copy(BitConverter.GetBytes(Convert.ToUInt16(iTimeslice)), 0, aPayload, 0, 2)
            Return TransferCommand(CType(iChannel, EChannel), CType(ECommand.Misc, ECommand), EDAQCmd.SetTimeslice, CInt(10), aPayload)
        End Function

        ''' <summary>
        ''' aReadData is replaced with a new iSize-byte array that the caller sees through ByRef.
        ''' iSize must be at least 1 because reply byte 0 is read on success.
        ''' </summary>
        Public Function StaticStimulus(ByVal iValueToRead As Integer, ByVal iSize As Integer, ByRef aReadData() As Byte) As SCommunicationError
            '1 Byte of value to read. Link header will be generated in firmware
            Dim aPayload(0 To 9) As Byte
            'So lets set the input data to the values we want to read.
            ReDim aReadData(0 To iSize - 1)
            aPayload(0) = CByte(iValueToRead)
            ' Any transfer failure is reported as DATA_TRANSFER_ERROR without its details. On
            ' success, the first reply byte decides between OK and BAD_COMMAND_CALL_ERROR.
            If TransferData(EChannel.USniff, ECommand.Misc, EDAQCmd.StaticStimulus, CInt(10), aPayload, iSize, aReadData).IsError Then
                Return New SCommunicationError(ECommunicationError.DATA_TRANSFER_ERROR)
            Else
                Return New SCommunicationError(If(aReadData(0) = CByte(Stream.EReplyByte.OK), ECommunicationError.OK, ECommunicationError.BAD_COMMAND_CALL_ERROR))
            End If
        End Function
        ''' <summary>
        ''' Returns the transfer error unchanged. On success it returns OK from the transfer result
        ''' alone and leaves the reply, including byte 0, to the caller in aReadData.
        ''' </summary>
        Public Function StaticStimulus(ByVal iChannel As Integer, ByVal iValueToRead As Integer, ByVal iSize As Integer, ByRef aReadData() As Byte) As SCommunicationError
            '1 Byte of value to read. Link header will be generated in firmware
            Dim aPayload(0 To 9) As Byte
            'So lets set the input data to the values we want to read.
            ReDim aReadData(0 To iSize - 1)
            aPayload(0) = CByte(iValueToRead)
            Dim errCom As SCommunicationError
            errCom = TransferData(CType(iChannel, EChannel), ECommand.Misc, EDAQCmd.StaticStimulus, CInt(10), aPayload, iSize, aReadData)
            If errCom.IsError Then
                Return errCom
            Else
                Return New SCommunicationError(ECommunicationError.OK)
            End If
        End Function
        ''' <summary>
        ''' Passes a transfer error through unchanged. On success, like StaticStimulus, it checks
        ''' reply byte 0 against Stream.EReplyByte.OK.
        ''' </summary>
        Public Function DynamicStimulus(ByVal IDynamicUUID As Integer, ByVal iSize As Integer, ByRef aReadData() As Byte) As SCommunicationError
            '1 Byte of value to read. Link header will be generated in firmware
            Dim aPayload(0 To 9) As Byte
            'So lets set the input data to the values we want to read.
            ReDim aReadData(0 To iSize - 1)
            aPayload(0) = CByte(IDynamicUUID)
            Dim errCom As SCommunicationError
            errCom = TransferData(EChannel.USniff, ECommand.Misc, EDAQCmd.DynamicStimulus, CInt(10), aPayload, iSize, aReadData)
            If errCom.IsError Then
                Return errCom
            Else
                Return New SCommunicationError(If(aReadData(0) = CByte(Stream.EReplyByte.OK), ECommunicationError.OK, ECommunicationError.BAD_COMMAND_CALL_ERROR))
            End If
        End Function
        ''' <summary>
        ''' Maps any transfer error to DATA_TRANSFER_ERROR and returns OK otherwise, with no check
        ''' of the reply byte.
        ''' </summary>
        Public Function DynamicStimulus(ByVal iChannel As Integer, ByVal IDynamicUUID As Integer, ByVal iSize As Integer, ByRef aReadData() As Byte) As SCommunicationError
            '1 Byte of value to read. Link header will be generated in firmware
            Dim aPayload(0 To 9) As Byte
            'So lets set the input data to the values we want to read.
            ReDim aReadData(0 To iSize - 1)
            aPayload(0) = CByte(IDynamicUUID)
            Dim errCom As SCommunicationError
            errCom = TransferData(CType(iChannel, EChannel), ECommand.Misc, EDAQCmd.DynamicStimulus, CInt(10), aPayload, iSize, aReadData)
            If errCom.IsError Then
                Return New SCommunicationError(ECommunicationError.DATA_TRANSFER_ERROR)
            Else
                Return New SCommunicationError(ECommunicationError.OK)
            End If
        End Function

#End Region

#Region "Classes"
        ''' <summary>
        ''' Holds channel, data and receive time for the DAQ events. Data keeps the array reference
        ''' it is given, and the two shorter constructors leave Received at the default Date value.
        ''' </summary>
        Public Class UartEventArgs
            Inherits EventArgs
            Sub New()

            End Sub
            Sub New(ByVal iChannel As Integer, ByVal aData() As Byte)
                Me.iChannel = iChannel
                Me.aData = aData
            End Sub

            Sub New(ByVal iChannel As Integer, ByVal aData() As Byte, ByVal dtReceived As Date)
                Me.iChannel = iChannel
                Me.aData = aData
                Me.dtReceived = dtReceived
            End Sub

            Private iChannel As Integer
            Public Property Channel() As Integer
                Get
                    Return iChannel
                End Get
                Set(ByVal value As Integer)
                    iChannel = value
                End Set
            End Property

            Private aData() As Byte
            Public Property Data() As Byte()
                Get
                    Return aData
                End Get
                Set(ByVal value As Byte())
                    aData = value
                End Set
            End Property

            Private dtReceived As Date
            Public Property Received() As Date
                Get
                    Return dtReceived
                End Get
                Set(ByVal value As Date)
                    dtReceived = value
                End Set
            End Property

        End Class
#End Region

#Region "Enums"
        ''' <summary>
        ''' Subcommand byte values sent by the commands above and compared by ParseUart and
        ''' UARTNacCheck. Changing a value changes the wire protocol.
        ''' </summary>
        Private Enum EDAQCmd As Byte
            Misc = 1
            TxStaticList = 2
            TxDynamicList = 3
            SetStaticList = 4
            SetDynamicList = 5
            GetStaticList = 6
            GetDynamicList = 7
            StaticStimulus = 8
            DynamicStimulus = 9
            InitList = 10
            GetFreeItems = 11
            SetTimeslice = 12
            Start = 13
            [Stop] = 14
        End Enum

        ''' <summary>
        ''' Trace subcommand values. Of these, only Enable is sent in this class, by OpenAbstract.
        ''' </summary>
        Private Enum ETraceCmd As Byte
            Out = 1
            Enable = 2
            EnableModule = 3
        End Enum
#End Region

    End Class
End Namespace
