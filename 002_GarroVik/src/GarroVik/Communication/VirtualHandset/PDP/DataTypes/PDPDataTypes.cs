/*
 * Code tables for the PDP handset protocol: top-level command codes, display, button-state and
 * system-state codes, and the sub-codes carried in a later byte of certain commands. Every enum
 * here is based on byte, so each value fits one package byte. Casting any byte to one of these
 * types succeeds even when no member has that value. Several tables reuse the same numbers, such
 * as 0xE6 for Authentify, so a value only has meaning together with the enum it is read as.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    public enum EPDPCommands : byte
    {
        //BUTTONS
        DebugCMD = 0xFF,

        /// <summary>
        /// Declaration order does not matter because every value is explicit: DebugCMD is listed
        /// first but holds 0xFF, and the button codes start at 0x00. No name exists for 0x05 to
        /// 0x07.
        /// </summary>
        Up = 0x00,

        Down = 0x01,

        MoveToMemPos = 0x02,

        MoveToHeight = 0x03,

        MoveToPercentage = 0x04,

        AnyOrInvalidKey = 0x08,

        SavePositionAsMemPos = 0x10,

        SaveAbitraryPositionAsMemPos = 0x11,

        S_Functions = 0x12,

        ContainerShelfStop = 0x13,

        //GENERAL COMMANDS
        HeatingX = 0x30,

        DisplayHeight = 0x60,

        DisplayInformation = 0x61,

        DispalySignal = 0x62,

        IDReadRequest = 0xE0,

        AddressReadWriteRequest1 = 0xE1,

        AddressReadWriteRequest2 = 0xE2,

        ReadDataResponse = 0xE3,

        WriteData = 0xE4,

        ReadWriteStatusResponse = 0xE5,

        Authentify = 0xE6,

        /// <summary>
        /// CommandRequest and CommandResponse are adjacent codes. The byte after them is read with
        /// ECommandRequest or ECommandResponse.
        /// </summary>
        CommandRequest = 0xEE,

        CommandResponse = 0xEF
    }

    /// <summary>
    ///  0x0 = CBO current Position
    ///  0x1 = TOP DOWN  => SC = 255
    /// </summary>
    public enum EPositionRepresents : byte 
    {
        CurrentHeight   = 0x00, 
        AbitraryHeight  = 0x01
    }

    public enum EDisplayInformation : byte
    {
        /// <summary>
        /// The three severity codes sit at the top of the byte range (0xFC to 0xFE). Declaration
        /// order is not value order: Menu (0x20) is listed after State (0x30).
        /// </summary>
        CriticalError = 0xFE,
        Error_ = 0xFD,
        Warning = 0xFC,
        Information = 0x10,
        State = 0x30,
        Menu= 0x20
    }

    public enum EState : byte
    {
        /// <summary>
        /// The codes split into two runs, 0x00 to 0x03 and 0x08 to 0x0B. A byte from 0x04 to 0x07
        /// casts to an unnamed EState value.
        /// </summary>
        Pressed = 0x00,
        Hold = 0x01,
        Hovered = 0x02,
        PendingMulti = 0x03,
        Singel = 0x08,
        Double_ = 0x09,
        Triple = 0x0A,
        Release = 0x0B
    }

    public enum ESystemStateDynamicMotionSystemDisplay : byte
    {
        Not_Init = 0x0,
        Reset = 0x1,
        NormOP = 0x2,
    }

    public enum EInputState : byte
    {
        CurrentUserInput = 0x00,
        ReplayOfLastInput = 0x01,
        /// <summary>
        /// Normal is an alias with the same value 0x00 as CurrentUserInput. Enum.ToString or
        /// GetName on 0 may return either name, so compare values rather than names.
        /// </summary>
        Normal = CurrentUserInput,
    }

    public enum EES_Commands : byte
    {
        Authentify_1 = 0xE6,
        Authentify_2 = 0xE7
    }

    public enum EES_DataType : byte
    {
        /// <summary>
        /// Bit 0x01 separates challenge from answer, and bit 0x02 marks the right as not granted.
        /// For example, 0x03 is an answer with the right not granted.
        /// </summary>
        CaseNoChallenge = 0x00,
        CaseNoAnswer= 0x01,
        CaseNoChallenge_rightNotGranded = 0x02,
        CaseNoAnswer_rightNotGranded = 0x03
    }

    /// <summary>
    ///  enumerate of all possible commands in the second byte of a second command
    /// </summary>
    public enum ES_Functions : byte
    {
        S_Key = 0x00,
        EnterMenu = 0x01,
        ExecuteMenu = 0x02
    }

    public enum EDisplayFormat : byte
    {
        /// <summary>
        /// Bit 0x08 is set in both inch codes and bit 0x01 in both one-decimal codes. For example,
        /// Inches1Deci is 0x08 | 0x01 = 0x09.
        /// </summary>
        Centimeters = 0x00,
        Centimeters1Deci = 0x01,
        Inches = 0x08,
        Inches1Deci = 0x09
    }

    public enum ECommandResponse : byte
    {
        /// <summary>
        /// Three values match ECommandRequest: version identification 0x21, IsAlive 0x7F and DUT
        /// 0x10. ACK and NACK exist only on the response side.
        /// </summary>
        PDPVersionIdentification = 0x21,
        Authentify = 0xE6,
        IsAlive = 0x7F,
        NACK = 0xFE,
        ACK = 0xFF,
        DUT = 0x10
    }

    /// <summary>
    ///  Enumerates all used commands for the ComeetoPDPv2 protocol
    /// </summary>
    public enum ECommandRequest : byte
    {
        PDPVersionIdentification = 0x21,
        BeginParameterDOwnload = 0x00,
        CommitParameterDownload = 0x01,
        GoToBootloader = 0xD2,
        IsAlive = 0x7F,
        DUT = 0x10
    }

    /// <summary>
    ///  enumerate of all possible commands in the second byte of the ContainerShelfState command
    /// </summary>
    public enum EContainerShelfStop : byte
    {
        /// <summary>
        /// Beyond the first pair, even codes name the container and odd codes the shelf. For
        /// example, 0x04 sets height X as container and 0x05 sets it as shelf.
        /// </summary>
        Set_CBDecide = 0x00,
        Clear_CBDecide = 0x01,
        SetActHeightAsContainer = 0x02,
        SetActHeightAsShelf = 0x03,
        SetHeightXAsContainer = 0x04,
        SetHeightXAsShelf = 0x05,
        ClearContainer = 0x06,
        ClearShelf = 0x07
    }

    public enum ETransmissionType : byte 
    {
        StandardTransmission = 0x00,
        RepeatedTransmissionRequest = 0x01
    }
}
