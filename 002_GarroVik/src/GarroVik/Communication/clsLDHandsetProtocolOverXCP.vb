' Emulates a handset by building short byte commands and sending them through an
' UnknownXCPControlbox, as the IVirtualHandset implementation. Fixed commands are rows of byte
' tables, chosen by motor group or memo index. Parameterised commands are assembled at call time,
' with multi-byte values placed high byte first and a trailing XOR checksum over every byte except
' the first. Every command method ends in SendHandsetCommand, which picks one of three transfer
' paths on the shared device and returns -1 when no device is set. The device comes from the
' constructor or the XCPDAQDevice property. Connect retries the device's own connect and then
' leaves it in user-defined connect mode.
Imports System.ComponentModel

Imports Garrovik.Communication

Namespace Garrovik.Communication
''' <summary>Kommunikation mit LIBERTY-Steuergerät via XCP/DAQ (inkl. Tasterimulation) </summary>
<EditorBrowsable(EditorBrowsableState.Always)>
Public Class clsLDHandsetProtocolOverXCP
    Implements IVirtualHandset

    ''' <summary>
    ''' Shared by all send, connect and disconnect calls. It stays Nothing after the parameterless
    ''' constructor, and then SendHandsetCommand returns -1 and IsAlive returns False.
    ''' </summary>
    Private oXCPDAQDevice As UnknownXCPControlbox
    ''' <summary>
    ''' Selects the transfer path in SendHandsetCommand. It is False after the parameterless
    ''' constructor and True by default with the other constructor.
    ''' </summary>
    Private UseXcpDaqWhileDriving As Boolean

    ''' <summary>
    ''' These are upper bounds for the index checks, so motor groups 0..9 and memo positions 0..5
    ''' are accepted.
    ''' </summary>
    Private MAX_NUM_MOTOR_GROUPS As Integer = 10
    Private MAX_NUM_MEMO_POSITIONS As Integer = 6

    'cmds gen by DIPS
    Private DORTERIOCmdMoveUpMG()() As Byte = New Byte()() {
        New Byte() {&HC7, &H94, &H51, &H0, &H0, &HC5},
        New Byte() {&HC7, &H94, &H51, &H1, &H0, &HC4},
        New Byte() {&HC7, &H94, &H51, &H2, &H0, &HC7},
        New Byte() {&HC7, &H94, &H51, &H3, &H0, &HC6},
        New Byte() {&HC7, &H94, &H51, &H4, &H0, &HC1},
        New Byte() {&HC7, &H94, &H51, &H5, &H0, &HC0},
        New Byte() {&HC7, &H94, &H51, &H6, &H0, &HC3},
        New Byte() {&HC7, &H94, &H51, &H7, &H0, &HC2},
        New Byte() {&HC7, &H94, &H51, &H8, &H0, &HCD},
        New Byte() {&HC7, &H94, &H51, &H9, &H0, &HCC}}
    ''' <summary>
    ''' Row i is sent for motor group i, so this table and the up table above each need
    ''' MAX_NUM_MOTOR_GROUPS rows to match the range checks.
    ''' </summary>
    Private DORTERIOCmdMoveDownMG()() As Byte = New Byte()() {
        New Byte() {&HC7, &H94, &H52, &H0, &H0, &HC6},
        New Byte() {&HC7, &H94, &H52, &H1, &H0, &HC7},
        New Byte() {&HC7, &H94, &H52, &H2, &H0, &HC4},
        New Byte() {&HC7, &H94, &H52, &H3, &H0, &HC5},
        New Byte() {&HC7, &H94, &H52, &H4, &H0, &HC2},
        New Byte() {&HC7, &H94, &H52, &H5, &H0, &HC3},
        New Byte() {&HC7, &H94, &H52, &H6, &H0, &HC0},
        New Byte() {&HC7, &H94, &H52, &H7, &H0, &HC1},
        New Byte() {&HC7, &H94, &H52, &H8, &H0, &HCE},
        New Byte() {&HC7, &H94, &H52, &H9, &H0, &HCF}}
    ''' <summary>
    ''' Indexed by memo position. The callers' checks only admit indexes 0 to MAX_NUM_MEMO_POSITIONS
    ''' - 1.
    ''' </summary>
    Private DORTERIOCmdMoveMemoNum()() As Byte = New Byte()() {
        New Byte() {&HC7, &H94, &H55, &H0, &H0, &HC1},
        New Byte() {&HC7, &H94, &H55, &H1, &H0, &HC0},
        New Byte() {&HC7, &H94, &H55, &H2, &H0, &HC3},
        New Byte() {&HC7, &H94, &H55, &H3, &H0, &HC2},
        New Byte() {&HC7, &H94, &H55, &H4, &H0, &HC5},
        New Byte() {&HC7, &H94, &H55, &H5, &H0, &HC4},
        New Byte() {&HC7, &H94, &H55, &H6, &H0, &HC7}}
    Private DORTERIOCmdMoveMemoNumDoubleClick()() As Byte = New Byte()() {
        New Byte() {&HC7, &H94, &H5C, &H0, &H0, &HC8},
        New Byte() {&HC7, &H94, &H5C, &H1, &H0, &HC9},
        New Byte() {&HC7, &H94, &H5C, &H2, &H0, &HCA},
        New Byte() {&HC7, &H94, &H5C, &H3, &H0, &HCB},
        New Byte() {&HC7, &H94, &H5C, &H4, &H0, &HCC},
        New Byte() {&HC7, &H94, &H5C, &H5, &H0, &HCD},
        New Byte() {&HC7, &H94, &H5C, &H6, &H0, &HCE}}
    ''' <summary>
    ''' Used by SendMoveToMemoPosAutomatic, with the same indexing as the two memo tables above.
    ''' </summary>
    Private DORTERIOCmdMoveMemoNumAutomatic()() As Byte = New Byte()() {
        New Byte() {&HC7, &H94, &H5C, &H0, &H1, &HC9},
        New Byte() {&HC7, &H94, &H5C, &H1, &H1, &HC8},
        New Byte() {&HC7, &H94, &H5C, &H2, &H1, &HCB},
        New Byte() {&HC7, &H94, &H5C, &H3, &H1, &HCA},
        New Byte() {&HC7, &H94, &H5C, &H4, &H1, &HCD},
        New Byte() {&HC7, &H94, &H5C, &H5, &H1, &HCC},
        New Byte() {&HC7, &H94, &H5C, &H6, &H1, &HCF}}
    ''' <summary>
    ''' Used by SendSaveMemoCmd, with one row for each memo number that passes its checks.
    ''' </summary>
    Private DORTERIOCmdSaveMemoNum()() As Byte = New Byte()() {
        New Byte() {&HC7, &H94, &H5B, &H0, &H0, &HCF},
        New Byte() {&HC7, &H94, &H5B, &H1, &H0, &HCE},
        New Byte() {&HC7, &H94, &H5B, &H2, &H0, &HCD},
        New Byte() {&HC7, &H94, &H5B, &H3, &H0, &HCC},
        New Byte() {&HC7, &H94, &H5B, &H4, &H0, &HCB},
        New Byte() {&HC7, &H94, &H5B, &H5, &H0, &HCA}}
    Private LDPCMDMoveToHeightAutomaticMax()() As Byte = New Byte()() {
        New Byte() {&HC7, &H96, &H5F, &H0, &H1, &H7F, &HFF, &H48},
        New Byte() {&HC7, &H96, &H5F, &H1, &H1, &H7F, &HFF, &H49},
        New Byte() {&HC7, &H96, &H5F, &H2, &H1, &H7F, &HFF, &H4A},
        New Byte() {&HC7, &H96, &H5F, &H3, &H1, &H7F, &HFF, &H4B},
        New Byte() {&HC7, &H96, &H5F, &H4, &H1, &H7F, &HFF, &H4C},
        New Byte() {&HC7, &H96, &H5F, &H5, &H1, &H7F, &HFF, &H4D},
        New Byte() {&HC7, &H96, &H5F, &H6, &H1, &H7F, &HFF, &H4E},
        New Byte() {&HC7, &H96, &H5F, &H7, &H1, &H7F, &HFF, &H4F},
        New Byte() {&HC7, &H96, &H5F, &H8, &H1, &H7F, &HFF, &H40},
        New Byte() {&HC7, &H96, &H5F, &H9, &H1, &H7F, &HFF, &H41}}
    Private LDPCMDMoveToHeightAutomaticMin()() As Byte = New Byte()() {
        New Byte() {&HC7, &H96, &H5F, &H0, &H1, &H80, &H0, &H48},
        New Byte() {&HC7, &H96, &H5F, &H1, &H1, &H80, &H0, &H49},
        New Byte() {&HC7, &H96, &H5F, &H2, &H1, &H80, &H0, &H4A},
        New Byte() {&HC7, &H96, &H5F, &H3, &H1, &H80, &H0, &H4B},
        New Byte() {&HC7, &H96, &H5F, &H4, &H1, &H80, &H0, &H4C},
        New Byte() {&HC7, &H96, &H5F, &H5, &H1, &H80, &H0, &H4D},
        New Byte() {&HC7, &H96, &H5F, &H6, &H1, &H80, &H0, &H4E},
        New Byte() {&HC7, &H96, &H5F, &H7, &H1, &H80, &H0, &H4F},
        New Byte() {&HC7, &H96, &H5F, &H8, &H1, &H80, &H0, &H40},
        New Byte() {&HC7, &H96, &H5F, &H9, &H1, &H80, &H0, &H41}}

    ''' <summary>
    ''' Leaves the device Nothing and UseXcpDaqWhileDriving False, so XCPDAQDevice must be assigned
    ''' before any command can reach a control box.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' With the default UseXcpDaqWhileDriving = True, ordinary commands go through
    ''' TransferDataTransferDataTimeoutWait with buffer clearing suppressed.
    ''' </summary>
    Public Sub New(ByVal oXCPDevice As UnknownXCPControlbox, Optional ByVal UseXcpDaqWhileDriving As Boolean = True)
        Me.oXCPDAQDevice = oXCPDevice
        Me.UseXcpDaqWhileDriving = UseXcpDaqWhileDriving
    End Sub

    ''' <summary>
    ''' No other reference to the device is kept, so assigning it here redirects every later send,
    ''' connect, disconnect and IsAlive call.
    ''' </summary>
    Public Property XCPDAQDevice() As UnknownXCPControlbox
        Get
            Return oXCPDAQDevice
        End Get
        Set(ByVal value As UnknownXCPControlbox)
            oXCPDAQDevice = value
        End Set
    End Property

    Public Property DisplayDigits As Integer Implements IVirtualHandset.DisplayDigits

    ''' <summary>
    ''' Always False for this XCP-based handset.
    ''' </summary>
    Public ReadOnly Property ProtocolSerial As Boolean Implements IVirtualHandset.ProtocolSerial
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Tries XCPDAQDevice.Connect up to four times (i = 0..3) and stops at the first 0. It sleeps
    ''' 100 ms after each non-zero result, so four failures cost about 400 ms of sleep plus the four
    ''' connect calls. The mode is Normal during the attempts and UserDefined afterwards, whatever
    ''' the outcome, and the last Connect result is returned. A Nothing device throws here, because
    ''' nothing is caught.
    ''' </summary>
    Friend Function ConnectXCPDAQDevice() As Integer
        XCPDAQDevice.ConnectMode = ControlBoxXCP.EnumConnectMode.Normal
        Dim iRetVal As Integer

        For i = 0 To 3
            iRetVal = XCPDAQDevice.Connect
            If iRetVal = 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next

        XCPDAQDevice.ConnectMode = ControlBoxXCP.EnumConnectMode.UserDefined
        Return iRetVal
    End Function

    ''' <summary>
    ''' ComPort is not used; the connection goes through the already assigned device.
    ''' </summary>
    Friend Function Connect(ComPort As String) As Integer Implements IVirtualHandset.Connect
        Return ConnectXCPDAQDevice()
    End Function

    ''' <summary>
    ''' Any exception, including the one raised when the device is Nothing, is turned into -1.
    ''' </summary>
    Public Function Disconnect() As Integer Implements IVirtualHandset.Disconnect
        Try
            Return XCPDAQDevice.Disconnect
        Catch exc As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Unlike Disconnect, this checks for a missing device explicitly and reports it as not alive.
    ''' </summary>
    Public Function IsAlive(ByVal SendWakeUpBurst As Boolean) As Boolean
        Dim bRet As Boolean = False
        If Not XCPDAQDevice Is Nothing Then bRet = XCPDAQDevice.IsAlive(SendWakeUpBurst)
        Return bRet
    End Function

    ''' <summary>
    ''' Returns -1 for a negative group and -2 for one at or above MAX_NUM_MOTOR_GROUPS. Both checks
    ''' happen before the table is indexed, so the lookup stays within range.
    ''' </summary>
    Public Function SendMoveUpCmd(Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveUpCmd
        If iMotorGroup < 0 Then Return -1
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -2

        Return SendHandsetCommand(DORTERIOCmdMoveUpMG(iMotorGroup))
    End Function

    Public Function SendMoveDownCmd(Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveDownCmd
        If iMotorGroup < 0 Then Return -1
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -2

        Return SendHandsetCommand(DORTERIOCmdMoveDownMG(iMotorGroup))
    End Function

    ''' <summary>
    ''' Only negative enum values are rejected, and only the two lowest bytes of the value are sent.
    ''' </summary>
    Public Function SendMoveMotGrpCombUpCmd(ByVal enMotorGroups As IVirtualHandset.enumMotorGroup) As Integer Implements IVirtualHandset.SendMoveMotGrpCombUpCmd
        If enMotorGroups < 0 Then Return -1

        ' BitConverter.GetBytes returns host byte order, so on a little-endian host index 0 is the
        ' low byte. The command therefore carries bMGs(1) then bMGs(0), high byte first: a value
        ' of &H0105 is sent as &H01, &H05.
        Dim bMGs() As Byte = BitConverter.GetBytes(enMotorGroups)
        Dim aCmd() As Byte = New Byte() {&HC7, &H94, &H53, bMGs(1), bMGs(0), &H0}

        ' set checksum
        For ii = 1 To aCmd.Length - 2
            ' The last byte starts at 0 and is XORed with bytes 1 to Length-2, so it ends up
            ' holding the XOR of everything between byte 0 and itself. For this 6-byte command
            ' that is a(1) Xor a(2) Xor a(3) Xor a(4). Byte 0 never enters the sum.
            aCmd(aCmd.Length - 1) = aCmd(aCmd.Length - 1) Xor aCmd(ii)
        Next

        Return SendHandsetCommand(aCmd)
    End Function

    Public Function SendMoveMotGrpCombDownCmd(ByVal enMotorGroups As IVirtualHandset.enumMotorGroup) As Integer Implements IVirtualHandset.SendMoveMotGrpCombDownCmd
        If enMotorGroups < 0 Then Return -1

        Dim bMGs() As Byte = BitConverter.GetBytes(enMotorGroups)
        ' Same layout as the up variant with a different command byte. The checksum below is
        ' recomputed, so it covers the changed byte.
        Dim aCmd() As Byte = New Byte() {&HC7, &H94, &H54, bMGs(1), bMGs(0), &H0}

        ' set checksum
        For ii = 1 To aCmd.Length - 2
            aCmd(aCmd.Length - 1) = aCmd(aCmd.Length - 1) Xor aCmd(ii)
        Next

        Return SendHandsetCommand(aCmd)
    End Function

    ''' <summary>
    ''' Memo indexes 0..5 map directly to table rows, with -1 and -2 meaning the same as in the
    ''' motor-group senders.
    ''' </summary>
    Public Function SendMoveToMemoPos(Optional ByVal iMemoPos As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToMemoPos
        If iMemoPos < 0 Then Return -1
        If iMemoPos >= MAX_NUM_MEMO_POSITIONS Then Return -2

        Return SendHandsetCommand(DORTERIOCmdMoveMemoNum(iMemoPos))
    End Function

    Public Function SendMoveToMemoPosDoubleClick(Optional ByVal iMemoPos As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToMemoPosDoubleClick
        If iMemoPos < 0 Then Return -1
        If iMemoPos >= MAX_NUM_MEMO_POSITIONS Then Return -2

        Return SendHandsetCommand(DORTERIOCmdMoveMemoNumDoubleClick(iMemoPos))
    End Function

    ''' <summary>
    ''' Same range checks as the plain memo move, but reads the automatic table.
    ''' </summary>
    Public Function SendMoveToMemoPosAutomatic(Optional ByVal iMemoPos As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToMemoPosAutomatic
        If iMemoPos < 0 Then Return -1
        If iMemoPos >= MAX_NUM_MEMO_POSITIONS Then Return -2

        Return SendHandsetCommand(DORTERIOCmdMoveMemoNumAutomatic(iMemoPos))
    End Function

    ''' <summary>
    ''' The position senders report motor-group errors as -3 and -4, the codes SendSetMemoPosition
    ''' also uses for this check, where -1 and -2 belong to its memo checks.
    ''' </summary>
    Public Function SendMoveToPosition(ByVal iPositionInPulses As Int16, Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPosition
        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        ' An Int16 goes out high byte first on a little-endian host. For example, 300 = &H012C:
        ' GetBytes gives {&H2C, &H01}, which is sent as &H01, &H2C. Negative values are sent in
        ' two's complement, so -1 becomes &HFF, &HFF.
        Dim BytesPositionInPulses() As Byte = BitConverter.GetBytes(iPositionInPulses)
        ' CByte cannot overflow here, because the group was already limited to 0..9.
        Dim aCmd() As Byte = New Byte() {&HC7, &H95, &H5E, CByte(iMotorGroup), BytesPositionInPulses(1), BytesPositionInPulses(0), 0}

        ' set checksum
        For ii = 1 To aCmd.Length - 2
            aCmd(aCmd.Length - 1) = aCmd(aCmd.Length - 1) Xor aCmd(ii)
        Next

        Return SendHandsetCommand(aCmd)
    End Function

    Public Function SendMoveToPositionDoubleClick(ByVal iPositionInPulses As Int16, Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPositionDoubleClick
        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        Dim BytesPositionInPulses() As Byte = BitConverter.GetBytes(iPositionInPulses)
        ' An eight-byte form with a 0 byte between the group and the position. The automatic
        ' overload below differs only in that byte being 1.
        Dim aCmd() As Byte = New Byte() {&HC7, &H96, &H5F, CByte(iMotorGroup), &H0, BytesPositionInPulses(1), BytesPositionInPulses(0), 0}

        ' set checksum
        For ii = 1 To aCmd.Length - 2
            aCmd(aCmd.Length - 1) = aCmd(aCmd.Length - 1) Xor aCmd(ii)
        Next

        Return SendHandsetCommand(aCmd)
    End Function

    Public Function SendMoveToPositionAutomatic(ByVal iPositionInPulses As Int16, Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPositionAutomatic
        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        Dim BytesPositionInPulses() As Byte = BitConverter.GetBytes(iPositionInPulses)
        Dim aCmd() As Byte = New Byte() {&HC7, &H96, &H5F, CByte(iMotorGroup), &H1, BytesPositionInPulses(1), BytesPositionInPulses(0), 0}

        ' set checksum
        For ii = 1 To aCmd.Length - 2
            aCmd(aCmd.Length - 1) = aCmd(aCmd.Length - 1) Xor aCmd(ii)
        Next

        Return SendHandsetCommand(aCmd)
    End Function

    ''' <summary>
    ''' Maps a direction onto the Int16 extremes. UPWARDS sends 32767 (&amp;H7FFF, bytes &amp;H7F,
    ''' &amp;HFF), and DOWNWARDS sends -32768 (&amp;H8000, bytes &amp;H80, &amp;H00), both through
    ''' the position overload above. Any other direction reaches no Return, so nothing is sent and
    ''' the function yields 0, the Integer default.
    ''' </summary>
    Public Function SendMoveToPositionAutomatic(ByVal oDirection As IVirtualHandset.enMoveDirection, Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPositionAutomatic
        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        Select Case oDirection

            Case IVirtualHandset.enMoveDirection.UPWARDS
                Return SendMoveToPositionAutomatic(CType(32767, Int16), iMotorGroup)

            Case IVirtualHandset.enMoveDirection.DOWNWARDS
                Return SendMoveToPositionAutomatic(CType(-32768, Int16), iMotorGroup)

        End Select

    End Function

    Public Function SendSaveMemoCmd(Optional ByVal iMemoNumber As Integer = 0) As Integer Implements IVirtualHandset.SendSaveMemoCmd
        If iMemoNumber < 0 Then Return -1
        If iMemoNumber >= MAX_NUM_MEMO_POSITIONS Then Return -2

        Return SendHandsetCommand(DORTERIOCmdSaveMemoNum(iMemoNumber))
    End Function

    ''' <summary>
    ''' iMemoNumber &gt; 5 is the same bound as MAX_NUM_MEMO_POSITIONS (6) used elsewhere. Memo
    ''' errors return -1 or -2, and motor-group errors return -3 or -4.
    ''' </summary>
    Public Function SendSetMemoPosition(ByVal iPositionInPulses As Int16, ByVal iMemoNumber As Integer, Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendSetMemoPosition
        If iMemoNumber < 0 Then Return -1
        If iMemoNumber > 5 Then Return -2

        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        Dim BytesPositionInPulses() As Byte = BitConverter.GetBytes(iPositionInPulses)
        ' After the checks, the group and the memo number each fit in one byte, and the position
        ' follows high byte first.
        Dim aCmd() As Byte = New Byte() {&HC7, &H96, &H5D, CByte(iMotorGroup), CByte(iMemoNumber), BytesPositionInPulses(1), BytesPositionInPulses(0), 0}

        ' set checksum
        For ii = 1 To aCmd.Length - 2
            aCmd(aCmd.Length - 1) = aCmd(aCmd.Length - 1) Xor aCmd(ii)
        Next

        Return SendHandsetCommand(aCmd)
    End Function

    Public Function SendSetContainerShelfStop(Optional bSetContainerShelfStop As Boolean = True, Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendSetContainerShelfStop
        If iMotorGroup < 0 Then Return -1
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -2

        ' The flag becomes one byte, 1 for set and 0 for clear. IIf returns Object, which CByte
        ' converts.
        Dim aCmd() As Byte = New Byte() {&HC7, &H94, &H41, CByte(iMotorGroup), CByte(IIf(bSetContainerShelfStop, 1, 0)), 0}

        ' set checksum
        For ii = 1 To aCmd.Length - 2
            aCmd(aCmd.Length - 1) = aCmd(aCmd.Length - 1) Xor aCmd(ii)
        Next

        Return SendHandsetCommand(aCmd)
    End Function

    Public Function SendSetContainerShelfStopToPosition(ByVal iPositionInPulses As Int16, Optional bSetContainerShelfStop As Boolean = True, Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendSetContainerShelfStopToPosition
        If iMotorGroup < 0 Then Return -1
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -2

        Dim BytesPositionInPulses() As Byte = BitConverter.GetBytes(iPositionInPulses)
        ' Uses the same group and flag bytes as SendSetContainerShelfStop, followed by the
        ' position high byte first.
        Dim aCmd() As Byte = New Byte() {&HC7, &H96, &H42, CByte(iMotorGroup), CByte(IIf(bSetContainerShelfStop, 1, 0)), BytesPositionInPulses(1), BytesPositionInPulses(0), 0}
        ' set checksum
        For ii = 1 To aCmd.Length - 2
            aCmd(aCmd.Length - 1) = aCmd(aCmd.Length - 1) Xor aCmd(ii)
        Next

        Return SendHandsetCommand(aCmd)
    End Function

    Public Function SendForceDisplayUpdate() As Integer Implements IVirtualHandset.SendForceDisplayUpdate
        ' A fixed four-byte command that goes through the normal receive path.
        Return SendHandsetCommand(New Byte() {&HC7, &H92, &H3, &H91})
    End Function

    Public Function SendMultiButtons(ByVal bSend() As Byte) As Integer Implements IVirtualHandset.SendMultiButtons
        ' bSend needs at least two elements, otherwise indexing throws. bSend(1) comes before
        ' bSend(0), as with the other two-byte values in this class.
        Dim aCmd() As Byte = {0, &H94, &H43, bSend(1), bSend(0), &H0}
        Dim v As Byte = 0

        ' All six bytes are XORed while bytes 0 and 5 are still 0, which gives the same XOR of
        ' bytes 1..4 as the checksum loops elsewhere. The header byte is written only afterwards,
        ' so it stays out of the sum.
        For Each B As Byte In aCmd
            v = v Xor B
        Next

        aCmd(0) = &HC7
        aCmd(5) = v

        ' This is the only command sent without waiting for a reply.
        Return SendHandsetCommand(aCmd, True)
    End Function

    Public Function SendSKey() As Integer Implements IVirtualHandset.SendSKey
        ' Uses the same command bytes &H94, &H43 as SendMultiButtons, with a fixed button value;
        ' SendSKeyLong and StopMovement below do the same.
        Return SendHandsetCommand(New Byte() {&HC7, &H94, &H43, &H4, &H0, &HD3})
    End Function

    Public Function SendSKeyLong() As Integer Implements IVirtualHandset.SendSKeyLong
        Return SendHandsetCommand(New Byte() {&HC7, &H94, &H43, &H1C, &H0, &HCB})
    End Function

    Public Function StopMovement() As Integer Implements IVirtualHandset.StopMovement
        Return SendHandsetCommand(New Byte() {&HC7, &H94, &H43, &H0, &H0, &HD7})
    End Function

    ''' <summary>
    ''' Returns -1 when no device is set, and otherwise the device's transfer result. If
    ''' bSendWithoutReceive is set, it calls TransferData with 0. Otherwise, with
    ''' UseXcpDaqWhileDriving it calls TransferDataTransferDataTimeoutWait bracketed by
    ''' DontClearBuffer, and without it calls TransferData with 1. Any reply goes into a local
    ''' one-element buffer that callers never see.
    ''' </summary>
    Private Function SendHandsetCommand(ByRef aDataToSend() As Byte, Optional bSendWithoutReceive As Boolean = False) As Integer

        Dim aResponseReceived() As Byte = New Byte(0) {}
        If Not XCPDAQDevice Is Nothing Then

            If bSendWithoutReceive Then
                Return XCPDAQDevice.TransferData(aDataToSend, aResponseReceived, 0)
            Else
                If UseXcpDaqWhileDriving Then
                    XCPDAQDevice.DontClearBuffer = True ' just do some DAQ dummy transfer to keep FRAMEcontrol-SFS up to date with XCPDAQ
                    Dim iRetVal As Integer = XCPDAQDevice.TransferDataTransferDataTimeoutWait(aDataToSend, aResponseReceived, 0)
                    ' The flag lives on the shared device, so it is reset right after the call;
                    ' later transfers on other paths then see it False.
                    XCPDAQDevice.DontClearBuffer = False
                    Return iRetVal
                Else
                    Return XCPDAQDevice.TransferData(aDataToSend, aResponseReceived, 1)
                End If
            End If
        Else
            Return -1
        End If

    End Function

End Class
End Namespace
