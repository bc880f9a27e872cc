Namespace Garrovik.Communication

    <System.ComponentModel.EditorBrowsableAttribute>
    Public Interface IVirtualHandset

#Region "Enumerations"

        ''' <summary>
        ''' Each group is one bit, so several groups can be sent in one value: MotorGroup1 Or
        ''' MotorGroup3 = &amp;H5. Ten groups use bits up to &amp;H200.
        ''' </summary>
        <Flags>
        Enum enumMotorGroup
            MotorGroup1 = &H1
            MotorGroup2 = &H2
            MotorGroup3 = &H4
            MotorGroup4 = &H8
            MotorGroup5 = &H10
            MotorGroup6 = &H20
            MotorGroup7 = &H40
            MotorGroup8 = &H80
            MotorGroup9 = &H100
            MotorGroup10 = &H200
        End Enum

        ''' <summary>
        ''' UPWARDS is 0 and DOWNWARDS is 1 because no values are given, so reordering the two
        ''' members swaps their meaning.
        ''' </summary>
        Enum enMoveDirection
            UPWARDS
            DOWNWARDS
        End Enum

#End Region

#Region "Properties"

        Property DisplayDigits As Integer
        ReadOnly Property ProtocolSerial As Boolean

#End Region

#Region "Public Interface"

        Function Connect(ComPort As String) As Integer

        Function Disconnect() As Integer

        ''' <summary>
        ''' The group here is a plain Integer defaulting to 0, not an enumMotorGroup flag set; for
        ''' several groups at once, use the MotGrpComb methods.
        ''' </summary>
        Function SendMoveUpCmd(Optional iMotorGroup As Integer = 0) As Integer '+ (only when Protocol=Fritz8)

        Function SendMoveDownCmd(Optional iMotorGroup As Integer = 0) As Integer '- (only when Protocol=Fritz8)

        Function SendMoveMotGrpCombUpCmd(enMotorGroups As enumMotorGroup) As Integer

        Function SendMoveMotGrpCombDownCmd(enMotorGroups As enumMotorGroup) As Integer

        Function SendMoveToMemoPos(Optional iMemoPos As Integer = 0) As Integer

        Function SendMoveToMemoPosDoubleClick(Optional iMemoPos As Integer = 0) As Integer

        Function SendMoveToMemoPosAutomatic(Optional iMemoPos As Integer = 0) As Integer

        ''' <summary>
        ''' Positions are Short, so the target is limited to -32768..32767 pulses.
        ''' </summary>
        Function SendMoveToPosition(iPositionInPulses As Short, Optional iMotorGroup As Integer = 0) As Integer

        Function SendMoveToPositionDoubleClick(iPositionInPulses As Short, Optional iMotorGroup As Integer = 0) As Integer

        ''' <summary>
        ''' The two SendMoveToPositionAutomatic overloads differ only in the first argument: one
        ''' takes a direction, the other a target position in pulses.
        ''' </summary>
        Function SendMoveToPositionAutomatic(oDirection As enMoveDirection, Optional iMotorGroup As Integer = 0) As Integer

        Function SendMoveToPositionAutomatic(iPositionInPulses As Short, Optional iMotorGroup As Integer = 0) As Integer

        Function SendSaveMemoCmd(Optional iMemoNumber As Integer = 0) As Integer

        Function SendSetMemoPosition(iPositionInPulses As Short, iMemoNumber As Integer, Optional iMotorGroup As Integer = 0) As Integer

        Function SendSetContainerShelfStop(Optional bSetContainerShelfStop As Boolean = True, Optional iMotorGroup As Integer = 0) As Integer

        Function SendSetContainerShelfStopToPosition(iPositionInPulses As Short, Optional bSetContainerShelfStop As Boolean = True, Optional iMotorGroup As Integer = 0) As Integer

        Function SendForceDisplayUpdate() As Integer

        Function SendMultiButtons(bSend() As Byte) As Integer

        Function SendSKey() As Integer

        Function SendSKeyLong() As Integer

        Function StopMovement() As Integer

#End Region

    End Interface

End Namespace
