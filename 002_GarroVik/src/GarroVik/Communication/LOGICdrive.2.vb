Option Strict On

Imports System.Threading
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Garrovik.Communication

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This class contains the LOGICdrive1.* specific commands. It inherits from the 
    ''' class <see cref="UnknownXCPOnCANControlbox">UnknownXCPOnCANControlbox</see>
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class LOGICDrive
        Inherits UnknownXCPOnCANControlbox

        ''' <summary>
        ''' This is Shared and not read-only, so reassigning it changes what every later constructor
        ''' of this class passes to the base class. The alternative spelling below is not passed by
        ''' these constructors.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LOGICdrive"
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "LogicDrive"
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.LOGICdrive

        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal aSlaveAdress As Byte())
            MyBase.New(oSerialInterfaceInstance, aSlaveAdress, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The HandsetVirtual class will implement the functionality for a virtual DORTERIO. 
    ''' The DORTERIO commands will be handled by internal functions of the HandsetVirtual class
    ''' and send directly to the LOGICdrive controlbox. The communication with the LOGICdrive
    ''' controlbox will be implemented in an instance of a <see cref="LOGICDrive">LOGICdrive</see>.
    ''' Because an DORTERIO will communicate directly with the LOGICdrive controlbox, no additional
    ''' virtual controlbox class will be implemented.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class clsLogicDriveVirtuelHandset
        Implements IVirtualHandset

#Region "Definition of lokal members"
        ' ------------------------------------------------------------------------------
        ' Members
        ' ==============================================================================
        ' Name                      Description
        ' ------------------------------------------------------------------------------
        Private Display As clsDORTERIOVirtualHandset.HandsetDisplay = New clsDORTERIOVirtualHandset.HandsetDisplay(True)
        Private ValidDORTERIOCommandsReceived As Boolean = False
        Private enDisplayDigits As Integer = 3                    ' Numbers of digits, that will be displayed for a #.## value, this value can be 3 or 4             
        Private bControlBoxAwake As Boolean = False
        Private oUsb2LDHandset As USB2LDHandset
        ' ------------------------------------------------------------------------------
        ' Public constants
        ' --------------------------------------------------------------------------------
        Public oPacketInfo As ControlBox.SErrorPacket
        Friend SerialPortWrapper As IPortWrapper
        ' ------------------------------------------------------------------------------
        ' Private constants
        ' --------------------------------------------------------------------------------
        Private Const TIMEOUT_READ As Int32 = 20
        Private Const TIMEOUT_WRITE As Int32 = 100
        Private Const PAUSE_AFTER_SENT_COMMAND As Integer = 50
        Private Const WAKEUP_TIMEOUT As Int32 = 2000   ' Timeout to wakeup the Controlbox
        Private MAX_NUM_MOTOR_GROUPS As Integer = 10
        ''' <summary>
        ''' The memo range checks below depend on this value. Each memo table has six rows, so
        ''' raising it without adding rows makes the lookups throw IndexOutOfRangeException.
        ''' </summary>
        Private MAX_NUM_MEMO_POSITIONS As Integer = 6
        Private Const MIN_RECEIVED_DORTERIO_CMD_LENGTH As Integer = 5
        Private Const MAX_RECEIVED_DORTERIO_CMD_LENGTH As Integer = 7
        Private Const DORTERIO_COMPANY_CODE As Integer = &H9S

        ' Default Messages
        Private DORTERIOCmdEmptyKey() As Byte = {&HCF, 9, 0, 0, 0, &H82, 90}
        ''' <summary>
        ''' Every fixed frame in this region has seven bytes and ends with the 8-bit sum of the
        ''' first six. Example for this one: 0xCF + 9 + 0 + 1 + 0 + 0x82 = 347, and 347 - 256 = 91.
        ''' Changing any byte means recomputing the last one, as SendMultiButtons does.
        ''' </summary>
        Private DORTERIOCmdMoveUp() As Byte = {&HCF, 9, 0, 1, 0, &H82, 91}
        Private DORTERIOCmdMoveDown() As Byte = {&HCF, 9, 0, 4, 0, &H82, 94}

        ' Double dimension array for MemoNum messages
        Private DORTERIOCmdMoveMemoNum()() As Byte = {
            New Byte() {207, 9, 0, 16, 0, 130, 106},
            New Byte() {207, 9, 0, 32, 0, 130, 122},
            New Byte() {207, 9, 0, 64, 0, 130, 154},
            New Byte() {207, 9, 0, 128, 0, 130, 218},
            New Byte() {207, 9, 1, 0, 0, 130, 91},
            New Byte() {207, 9, 2, 0, 0, 130, 92}
        }

        ' Double dimension array for Memo double click messages
        Private DORTERIOCmdMoveMemoNumDoubleClick()() As Byte = {
            New Byte() {207, 9, 8, 16, 0, 130, 114},
            New Byte() {207, 9, 8, 32, 0, 130, 130},
            New Byte() {207, 9, 8, 64, 0, 130, 162},
            New Byte() {207, 9, 8, 128, 0, 130, 226},
            New Byte() {207, 9, 9, 0, 0, 130, 99},
            New Byte() {207, 9, 10, 0, 0, 130, 100}
        }

        Private DORTERIOCmdSKeySingle() As Byte = {&HCF, 9, 4, 0, 0, 130, 94}
        Private DORTERIOCmdSKeyLong() As Byte = {&HCF, 9, 28, 0, 0, 130, 118}

#End Region

        Private _DisplayDigits As Integer

        Public Property DisplayDigits() As Integer Implements IVirtualHandset.DisplayDigits
            Get
                Return _DisplayDigits
            End Get
            Set(ByVal Value As Integer)
                _DisplayDigits = Value
            End Set
        End Property

        ' ----------------------------------------------------------------------------------
        ' Definition of reference to Controlbox
        ' ==================================================================================
        Private _oXCPonCan As UnknownXCPOnCANControlbox

        Private Property oXCPonCan() As UnknownXCPOnCANControlbox
            Get
                Return _oXCPonCan
            End Get
            Set(ByVal Value As UnknownXCPOnCANControlbox)
                _oXCPonCan = Value
            End Set
        End Property

        Public Property XCPonCan() As UnknownXCPOnCANControlbox
            Get
                Return (oXCPonCan)
            End Get
            Set(ByVal Value As UnknownXCPOnCANControlbox)
                oXCPonCan = Value
            End Set
        End Property

#Region "Definition of Properties/Functions"

#Region "Interface functions"

        ''' <summary>
        ''' Constructor for setting a reference to the Controlbox.
        ''' </summary>
        ''' <param name="oXCPonCan">
        ''' Pointer to Controlbox object.
        ''' </param>
        Public Sub New(ByVal oXCPonCan As UnknownXCPOnCANControlbox)
            ' The controlbox must be set first because its serial wrapper is read next. A Nothing
            ' argument throws NullReferenceException here.
            Me.XCPonCan = oXCPonCan
            ' The virtual handset reuses the controlbox's port wrapper rather than getting one of
            ' its own, so both send over the same wrapper.
            Me.SerialPortWrapper = Me.XCPonCan.oSerial
            oUsb2LDHandset = New USB2LDHandset(Me.SerialPortWrapper)
        End Sub

        Public ReadOnly Property ProtocolSerial As Boolean Implements IVirtualHandset.ProtocolSerial
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Always returns -1 and opens nothing. Traffic uses the wrapper taken from the controlbox
        ''' in the constructor.
        ''' </summary>
        Public Function Connect(ComPort As String) As Integer Implements IVirtualHandset.Connect
            Return -1
        End Function

        Public Function Disconnect() As Integer Implements IVirtualHandset.Disconnect
            Return -1
        End Function

        ''' <summary>
        ''' This method calculates the display for a DORTERIO2.* from the sent DORTERIO commando
        ''' </summary>
        ''' <param name="aCmd">commando to decode</param>
        ''' <returns>String with DORTERIO-Display content</returns>
        Private Function CalculateHandsetDisplay(ByVal aCmd() As Byte, ByRef sDisplay As String) As Integer
            Dim sDisp As String = ""
            Dim iRetVal As Integer

            ' The reply type comes from the second byte. The function returns -5 on a wrong
            ' length, -4 on a checksum mismatch, -10 for an unknown type and 0 on success.
            Select Case aCmd(1)
                Case &H10
                    If Not (aCmd.Length = 7) Then
                        iRetVal = -5 ' Invalid input
                    Else
                        Dim iData1 As Byte = aCmd(2)
                        Dim iData2 As Byte = aCmd(3)
                        Dim iData3 As Byte = aCmd(4)
                        Dim iChecksum As Byte = aCmd(6)
                        Dim iCalcChecksum As Byte = 0
                        ' The checksum is the 8-bit sum of every byte except the last, compared
                        ' with index 6, which is the last byte of a 7-byte frame.
                        For i As Integer = 0 To aCmd.Length - 2
                            iCalcChecksum = CByte((CInt(iCalcChecksum) + aCmd(i)) And &HFF)
                        Next
                        If Not (iCalcChecksum = iChecksum) Then
                            iRetVal = -4 ' Checksum error
                        Else
                            ' Calculate number 
                            Dim dNumber As Double = (CInt(iData1) << 8) + iData2
                            ' The value is the big-endian 16-bit number in bytes 2 and 3, and byte
                            ' 4 picks the decimal places. Values 1, 2, 4 and 8 give 1, 2, 3 and 4
                            ' places, and any other nonzero value keeps one place. Example: bytes
                            ' 0x04, 0xD2, 2 give 1234 / 100 = 12.34. A zero byte 4 shows the
                            ' integer unchanged.
                            If (iData3 <> 0) Then
                                ' Show a period !!!, because the default seperator can be a 
                                ' comma in some languages world ( as German)
                                Dim iExp As Integer = 1S
                                Select Case iData3
                                    Case 1S : iExp = 1S
                                    Case 2S : iExp = 2S
                                    Case 4S : iExp = 3S
                                    Case 8S : iExp = 4
                                    Case 3S ' this is an error
                                End Select
                                dNumber = dNumber / Math.Pow(10, iExp)
                                dNumber = Math.Round(dNumber, iExp)
                            End If
                            ' Double.ToString drops trailing zeros, so 300 with two decimal places
                            ' shows as 3, not 3.00.
                            sDisp = dNumber.ToString(System.Globalization.CultureInfo.InvariantCulture)

                            ' Is everything ok, write result to message in real DORTERIO
                            GoTo SetDisplayOk
                        End If
                    End If

                Case &H11
                    If Not (aCmd.Length = 8) Then
                        iRetVal = -5 ' Invalid input
                    Else
                        Dim iChecksum As Byte = aCmd(7)
                        Dim iCalcChecksum As Byte = 0
                        For i As Integer = 0 To aCmd.Length - 2
                            iCalcChecksum = CByte((CInt(iCalcChecksum) + aCmd(i)) And &HFF)
                        Next
                        If Not (iCalcChecksum = iChecksum) Then
                            iRetVal = -4 ' Checksum error
                        Else
                            ' Display characters
                            sDisp = DecodeDigit(aCmd(2)) & DecodeDigit(aCmd(3)) & DecodeDigit(aCmd(4)) & DecodeDigit(aCmd(5))
                            ' Is everything ok, write result to message in real DORTERIO1.*
                            GoTo SetDisplayOk
                        End If
                    End If

                Case Else
                    iRetVal = -10S ' Command not defined
            End Select
            GoTo SkipToDisplayCalculation

SetDisplayOk:
            ' An empty decoded string leaves the caller's sDisplay unchanged but still returns 0.
            If (sDisp.Length > 0) Then
                sDisplay = sDisp
            End If
            iRetVal = 0

SkipToDisplayCalculation:
            Return iRetVal
        End Function

        Private Function DecodeDigit(ByVal SegmentData As Byte) As String
            Dim sDigit As String = ""
            ' The low seven bits are matched as a segment pattern, and bit 7 adds a trailing
            ' decimal point, so 0x3F gives "0" and 0xBF gives "0.". Unlisted patterns show as "?".
            Select Case SegmentData And &H7FS
                Case &H0S : sDigit = " "
                Case &H40S : sDigit = "-"
                Case &H3FS : sDigit = "0"
                Case &H6S : sDigit = "1"
                Case &H5BS : sDigit = "2"
                Case &H4FS : sDigit = "3"
                Case &H66S : sDigit = "4"
                Case &H6DS : sDigit = "5"
                Case &H7DS : sDigit = "6"
                Case &H7S : sDigit = "7"
                Case &H7FS : sDigit = "8"
                Case &H6FS : sDigit = "9"

                Case &H7CS : sDigit = "b"
                Case &H74S : sDigit = "h"
                Case &H54S : sDigit = "n"
                Case &H5CS : sDigit = "o"
                Case &H50S : sDigit = "r"
                Case &H78S : sDigit = "t"

                Case &H77S : sDigit = "A"
                Case &H39S : sDigit = "C"
                Case &H79S : sDigit = "E"
                Case &H71S : sDigit = "F"
                Case &H76S : sDigit = "H"
                Case &H38S : sDigit = "L"

                Case Else : sDigit = "?"
            End Select
            If (SegmentData And &H80S) > 0 Then
                sDigit &= "."
            End If
            Return sDigit
        End Function


        Public Function SendForceDisplayUpdate() As Integer Implements IVirtualHandset.SendForceDisplayUpdate
            Return -1
        End Function

        ''' <summary>
        ''' The motor group argument is ignored, and the same fixed frame is sent for every group.
        ''' The two-byte array sets how many reply bytes are requested.
        ''' </summary>
        Public Function SendMoveUpCmd(Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveUpCmd
            Dim numBytesReceived(1) As Byte
            Return SendHandsetCommand(DORTERIOCmdMoveUp, numBytesReceived)
        End Function

        Public Function SendMoveDownCmd(Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveDownCmd
            Dim numBytesReceived(1) As Byte
            Return SendHandsetCommand(DORTERIOCmdMoveDown, numBytesReceived)
        End Function

        ''' <summary>
        ''' The motor group combination is ignored, and the plain move up frame is sent.
        ''' </summary>
        Public Function SendMoveMotGrpCombUpCmd(enMotorGroups As IVirtualHandset.enumMotorGroup) As Integer Implements IVirtualHandset.SendMoveMotGrpCombUpCmd
            Return SendMoveUpCmd()
        End Function

        ''' <summary>
        ''' The motor group combination is ignored, and the plain move down frame is sent.
        ''' </summary>
        Public Function SendMoveMotGrpCombDownCmd(enMotorGroups As IVirtualHandset.enumMotorGroup) As Integer Implements IVirtualHandset.SendMoveMotGrpCombDownCmd
            Return SendMoveDownCmd()
        End Function

        Public Function SendMoveToMemoPos(Optional iMemoPos As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToMemoPos
            Dim iReturnCode As Integer
            Dim numBytesReceived(1) As Byte
            ' Memo positions here are 1-based, from 1 to MAX_NUM_MEMO_POSITIONS. The default 0
            ' returns -3, and values above the maximum return -4. Position 1 sends the first table
            ' row.
            If iMemoPos > MAX_NUM_MEMO_POSITIONS Then
                Return -4
            ElseIf iMemoPos < 1 Then
                Return -3
            End If
            iReturnCode = SendHandsetCommand(DORTERIOCmdMoveMemoNum(iMemoPos - 1), numBytesReceived)
            Return iReturnCode
        End Function

        Public Function SendMoveToMemoPosAutomatic(Optional iMemoPos As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToMemoPosAutomatic
            Return -1
        End Function

        Public Function SendMoveToMemoPosDoubleClick(Optional iMemoPos As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToMemoPosDoubleClick
            Dim iReturnCode As Integer
            Dim numBytesReceived(1) As Byte
            ' Unlike SendMoveToMemoPos, this is 0-based, from 0 to MAX_NUM_MEMO_POSITIONS - 1, so
            ' 0 selects the first row. Values above the range return -4 and values below return
            ' -3.
            If iMemoPos > MAX_NUM_MEMO_POSITIONS - 1 Then
                Return -4
            ElseIf iMemoPos < 0 Then
                Return -3
            End If
            iReturnCode = SendHandsetCommand(DORTERIOCmdMoveMemoNumDoubleClick(iMemoPos), numBytesReceived)
            Return iReturnCode
        End Function

        Public Function SendMoveToPosition(iPositionInPulses As Short, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPosition
            Return -1
        End Function

        Public Function SendMoveToPositionAutomatic(oDirection As IVirtualHandset.enMoveDirection, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPositionAutomatic
            Return -1
        End Function

        Public Function SendMoveToPositionAutomatic(iPositionInPulses As Short, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPositionAutomatic
            Return -1
        End Function

        Public Function SendMoveToPositionDoubleClick(iPositionInPulses As Short, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPositionDoubleClick
            Return -1
        End Function

        Public Function SendMultiButtons(bSend() As Byte) As Integer Implements IVirtualHandset.SendMultiButtons
            Dim iChecksum As Byte = 0
            Dim iReturnCode As Integer
            Dim numBytesReceived(1) As Byte
            ' bSend needs at least two elements, and they are swapped: bSend(1) goes to byte 2 and
            ' bSend(0) to byte 3. The last byte is still 0 while summing, so the checksum is the
            ' 8-bit sum of the first six bytes. Example: bSend = {1, 0} reproduces DORTERIOCmdMoveUp
            ' with checksum 91.
            Dim bCmd() As Byte = {&HCFS, 9S, bSend(1), bSend(0), 0S, &H82S, 0S}
            For Each bVal As Byte In bCmd
                iChecksum = CByte((CInt(iChecksum) + bVal) And &HFF)
            Next
            bCmd(6) = iChecksum
            iReturnCode = SendHandsetCommand(bCmd, numBytesReceived)
            Return iReturnCode
        End Function

        Public Function SendSaveMemoCmd(Optional iMemoNumber As Integer = 0) As Integer Implements IVirtualHandset.SendSaveMemoCmd
            Return -1
        End Function


        Public Function SendSetContainerShelfStop(Optional bSetContainerShelfStop As Boolean = True, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendSetContainerShelfStop
            Return -1
        End Function

        Public Function SendSetContainerShelfStopToPosition(iPositionInPulses As Short, Optional bSetContainerShelfStop As Boolean = True, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendSetContainerShelfStopToPosition
            Return -1
        End Function

        Public Function SendSetMemoPosition(iPositionInPulses As Short, iMemoNumber As Integer, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendSetMemoPosition
            Return -1
        End Function

        Public Function SendSKey() As Integer Implements IVirtualHandset.SendSKey
            Dim numBytesReceived(1) As Byte
            Return SendHandsetCommand(DORTERIOCmdSKeySingle, numBytesReceived)
        End Function

        Public Function SendSKeyLong() As Integer Implements IVirtualHandset.SendSKeyLong
            Dim numBytesReceived(1) As Byte
            Return SendHandsetCommand(DORTERIOCmdSKeyLong, numBytesReceived)
        End Function

        Public Function StopMovement() As Integer Implements IVirtualHandset.StopMovement
            Dim numBytesReceived(1) As Byte
            ' Stopping sends the frame with no key bits set, as the handset does when no button is
            ' held.
            Return SendHandsetCommand(DORTERIOCmdEmptyKey, numBytesReceived)
        End Function

        Public Function GetDisplayUpdate() As String
            ' The request is four bytes, and the size of the reply buffer sets how many bytes are
            ' requested back.
            Dim DORTERIOCmdGetDigits() As Byte = {&HCFS, &H10S, 0S, &HDFS}
            Dim numBytesReceived(7) As Byte
            Dim sDisp As String = ""
            Dim iReturnCode As Integer = SendHandsetCommand(DORTERIOCmdGetDigits, numBytesReceived)
            ' Any transfer or decoding failure returns Nothing instead of the error code, so
            ' callers cannot tell the two apart.
            If iReturnCode < 0 Then
                Return Nothing
            End If
            iReturnCode = CalculateHandsetDisplay(numBytesReceived, sDisp)
            If iReturnCode < 0 Then
                Return Nothing
            End If
            Return sDisp
        End Function
#End Region

#Region "Internal low level functions"
        ' 
        '   LOGICdrive 1.* modellspezifische Funktionen
        ' ======================================================

        ''' --------------------------------------------------------
        '''<summary>
        ''' <c>Sends a certain LOGICDrive1.* 
        ''' (=DORTERIO) command via the current interface.</c>
        '''</summary>
        ''' --------------------------------------------------------
        Private Function SendHandsetCommand(ByVal aData() As Byte, ByRef aDataReceive() As Byte) As Integer
            Dim iResult As Integer
            Try
                ' The receive buffer length is passed as the expected reply size. Any exception
                ' from the transfer becomes -10, so callers only ever see return codes.
                iResult = oUsb2LDHandset.TransferData(aData, aData.Length, aDataReceive, aDataReceive.Length, oPacketInfo)
            Catch ex As Exception
                iResult = -10
            End Try
            Return iResult
        End Function

#End Region


        Public Function SwitchModeBackToLifeTest() As Integer
            Return oUsb2LDHandset.SetHandsetModeActive()
        End Function

#End Region 'Definition of Properties/Funktionen

    End Class

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This class contains the LOGICdrive2.0 specific commands. It inherits from the 
    ''' class <see cref="UnknownXCPOnLIN">UnknownXCPOnLIN</see>
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class LOGICDrive2_0
        Inherits UnknownXCPOnLIN

        ''' <summary>
        ''' This is Shared and not read-only, so reassigning it changes what every later constructor
        ''' of this class passes to the base class.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LOGICdrive2.0"
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "LogicDrive2.0"
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.LOGICdrive2_0

        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal aSlaveAdress As Byte())
            MyBase.New(oSerialInterfaceInstance, aSlaveAdress, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class

    ''' <summary>
    ''' Class implements the control of a single LOGICDrive bootloader via serial
    ''' communication for flashing an application.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class LDBootloader
        Inherits UnknownLDBootloader

        ''' <summary>
        ''' Use this class if only the bootloader version of a LDBootloader and minimal other functionality are needed. 
        ''' Use InfoUpdateDelegate to retrieve status updates while communicating with the LDBootloader. Set it
        ''' after constructing the objekt using LDBootloaderInstance.InfoUpdateDelegate = AddressOf DisplayInfoUpdate
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            oSerial = oSerialInterfaceInstance
        End Sub

        ''' <summary>
        ''' Directly set the delegate to retrieve status log info. Status updates are forwarded to the delegate function 
        ''' passed as parameter. If you use this constructor the class must not be instantiated up WithEvents
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, dInfoUpdate As IBootloader.delegateFlashToolInfoUpdate)
            oSerial = oSerialInterfaceInstance
            Me.InfoUpdateDelegate = dInfoUpdate
        End Sub

        Public Overrides Function GetDeviceType() As Communication.EnumBootloaderClass
            Return Communication.EnumBootloaderClass.LD__R8C_STM32_FM4_STM8
        End Function

        ''' <summary>
        ''' Method used to initialize the serial port. The port object must be provided by calling class.
        ''' Serial port wrapper class requires proper serial port initialization by calling class
        ''' </summary>
        ''' <returns>0 if successful or negative error code</returns>
        Protected Overrides Function InitSerialInterface() As Integer

            Try
                With oSerial
                    ' Both buffers are emptied before reconfiguring, so bytes left from earlier
                    ' traffic are not read as the answer to the next command.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    .DtrEnable = False ' reboot on serial opening working only if set to false here 
                    ' The line settings are fixed at 115200 baud, 8 data bits, no parity and one
                    ' stop bit. Only the timeouts come from fields.
                    .BaudRate = 115200I
                    .Parity = Garrovik.Communication.SerialPortWrapper.EParity.None
                    .DataBits = 8
                    .StopBits = Garrovik.Communication.SerialPortWrapper.EStopBits.One
                    .ReadTimeout = iTimeoutRead
                    .WriteTimeout = iTimeoutWrite
                End With

            Catch ex As Exception
                ' Any exception while configuring is reported as -10 instead of being thrown to
                ' the caller.
                Return -10 ' Not expected general error
            End Try
            Return 0 ' No error
        End Function

        ''' <summary>
        ''' LDBootloaderClass TransferData method performes the device specific command set as down in 
        ''' the device specific firmware files
        ''' The value iReceiveCount or iDataBytes = 0 can be used for commands for which no peripheral
        ''' answer is required and the communication will timeout if no data is send within this time,
        ''' the method will return 0 to the calling function without checking for the contents. This can
        ''' be used for data transfer and jump to reset vector and whenever no feedback is required.
        ''' </summary>
        ''' 
        ''' <param name="oBootloaderCommand">The commmand requested</param>
        ''' <param name="aDataToSend">Requred for commands that send data to the peripheral
        ''' to provide a reference to the array with the data that is to be send</param>
        ''' <param name="iDataOffsetToSend">Used together with iDataPageSizeOrDataBytesToSend to define
        ''' the range of data in aDataToSend to send, starting at iDataOffsetToSend, not including the
        ''' checksum, length and pagenumber</param> 
        ''' <param name="iDataPageSizeOrDataBytesToSend">The number of data bytes to send, not including
        ''' the checksum, length and pagenumber</param> 
        ''' <param name="aDataToReceive">Receives the bytes answered by the peripheral</param> 
        ''' <param name="iDataBytesToReceive">Request the number of data bytes that are to 
        ''' be peceived (as send by the peripheral only, not including the peripherals checksum)</param>
        ''' <returns>If no error occured the return value may be the number of written data bytes 
        ''' depending on the command or 0 if not applicable </returns>
        Friend Overrides Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                    ByRef aDataToSend() As Byte, _
                                    ByVal iDataOffsetToSend As Integer, _
                                    ByVal iDataPageSizeOrDataBytesToSend As Integer, _
                                    ByVal iDataPageNumToSend As Integer, _
                                    ByVal oEndian As IBootloader.enEndian, _
                                    ByRef aDataToReceive() As Byte, _
                                    ByVal iDataBytesToReceive As Integer) As Integer

            Dim iRetVal As Integer  ' Variable for error information
            Dim bCurrentCommand() As Byte  ' Current sent command to keep for error logging
            Dim bFailed As Boolean = False ' True if command failed because no, wrong or unreadable data received (go on with next retry)
            Dim bError As Boolean = False ' Is true if command failed because bootloader rejected data, so the error has to be read from answer
            Dim iAddrLen As Integer  ' Number of address bytes
            Dim iExpectedPayloadLen As Integer  ' Sum of the length of the data bytes, the page number bytes and the checksum bytes
            Dim iLenReceive As Integer  ' Number of data bytes expected to be received
            Dim aReceive() As Byte ' Byte array to store the received bytes
            Dim iDataBytesReceived As Integer ' Return value of TransferRawPacket Method giving the number of bytes received
            Dim iRetryCounter As Integer ' Counter to count up the retries
            Dim iFlashLen, iFlashStartIndex As Integer

            iFlashLen = iDataPageSizeOrDataBytesToSend
            ' Make sure the limits are met
            If iFlashLen < 0 Or iFlashLen > MaxDataSize Then
                Return -5  ' Invalid input
            End If
            If iDataBytesToReceive < 0 Or iDataBytesToReceive > MaxDataSize - 1S Then
                Return -6  ' Invalid input
            End If
            ' Initialize array for received bytes
            If iDataBytesToReceive <= 0S Then
                iLenReceive = 0  ' No bytes to be received (so abort after sending)
                aReceive = Nothing  ' Not to be used in case of error, but prevents compiler from notifying unused variable 
            Else
                iLenReceive = iDataBytesToReceive
                ReDim aReceive(iLenReceive - 1)
            End If

            ' Default values expected that are required for the data packages
            iAddrLen = 2S  ' Default value for the case no longer address is send in this call
            iExpectedPayloadLen = 2S

            ' Overwrite the length for the following commands
            Select Case oBootloaderCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_INFO
                    iFlashLen = CMD_BOOTLOADER_INFO.Length
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                    ' Frame length is the command prefix, plus 2 page number bytes, plus the data,
                    ' plus 2 CRC bytes. Example: 128 data bytes make the frame 132 bytes longer
                    ' than the command prefix.
                    iFlashLen = CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + iAddrLen + iFlashLen + iExpectedPayloadLen
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                    iFlashLen = CMD_BOOTLOADER_WRITE_PAGE.Length + iAddrLen + iFlashLen + iExpectedPayloadLen
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    iFlashLen = CMD_BOOTLOADER_WRITE_APP_HEADER.Length + iAddrLen + iFlashLen + iExpectedPayloadLen
                Case enBootloaderCommands.CMD_BOOTLOADER_READY
                    iFlashLen = CMD_BOOTLOADER_READY.Length
                Case Else
                    Return -25 ' Requested bootloader operation not known
            End Select

            ' Initialize the array for sending bytes
            Dim aSendBytes(iFlashLen - 1) As Byte

            ' Is the offset is multiple of the block len no overrun on blocks returned? Or if block len is 0 (no limit), 
            ' no overrun of block begin. Check only upper limit.
            If iDataPageSizeOrDataBytesToSend > 0 AndAlso iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSend <> 0 Then
                Return -26  ' Offset not allowed because overruns block at respective DeviceType 
            End If
            ' Copy destination address to send array
            ' Split the address into a byte array (in the correct order for transmission and calculate the checksum of the address.
            ' only one address may be calculated for iDataPageNumToSend
            Dim aDest() As Byte
            Dim aChecksumValue() As Byte

            ' For the info and ready commands these stay two zero bytes and are never copied into
            ' the frame.
            ReDim aDest(1)
            ReDim aChecksumValue(1)

            Select Case oBootloaderCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER, _
                        enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, _
                        enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR

                    ' CUShort throws OverflowException for page numbers outside 0 to 65535, and
                    ' nothing in this method catches it.
                    Dim aDestTemp() As Byte = BitConverter.GetBytes(CUShort(iDataPageNumToSend))
                    Dim aDestTempWordOrder(aDestTemp.Length - 1) As Byte
                    ReDim aDest(aDestTemp.Length - 1)
                    ' aDest holds the high byte first, aDestTempWordOrder the low byte first
                    For i As Integer = 0 To aDestTemp.Length - 1
                        If BitConverter.IsLittleEndian Then ' High byte first on LittleEndian
                            aDest(aDest.Length - 1 - i) = aDestTemp(i)
                            aDestTempWordOrder(i) = aDestTemp(i)
                        Else
                            aDestTempWordOrder(aDestTempWordOrder.Length - 1 - i) = aDestTemp(i)
                            aDest(i) = aDestTemp(i)
                        End If
                    Next
                    ' Determine a temporary array that holds all data to be send within the data command 
                    ' and can be used for the UpdateChecksum command which takes words, not bytes as args
                    Dim aTempSendBytes(aDestTempWordOrder.Length + iDataPageSizeOrDataBytesToSend - 1) As Byte
                    ' The CRC covers the page number in the order chosen by oEndian, followed by
                    ' the data. BigEndian puts the high byte first; UNKNOWN and LittleEndian put
                    ' the low byte first. The frame itself always carries the page number high
                    ' byte first, from aDest.
                    Select Case oEndian
                        Case IBootloader.enEndian.BigEndian
                            Array.Copy(aDest, 0, aTempSendBytes, 0, aDest.Length)
                        Case IBootloader.enEndian.UNKNOWN, IBootloader.enEndian.LittleEndian
                            Array.Copy(aDestTempWordOrder, 0, aTempSendBytes, 0, aDestTempWordOrder.Length)
                    End Select
                    Array.Copy(aDataToSend, iDataOffsetToSend, aTempSendBytes, aDestTempWordOrder.Length, iDataPageSizeOrDataBytesToSend)
                    ' Calculate the destination address checksum
                    Dim aChecksumValueTmp() As Byte = BitConverter.GetBytes(CUShort(UnknownBootloader.CalculateChecksumCRC16CCITT(aTempSendBytes, 0, aTempSendBytes.Length, &HFFFF)))
                    ReDim aChecksumValue(aChecksumValueTmp.Length - 1)
                    ' CRC16 only needs to be reordered on little endian systems
                    If BitConverter.IsLittleEndian Then
                        For i As Integer = 0 To aChecksumValueTmp.Length - 1
                            aChecksumValue(aChecksumValue.Length - 1 - i) = aChecksumValueTmp(i)
                        Next
                    End If
            End Select

            Select Case oBootloaderCommand

                Case enBootloaderCommands.CMD_BOOTLOADER_INFO  ' Not address and checksum required
                    Array.Copy(CMD_BOOTLOADER_INFO, 0, aSendBytes, 0, iFlashLen)
                    ' Each command sets its own timeout before sending. RestoreTimeout puts the
                    ' previous one back on the return paths after sending.
                    SetTimeout(CMDBL_BLINF_Timeout)

                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR  ' Address, data and checksum required
                    Array.Copy(CMD_BOOTLOADER_WRITE_RESET_VECTOR, 0, aSendBytes, 0, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length)
                    Array.Copy(aDest, 0, aSendBytes, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length, aDest.Length)
                    Array.Copy(aDataToSend, iDataOffsetToSend, aSendBytes, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + aDest.Length, iDataPageSizeOrDataBytesToSend)
                    Array.Copy(aChecksumValue, 0, aSendBytes, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + aDest.Length + iDataPageSizeOrDataBytesToSend, aChecksumValue.Length)
                    SetTimeout(CMDBL_WRITE_RESETV_Timeout)

                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE  ' Address, data and checksum required
                    Array.Copy(CMD_BOOTLOADER_WRITE_PAGE, 0, aSendBytes, 0, CMD_BOOTLOADER_WRITE_PAGE.Length)
                    Array.Copy(aDest, 0, aSendBytes, CMD_BOOTLOADER_WRITE_PAGE.Length, aDest.Length)
                    Array.Copy(aDataToSend, iDataOffsetToSend, aSendBytes, CMD_BOOTLOADER_WRITE_PAGE.Length + aDest.Length, iDataPageSizeOrDataBytesToSend)
                    Array.Copy(aChecksumValue, 0, aSendBytes, CMD_BOOTLOADER_WRITE_PAGE.Length + aDest.Length + iDataPageSizeOrDataBytesToSend, aChecksumValue.Length)
                    SetTimeout(CMDBL_WRITEFLASHPAGE_Timeout)

                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER  ' Address, data and checksum required
                    Array.Copy(CMD_BOOTLOADER_WRITE_APP_HEADER, 0, aSendBytes, 0, CMD_BOOTLOADER_WRITE_APP_HEADER.Length)
                    Array.Copy(aDest, 0, aSendBytes, CMD_BOOTLOADER_WRITE_APP_HEADER.Length, aDest.Length)
                    Array.Copy(aDataToSend, iDataOffsetToSend, aSendBytes, CMD_BOOTLOADER_WRITE_APP_HEADER.Length + aDest.Length, iDataPageSizeOrDataBytesToSend)
                    Array.Copy(aChecksumValue, 0, aSendBytes, CMD_BOOTLOADER_WRITE_APP_HEADER.Length + aDest.Length + iDataPageSizeOrDataBytesToSend, aChecksumValue.Length)
                    SetTimeout(CMDBL_WRITEFLASHPAGE_Timeout)

                Case enBootloaderCommands.CMD_BOOTLOADER_READY
                    Array.Copy(CMD_BOOTLOADER_READY, 0, aSendBytes, 0, iFlashLen)
                    SetTimeout(CMDBL_COMMAND_READY_Timeout)

                Case Else
                    Return -25 ' Requested bootloader operation not known
            End Select
            ' Lets the Windows Forms message loop process pending messages before the blocking
            ' transfer starts.
            Application.DoEvents()

            ' Due to hardware problem with two wires beeing smaller than normal, communication may fail. Repeat as required.
            For iRetryCounter = 0 To Me.iTransferRetriesData
                If iRetryCounter > 0 Then
                    Thread.Sleep(50)
                End If
                iDataBytesReceived = TransferRawPacket(aSendBytes, aSendBytes.Length, aReceive, iLenReceive)
                Application.DoEvents()
                ' if communication failed just print error message and the send command as debugging information
                If Me.InfoUpdateDelegate IsNot Nothing And iRetryCounter > 0 Then
                    DoInvokeInfoUpdate("  Attempt: " & CStr(iRetryCounter + 1S))
                End If
                ' if normal completion/fire and forget no response/time out expected no response expected and no exception thrown -> Success, stop sending
                If iLenReceive = 0 Then
                    RestoreTimeout()
                    Return 0S
                End If
                ' Response ok, no interference, communication success and expected data number received
                If iDataBytesReceived = iLenReceive Then
                    bFailed = False
                    ' Check the answer for an error reported by the bootloader
                    bError = CheckBootloaderCommandResultForErrorMessage(aReceive)
                    ' Transfer the received bytes into the array of the caller
                    Array.Copy(aReceive, 0, aDataToReceive, 0S, iDataBytesReceived)
                    Exit For
                Else
                    bFailed = True
                    ' Array of Bytes to array of hexadecimal values in a string to be displayed
                    Dim sTmp As String = ""
                    For i As Integer = 0S To aReceive.Length - 1
                        sTmp &= Format$(aReceive(i), "X2") & " "
                    Next
                End If
            Next
            RestoreTimeout()

            ' A reported bootloader error takes precedence. -2 means the last attempt still got a
            ' wrong byte count. Otherwise the number of bytes received is returned.
            If bError Then
                Return -1S ' Error reported by bootloader in the answer to the command
            End If
            If bFailed Then
                Return -2S ' Number of databytes read or communication failure regardless of any reported bootloader errors; Retry
            End If
            Return iDataBytesReceived ' All ok
        End Function  ' TransferData

    End Class

End Namespace
