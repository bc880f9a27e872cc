Namespace GarroVik.Communication
''' <summary>
''' interface class for a virtual handset using PDP protocol
''' </summary>
Public Interface IPDPVirtualHandset
    Inherits IVirtualHandset

    'RAW PDPObject Commands
#Region "PDP Protocol Types"
    ''' <summary>
    ''' PDP command request codes
    ''' </summary>
    Enum CommandRequest As Byte
        ''' <summary>
        ''' Explicit values are wire codes, declared out of numeric order, so declaration order
        ''' carries no meaning. PDPVersionIdentification, IsAlive and DUT share their values with
        ''' enumCommandResponse.
        ''' </summary>
        PDPVersionIdentification = 33
        ''' <summary>
        ''' 0 is also the default of an unset field, so an uninitialised request reads as
        ''' BeginParameterDOwnload.
        ''' </summary>
        BeginParameterDOwnload = 0
        CommitParameterDownload = 1
        GoToBootloader = 210
        IsAlive = 127
        DUT = 16        'Device Under Test
    End Enum

    ''' <summary>
    ''' PDP command response codes
    ''' </summary>
    Enum enumCommandResponse As Byte
        ''' <summary>
        ''' NACK and ACK take the top two byte values, 254 and 255. Authentify = 230 equals
        ''' enumPDPCommands.Authentify, so a byte alone does not tell which enum it came from.
        ''' </summary>
        PDPVersionIdentification = 33
        Authentify = 230
        IsAlive = 127
        NACK = 254
        ACK = 255
        DUT = 16        'Device Under Test
    End Enum

    ''' <summary>
    ''' PDP containershelf stop codes
    ''' </summary>
    Enum enumContainerShelfStop As Byte
        ''' <summary>
        ''' Codes run 0 to 7 without gaps. From 2 upward, even codes concern the container and odd
        ''' codes the shelf: 2/3 actual height, 4/5 height X, 6/7 clear.
        ''' </summary>
        Set_CBDecide = 0
        Clear_CBDecide = 1
        SetActHeightAsContainer = 2
        SetActHeightAsShelf = 3
        SetHeightXAsContainer = 4
        SetHeightXAsShelf = 5
        ClearContainer = 6
        ClearShelf = 7
    End Enum

    ''' <summary>
    ''' PDP display format codes
    ''' </summary>
    Enum enumDisplayFormat As Byte
        ''' <summary>
        ''' Value 8 separates inches from centimetres, and value 1 adds one decimal. For example,
        ''' Inches1Deci = 8 + 1 = 9 and Centimeters1Deci = 0 + 1 = 1.
        ''' </summary>
        Centimeters = 0
        Centimeters1Deci = 1
        Inches = 8
        Inches1Deci = 9
    End Enum

    ''' <summary>
    ''' PDP display information codes
    ''' </summary>
    Enum enumDisplayInformation As Byte
        ''' <summary>
        ''' Severity codes count down from 254, and 254 equals enumCommandResponse.NACK. The
        ''' surrounding command decides how the byte is read.
        ''' </summary>
        CriticalError = 254
        Error_ = 253
        Warning = 252
        Information = 16
        State = 48
        Menu = 32
    End Enum

    ''' <summary>
    ''' PDP input state codes
    ''' </summary>
    Enum enumInputState As Byte
        ''' <summary>
        ''' CurrentUserInput is 0, so an unset input state means a current input, not a replay.
        ''' </summary>
        CurrentUserInput = 0
        ReplayOfLastInput = 1
    End Enum

    ''' <summary>
    ''' PDP command codes
    ''' </summary>
    Enum enumPDPCommands As Byte
        ''' <summary>
        ''' DebugCMD is declared first but holds the highest value. The default of an unset field is
        ''' Up (0). Up and Down share 0 and 1 with CommandRequest, so the enum type, not the byte,
        ''' gives the meaning.
        ''' </summary>
        DebugCMD = 255
        Up = 0
        Down = 1
        MoveToMemPos = 2 ' m<1-4>
        MoveToHeight = 3 'h
        MoveToPercentage = 4 'P <0-100> Move to <x> percent of last saved position on the current axis.
        AnyOrInvalidKey = 8
        ''' <summary>
        ''' Save-actual and save-arbitrary sit next to each other at 16 and 17. Keep both codes in
        ''' step with SendSaveActualPosAsMemPos and SendSaveAbitraryPosAsMemPos.
        ''' </summary>
        SavePositionAsMemPos = 16
        SaveAbitraryPositionAsMemPos = 17
        S_Functions = 18
        ContainerShelfStop = 19
        HeatingX = 48
        DisplayHeight = 96
        DisplayInformation = 97
        DispalySignal = 98
        ''' <summary>
        ''' Codes 224 to 230 run consecutively. Authentify = 230 matches
        ''' enumCommandResponse.Authentify.
        ''' </summary>
        IDReadRequest = 224
        AddressReadWriteRequest1 = 225
        AddressReadWriteRequest2 = 226
        ReadDataResponse = 227
        WriteData = 228
        ReadWriteStatusResponse = 229
        Authentify = 230
        ''' <summary>
        ''' The names match the CommandRequest and enumCommandResponse enums above, whose codes are
        ''' separate values from these.
        ''' </summary>
        CommandRequest = 238
        CommandResponse = 239
    End Enum

    ''' <summary>
    ''' PDP position represent codes
    ''' </summary>
    Enum enumPositionRepresents As Byte
        ''' <summary>
        ''' CurrentHeight is 0, the default of an unset field.
        ''' </summary>
        CurrentHeight = 0
        AbitraryHeight = 1
    End Enum

    ''' <summary>
    ''' PDP s function codes
    ''' </summary>
    Enum enumS_Functions As Byte
        S_Key = 0
        EnterMenu = 1
        ExecuteMenu = 2
    End Enum

    ''' <summary>
    ''' PDP state codes
    ''' </summary>
    Enum enumState As Byte
        ''' <summary>
        ''' Values form two ranges, 0 to 3 and 8 to 11, with 4 to 7 unused. Value 8 marks the upper
        ''' range, e.g. Double_ = 8 + 1 = 9 and Release = 8 + 3 = 11.
        ''' </summary>
        Pressed = 0
        Hold = 1
        Hovered = 2
        PendingMulti = 3
        Singel = 8
        Double_ = 9
        Triple = 10
        Release = 11
    End Enum

    ''' <summary>
    ''' PDP system state codes
    ''' </summary>
    Enum enumSystemState As Byte
        ''' <summary>
        ''' Not_Init is 0, so an unset system state reads as not initialised rather than NormOP.
        ''' </summary>
        Not_Init = 0
        Reset = 1
        NormOP = 2
    End Enum

    ''' <summary>
    ''' PDP transmission type codes
    ''' </summary>
    Enum enumTransmissionType As Byte
        ''' <summary>
        ''' StandardTransmission is 0, so an unset field means a first transmission, not a repeat
        ''' request.
        ''' </summary>
        StandardTransmission = 0
        RepeatedTransmissionRequest = 1
    End Enum

#End Region

#Region "Send Virtual Key Commands"
    ''' <summary>
    ''' Sends a "Virtual Key Up" command to the device.
    ''' </summary>
    ''' <param name="bSpeed">The speed parameter of the "Up" command which shall be used for the movement.</param>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine which motor(s) shall be moved in the specified direction.</param>
    ''' <param name="bReleaseButton">Determines whether the simulated push-button shall be released after this method call 
    ''' (this is need for movements as long as a key is pressed) or not (this is typically done for movestart-commands).</param>
    ''' <remarks>SendMoveUpCmd should call this method to move the motors in the corresponding direction as long as their max height 
    ''' or a predefined speed cannot be reached.</remarks>
    Function SendUp(ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError

    ''' <summary>
    ''' Sends a "Virtual Key Down" command to the device.
    ''' </summary>
    ''' <param name="bSpeed">The speed parameter of the "Down" command which shall be used for the movement.</param>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine which motor(s) shall be moved in the specified direction.</param>
    ''' <param name="bReleaseButton">Determines whether the simulated push-button shall be released after this method call 
    ''' (this is need for movements as long as a key is pressed) or not (this is typically done for movestart-commands).</param>
    ''' <remarks>SendMoveDownCmd should call this method to move the motors in the corresponding direction as long as their max height 
    ''' or a predefined speed cannot be reached.</remarks>
    Function SendDown(ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError

    ''' <summary>
    ''' Sends a "Virtual Memory Key" command to the device.
    ''' </summary>
    ''' <param name="bMemPos">The position of the memory key to be simulated.</param>
    ''' <param name="bSpeed">The speed parameter of the "Up" command which shall be used for the movement.</param>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine which motor(s) shall be moved in the specified direction.</param>
    ''' <param name="bReleaseButton">Determines whether the simulated push-button shall be released after this method call 
    ''' (this is need for movements as long as a key is pressed) or not (this is typically done for movestart-commands).</param>
    ''' <remarks>This method shall contain any postprocessing of the bMemPos-parameter, which is necessary to provide it to the device 
    ''' and is to be used in SendMoveToMemoPos.</remarks>
    Function SendMoveToMemPos(ByVal bMemPos As Byte, ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError

    ''' <summary>
    ''' Sends a "Virtual StandingBar Key" command to the device.
    ''' </summary>
    ''' <param name="iHeight">The amount of pulses, the specified motorgroup should move upwards.</param>
    ''' <param name="bSpeed">The speed parameter of the "Up" command which shall be used for the movement.</param>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine which motor(s) shall be moved in the specified direction.</param>
    ''' <param name="bReleaseButton">Determines whether the simulated push-button shall be released after this method call 
    ''' (this is need for movements as long as a key is pressed) or not (this is typically done for movestart-commands).</param>
    ''' <remarks>SendStandingBar should call this method to move the motors in the corresponding direction via standingbar until it hits 
    ''' its end position.</remarks>
    Function SendMoveToX(ByVal iHeight As Short, ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError
    ''' <summary>
    ''' This overload differs from the Short one only in the first parameter's type. A Byte argument
    ''' selects the percentage form (0 to 100, as for MoveToPercentage) and a Short the pulse form,
    ''' so cast to pick one.
    ''' </summary>
    Function SendMoveToX(ByVal bPercentageOfHeight As Byte, ByVal bSpeed As Byte, ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup, ByVal bReleaseButton As Boolean) As SCommunicationError

    ''' <summary>
    ''' Sends a "AnyKey" command to the device.
    ''' </summary>
    Function SendAnyKey() As SCommunicationError

    ''' <summary>
    ''' Sends a "Virtual Memory Save" command to the device.
    ''' </summary>
    ''' <param name="bMemPos">The position, the simulated memory save key press shall save the actual height of the given motorgroup.</param>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine from which motor(s) the height will be taken.</param>
    ''' <remarks>This method contains the necessary conversion of the memory position to the value that needs to be sent via pdp protocol. 
    ''' SendSaveMemoCmd should call this method to save the memory position of the given motorgroup</remarks>
    Function SendSaveActualPosAsMemPos(ByVal bMemPos As Byte, enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

    ''' <summary>
    ''' Sends a "Virtual Memory Save" command to the device.
    ''' </summary>
    ''' <param name="bMemPos">The position, the simulated memory save key press shall save the specific height of the given motorgroup.</param>
    ''' <param name="iHeight">The specific height of the given motorgroup which is to be saved.</param>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine from which motor(s) the height will be set.</param>
    ''' <remarks>This method contains the necessary conversion of the memory position to the value that needs to be sent via pdp protocol. 
    ''' SendSaveMemoCmd should call this method to save the memory position of the given motorgroup</remarks>
    Function SendSaveAbitraryPosAsMemPos(ByVal bMemPos As Byte, ByVal iHeight As Short, enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

    ''' <summary>
    ''' Sends a "Virtual HiddenS Key press" command to the device.
    ''' </summary>
    Function SendSKey() As SCommunicationError

    ''' <summary>
    ''' Sends a "Enter S Menu" command to the device.
    ''' </summary>
    Function SendEnterSMenu() As SCommunicationError

    ''' <summary>
    ''' Sends a "Execute HiddenS Menu" command to the device.
    ''' </summary>
    Function SendExecuteSMenu(ByVal bLayer0 As Byte, Optional ByVal bLayer1 As Byte = &HFF,
                                      Optional ByVal bLayer2 As Byte = &HFF) As SCommunicationError

#Region "Container Shelf Stop"
    ''' <summary>
    ''' Sends a "Set Container/Shelf Stop" command to the device.
    ''' </summary>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine for which motor(s) the container/shelf stop shall be set.</param>
    ''' <remarks>SendSetContainerShelfStop should call this method if the Container/Shelfstop shall be set to CB_DECIDE.</remarks>
    Function SendSetContainerOrShelf(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

    ''' <summary>
    ''' Sends a "Clear Container/Shelf Stop" command to the device.
    ''' </summary>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine for which motor(s) the container/shelf stop shall be cleared.</param>
    ''' <remarks>SendSetContainerShelfStop should call this method if the Container/Shelfstop shall be cleared.</remarks>
    Function SendClearContainerOrShelf(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

    ''' <summary>
    ''' Sends a "Set Actual Position as Container" command to the device.
    ''' </summary>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine for which motor(s) the container stop shall be set at the actual position.</param>
    ''' <remarks>SendSetContainerShelfStopToPosition should call this method if the Container/Shelfstop shall be set to the actual position 
    ''' of the given motorgroup.</remarks>
    Function SendSetActualPositionContainer(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

    ''' <summary>
    ''' Sends a "Set Actual Postion as Shelf" command to the device.
    ''' </summary>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine for which motor(s) the shelf stop shall be set at the actual position.</param>
    ''' <remarks>SendSetContainerShelfStopToPosition should call this method if the Container/Shelfstop shall be set to the actual position 
    ''' of the given motorgroup.</remarks>
    Function SendSetActualPositionShelf(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

    ''' <summary>
    ''' Sends the command to set a container stop at the given position.
    ''' </summary>
    ''' <param name="iHeight">The position in pulses at which the container stop shall be set.</param>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine for which motor(s) the container stop shall be set.</param>
    ''' <remarks>SendSetContainerShelfStopToPosition should call this method if the container stopposition shall be set 
    ''' by entering the height in pulses.</remarks>
    Function SendSetContainer(ByVal iHeight As Short, enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

    ''' <summary>
    ''' Sends the command to set a shelf stop at the given position.
    ''' </summary>
    ''' <param name="iHeight">The position in pulses at which the shelf stop shall be set.</param>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine for which motor(s) the shelf stop shall be set.</param>
    ''' <remarks>SendSetContainerShelfStopToPosition should call this method if the container stopposition shall be set 
    ''' by entering the height in pulses.</remarks>
    Function SendSetShelf(ByVal iHeight As Short, enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

    ''' <summary>
    ''' Sends the command to clear a hard container stop.
    ''' </summary>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine which motor(s) should lose their container stop.</param>
    ''' <remarks>SendClearContainerShelfStop should call this method if a user or a test system wants to remove hard stops 
    ''' of specific motor groups.</remarks>
    Function SendClearContainer(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

    ''' <summary>
    ''' Sends the command to clear a hard shelf stop.
    ''' </summary>
    ''' <param name="enMotGrpMask">Motorgroup-mask to determine which motor(s) should lose their shelf stop.</param>
    ''' <remarks>SendClearContainerShelfStop should call this method if a user or a test system wants to remove hard stops 
    ''' of specific motor groups.</remarks>
    Function SendClearShelf(ByVal enMotGrpMask As IVirtualHandset.enumMotorGroup) As SCommunicationError

#End Region

#End Region

#Region "communication Assistant methods"
    ''' <summary>
    ''' Raw bytes in gives an Object out, whose type the caller has to inspect.
    ''' </summary>
    Overloads Function Parse(ByVal aPDPData() As Byte) As Object
    ''' <summary>
    ''' The reverse direction turns a PDPCommand into the bytes to send.
    ''' </summary>
    Overloads Function Parse(ByVal PDPObject As PDPObjects.PDPCommand) As Byte()
#End Region

End Interface
End Namespace
