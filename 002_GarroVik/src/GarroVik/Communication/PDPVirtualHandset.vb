' Base class for handsets that speak PDP. It turns high-level requests into six-byte PDP packages
' and leaves the transport to subclasses. Each Send method either builds a PDPObjects command and
' takes its RawPackage, or patches one of the eight template arrays. It then passes the bytes to
' the subclass's SendCommand and returns that result unchanged. Connect, Disconnect, SendRAW and
' both Parse overloads also come from the subclass. The shared ParseRaw works in the opposite
' direction: it picks a PDPObjects type from the first byte of a received package.
Namespace GarroVik.Communication

    Public MustInherit Class PDPVirtualHandset
        Implements IPDPVirtualHandset

#Region "Variables"

        ''' <summary>
        ''' Templates for the additional commands. All eight share their first byte and differ only
        ''' in the second. The send methods write the motor-group mask into byte 5 and, for
        ''' SetContainer and SetShelf, the height into bytes 2 and 3. The arrays are changed in
        ''' place, so values written by one call stay in the field until a later call overwrites
        ''' them.
        ''' </summary>
        Protected CMD_SetContainerOrShelf As Byte() = {&H13, &H0, &H0, &H0, &H0, &H0}
        Protected CMD_ClearContainerOrShelf As Byte() = {&H13, &H1, &H0, &H0, &H0, &H0}
        Protected CMD_SetActualPositionContainer As Byte() = {&H13, &H2, &H0, &H0, &H0, &H0}
        Protected CMD_SetActualPositionShelf As Byte() = {&H13, &H3, &H0, &H0, &H0, &H0}

        Protected CMD_SetContainer As Byte() = {&H13, &H4, &H0, &H0, &H0, &H0}
        Protected CMD_SetShelf As Byte() = {&H13, &H5, &H0, &H0, &H0, &H0}
        Protected CMD_ClearContainer As Byte() = {&H13, &H6, &H0, &H0, &H0, &H0}
        Protected CMD_ClearShelf As Byte() = {&H13, &H7, &H0, &H0, &H0, &H0}
#End Region

#Region "Public Mehtods"

        ''' <summary>
        ''' Every Send method below ends in SendCommand, so the subclass's framing and error
        ''' handling decide what the caller gets back.
        ''' </summary>
        Public MustOverride Function Connect(ByVal ComPort As String) As SCommunicationError Implements IPDPVirtualHandset.Connect

        Public MustOverride Function Disconnect() As SCommunicationError Implements IPDPVirtualHandset.Disconnect

        Public MustOverride Function Parse(ByVal aData() As Byte) As Object Implements IPDPVirtualHandset.Parse

        Public MustOverride Function Parse(ByVal PDPObject As PDPObjects.PDPCommand) As Byte() Implements IPDPVirtualHandset.Parse

        ''' <summary>
        ''' SendRAW is not tied to IPDPVirtualHandset here. It takes a PID and payload as given,
        ''' without going through the PDP objects.
        ''' </summary>
        Public MustOverride Function SendRAW(ByVal aPID As Byte(), ByVal aData As Byte()) As SCommunicationError

        Protected MustOverride Function SendCommand(ByVal aData As Byte()) As SCommunicationError

#Region "PDP Objects"

#Region "Commands"

        Public Function SendUp(ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError Implements IPDPVirtualHandset.SendUp

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            ' bReleaseButton picks the button state in the package: True gives Release and False
            ' gives Hold. The input state is always Short.
            Dim ePDPState As IPDPVirtualHandset.enumState = If(bReleaseButton, IPDPVirtualHandset.enumState.Release, IPDPVirtualHandset.enumState.Hold)

            ' The package bytes come from the Up object's RawPackage. Their layout is defined
            ' there, not in this class.
            Dim UpCmd As New PDPObjects.Up(bSpeed, ePDPState, IPDPVirtualHandset.enumInputState.Short, enMotGrpMask)
            aCMD = UpCmd.RawPackage
            ' SendCommand's result always replaces the initial ucx_NONE in sRet.
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendDown(ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError Implements IPDPVirtualHandset.SendDown

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            ' Same Hold/Release mapping as SendUp; only the command type differs.
            Dim ePDPState As IPDPVirtualHandset.enumState = If(bReleaseButton, IPDPVirtualHandset.enumState.Release, IPDPVirtualHandset.enumState.Hold)

            Dim DownCmd As New PDPObjects.Down(bSpeed, ePDPState, IPDPVirtualHandset.enumInputState.Short, enMotGrpMask)
            aCMD = DownCmd.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendMoveToMemPos(ByVal bMemPos As Byte, ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError Implements IPDPVirtualHandset.SendMoveToMemPos

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            Dim ePDPState As IPDPVirtualHandset.enumState = If(bReleaseButton, IPDPVirtualHandset.enumState.Release, IPDPVirtualHandset.enumState.Hold)

            ' bMemPos is passed on without a range check. Any limit is left to MoveToMemPos.
            Dim MoveToMemPosCmd As New PDPObjects.MoveToMemPos(bMemPos, bSpeed, ePDPState, IPDPVirtualHandset.enumInputState.Short, enMotGrpMask)
            aCMD = MoveToMemPosCmd.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        ''' <summary>
        ''' Overload for an absolute height. The argument type picks the overload: a Short value
        ''' comes here, and a Byte value goes to the percentage overload below.
        ''' </summary>
        Public Function SendMoveToX(ByVal iHeight As Short, ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError Implements IPDPVirtualHandset.SendMoveToX

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            Dim ePDPState As IPDPVirtualHandset.enumState = If(bReleaseButton, IPDPVirtualHandset.enumState.Release, IPDPVirtualHandset.enumState.Hold)

            Dim MoveToHeightCmd As New PDPObjects.MoveToHeight(iHeight, bSpeed, ePDPState, IPDPVirtualHandset.enumInputState.Short, enMotGrpMask)
            aCMD = MoveToHeightCmd.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        ''' <summary>
        ''' Percentage overload, chosen when the first argument is a Byte. The package comes from
        ''' MoveToPercentage.
        ''' </summary>
        Public Function SendMoveToX(ByVal bPercentageOfHeight As Byte, ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError Implements IPDPVirtualHandset.SendMoveToX

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            Dim ePDPState As IPDPVirtualHandset.enumState = IPDPVirtualHandset.enumState.Release  'Release for MC needed

            Dim MoveToPercentageCmd As New PDPObjects.MoveToPercentage(bPercentageOfHeight, bSpeed, ePDPState, IPDPVirtualHandset.enumInputState.Short, enMotGrpMask)
            aCMD = MoveToPercentageCmd.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendAnyKey() As SCommunicationError Implements IPDPVirtualHandset.SendAnyKey

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            ' Takes no parameters. The package that AnyOrInvalidKey builds by default is sent as
            ' it is.
            Dim AnyKeyCMD As New PDPObjects.AnyOrInvalidKey

            aCMD = AnyKeyCMD.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendSaveActualPosAsMemPos(ByVal bMemPos As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendSaveActualPosAsMemPos

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            ' Saving the current position always uses Release with a Short input and carries no
            ' speed.
            Dim ePDPState As IPDPVirtualHandset.enumState = IPDPVirtualHandset.enumState.Release

            Dim SavePosAsMemPosCmd As New PDPObjects.SavePosAsMemPos(bMemPos, ePDPState, IPDPVirtualHandset.enumInputState.Short, enMotGrpMask)
            aCMD = SavePosAsMemPosCmd.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendSaveAbitraryPosAsMemPos(ByVal bMemPos As Byte, ByVal iHeight As Short, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendSaveAbitraryPosAsMemPos

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            Dim ePDPState As IPDPVirtualHandset.enumState = IPDPVirtualHandset.enumState.Release

            ' iHeight is passed together with the memory slot, which SendSaveActualPosAsMemPos
            ' does not do.
            Dim SaveAbitraryPosAsMemPosCmd As New PDPObjects.SaveAbitraryPosAsMemPos(bMemPos, iHeight, ePDPState, IPDPVirtualHandset.enumInputState.Short, enMotGrpMask)
            aCMD = SaveAbitraryPosAsMemPosCmd.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendSKey() As SCommunicationError Implements IPDPVirtualHandset.SendSKey

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            ' The S key goes out as one Release/Short press wrapped in an SFunctions package.
            Dim SKeyCMD As New PDPObjects.SFunctions(New PDPObjects.SFunctions.SKey(IPDPVirtualHandset.enumState.Release, IPDPVirtualHandset.enumInputState.Short))

            aCMD = SKeyCMD.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendEnterSMenu() As SCommunicationError Implements IPDPVirtualHandset.SendEnterSMenu

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            Dim EnterSMenuCMD As New PDPObjects.SFunctions(New PDPObjects.SFunctions.EnterMenu(0))

            aCMD = EnterSMenuCMD.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        ''' <summary>
        ''' Up to three menu layers are passed. When the caller gives only bLayer0, the other two
        ''' default to &amp;HFF.
        ''' </summary>
        Public Function SendExecuteSMenu(ByVal bLayer0 As Byte, Optional ByVal bLayer1 As Byte = &HFF, Optional ByVal bLayer2 As Byte = &HFF) As SCommunicationError Implements IPDPVirtualHandset.SendExecuteSMenu

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte
            Dim EnterSMenuCMD As New PDPObjects.SFunctions(New PDPObjects.SFunctions.ExecuteMenu(bLayer0, bLayer1, bLayer2))

            aCMD = EnterSMenuCMD.RawPackage
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

#End Region

#Region "Additional Commands"

        ''' <summary>
        ''' Added in PDP 2.27
        ''' </summary>
        ''' <param name="enMotGrpMask">Added in PDP 2.20_1.7</param>
        Public Function SendSetContainerOrShelf(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendSetContainerOrShelf

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            ' aCMD refers to the template field itself, not a copy, so the mask written to byte 5
            ' stays in CMD_SetContainerOrShelf after the call.
            Dim aCMD() As Byte = CMD_SetContainerOrShelf
            ' Only the low byte of the mask is sent. For example, a mask value of &H103 puts &H03
            ' into byte 5.
            aCMD(5) = CByte(enMotGrpMask And &HFF)
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendClearContainerOrShelf(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendClearContainerOrShelf

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte = CMD_ClearContainerOrShelf
            aCMD(5) = CByte(enMotGrpMask And &HFF)
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendSetActualPositionContainer(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendSetActualPositionContainer

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte = CMD_SetActualPositionContainer
            aCMD(5) = CByte(enMotGrpMask And &HFF)
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendSetActualPositionShelf(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendSetActualPositionShelf

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte = CMD_SetActualPositionShelf
            aCMD(5) = CByte(enMotGrpMask And &HFF)
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendSetContainer(ByVal iHeight As Short, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendSetContainer

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte = CMD_SetContainer
            ' The height is split big-endian: the high byte goes to index 2 and the low byte to
            ' index 3. For iHeight = 1000 (&H03E8), byte 2 becomes 3 and byte 3 becomes &HE8
            ' (232).
            aCMD(2) = CByte((iHeight And &HFF00) >> 8)
            aCMD(3) = CByte(iHeight And &HFF)
            aCMD(5) = CByte(enMotGrpMask And &HFF)
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendSetShelf(ByVal iHeight As Short, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendSetShelf

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte = CMD_SetShelf
            aCMD(2) = CByte((iHeight And &HFF00) >> 8)
            aCMD(3) = CByte(iHeight And &HFF)
            aCMD(5) = CByte(enMotGrpMask And &HFF)
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendClearContainer(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendClearContainer

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            ' Only byte 5 is ever written in this template, so bytes 2 to 4 are always zero when
            ' it is sent.
            Dim aCMD() As Byte = CMD_ClearContainer
            aCMD(5) = CByte(enMotGrpMask And &HFF)
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

        Public Function SendClearShelf(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError Implements IPDPVirtualHandset.SendClearShelf

            Dim sRet As New SCommunicationError(ECommunicationError.ucx_NONE)

            Dim aCMD() As Byte = CMD_ClearShelf
            aCMD(5) = CByte(enMotGrpMask And &HFF)
            sRet = SendCommand(aCMD)

            Return sRet

        End Function

#End Region

#End Region

        ''' <summary>
        ''' Turns a received PDP package back into a PDPObjects instance chosen by its first byte.
        ''' Problems come back as strings, not exceptions, so callers must check the result's type
        ''' before using it as a command object.
        ''' </summary>
        Public Shared Function ParseRaw(ByVal aData As Byte()) As Object

            Dim oRet As Object

            ' Arrays longer than six bytes pass this check. Only byte 0 decides the type, and the
            ' whole array goes to the chosen constructor. A Nothing array throws a
            ' NullReferenceException here.
            If aData.Length < 6 Then
                oRet = "Min. 6 bytes required!"
                Return oRet
            End If

            ' Codes between the listed ones, such as &H05 to &H07 or &H13, fall to Case Else. &H13
            ' is the first byte of the eight templates above, so packages built from those
            ' templates come back as unknown.
            Select Case aData(0)
                Case &H0
                    oRet = New PDPObjects.Up(aData)
                Case &H1
                    oRet = New PDPObjects.Down(aData)
                Case &H2
                    oRet = New PDPObjects.MoveToMemPos(aData)
                Case &H3
                    oRet = New PDPObjects.MoveToHeight(aData)
                Case &H4
                    oRet = New PDPObjects.MoveToPercentage(aData)
                Case &H8
                    oRet = New PDPObjects.AnyOrInvalidKey(aData)
                Case &H10
                    oRet = New PDPObjects.SavePosAsMemPos(aData)
                Case &H11
                    oRet = New PDPObjects.SaveAbitraryPosAsMemPos(aData)
                Case &H12
                    oRet = New PDPObjects.SFunctions(aData)
                Case &H60
                    oRet = New PDPObjects.DisplayHeight(aData)
                Case &H61
                    oRet = New PDPObjects.DisplayInfo(aData)
                Case &HFF
                    oRet = New PDPObjects.DebugCmd(aData)
                Case Else
                    ' The code is shown as two uppercase hex digits. For example, a first byte of
                    ' 19 gives "(13)".
                    oRet = "Unknown or not supported Command! (" & aData(0).ToString("X2") & ")"

            End Select

            Return oRet

        End Function

#End Region


    End Class

End Namespace
