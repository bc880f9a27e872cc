/*
 * Byte-sized code tables for the PDP handset protocol. EPDPCommands names the command byte, and
 * the smaller enums name the values of sub-fields such as requests, responses, display
 * information, units, transmission type, S-functions, container and shelf stops and key states. An
 * enum with a zero member yields that member as its default, so an unset EPDPCommands field reads
 * as Up and an unset ECommandRequest field reads as BeginParameterDOwnload.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    /// <summary>
    /// 0x21, 0x7F and 0x10 also appear in ECommandResponse, so a raw byte casts cleanly to either
    /// enum. Which one applies has to be known before decoding.
    /// </summary>
    public enum ECommandRequest : byte
    {
        PDPVersionIdentification                            = 0x21,
        BeginParameterDOwnload                              = 0x00,
        CommitParameterDownload                             = 0x01,
        GoToBootloader                                      = 0xD2,
        IsAlive                                             = 0x7F,
        DUT                                                 = 0x10,
    }

    /// <summary>
    /// This enum has no zero member, so default(ECommandResponse) prints as 0 rather than as a
    /// name. NACK 0xFE and ACK 0xFF sit at the top of the byte range.
    /// </summary>
    public enum ECommandResponse : byte
    {
        PDPVersionIdentification                            = 0x21,
        Authentify                                          = 0xE6,
        IsAlive                                             = 0x7F,
        NACK                                                = 0xFE,
        ACK                                                 = 0xFF,
        DUT                                                 = 0x10,
    }

    public enum EDisplayInformation : byte
    {
        /// <summary>
        /// The three severity codes count down from 0xFE, while the other kinds sit between 0x10
        /// and 0x30. No member is zero.
        /// </summary>
        CriticalError                                       = 0xFE,
        Error_                                              = 0xFD,
        Warning                                             = 0xFC,

        Information                                         = 0x10,
        State                                               = 0x30,
        Menu                                                = 0x20
    }

    public enum ESystemStateDynamicMotionSystemDisplay : byte
    {
        Not_Init                                            = 0x00,
        Reset                                               = 0x01,
        NormOP                                              = 0x02
    }

    /// <summary>
    /// Bit 0 separates the one-decimal forms and bit 3 separates the inch forms: 0x00, 0x01, 0x08,
    /// 0x09.
    /// </summary>
    public enum EDisplayFormat : byte
    {
        Centimeters                                         = 0x00,
        Centimeters1Deci                                    = 0x01,
        Inches                                              = 0x08,
        Inches1Deci                                         = 0x09
    }

    public enum EPDPCommands : byte
    {
        /// <summary>
        /// DebugCMD 0xFF is listed first but is the highest code. The table is not sorted by value
        /// and has gaps; for example, 0x05 to 0x07 are undefined.
        /// </summary>
        DebugCMD                                            = 0xFF,

        Up                                                  = 0x00,
        Down                                                = 0x01,
        MoveToMemPos                                        = 0x02,
        MoveToHeight                                        = 0x03,
        MoveToPercentage                                    = 0x04,
        AnyOrInvalidKey                                     = 0x08,

        SavePositionAsMemPos                                = 0x10,
        SaveAbitraryPositionAsMemPos                        = 0x11,
        S_Functions                                         = 0x12,

        ContainerShelfStop                                  = 0x13,

        HeatingX                                            = 0x30,

        DisplayHeight                                       = 0x60,
        DisplayInformation                                  = 0x61,
        DispalySignal                                       = 0x62,

        /// <summary>
        /// 0xE0 through 0xE6 are consecutive, and Authentify 0xE6 has the same value as
        /// ECommandResponse.Authentify.
        /// </summary>
        IDReadRequest                                       = 0xE0,
        AddressReadWriteRequest1                            = 0xE1,
        AddressReadWriteRequest2                            = 0xE2,
        ReadDataResponse                                    = 0xE3,
        WriteData                                           = 0xE4,
        ReadWriteStatusResponse                             = 0xE5,
        Authentify                                          = 0xE6,

        CommandRequest                                      = 0xEE,
        CommandResponse                                     = 0xEF
    }

    public enum ETransmissionType : byte
    {
        StandardTransmission                                = 0x00,
        RepeatedTransmissionRequest                         = 0x01
    }

    public enum ES_Functions : byte
    {
        S_Key                                               = 0x00,
        EnterMenu                                           = 0x01,
        ExecuteMenu                                         = 0x02
    }

    public enum EPositionRepresents : byte
    {
        CurrentHeight                                       = 0x00,
        AbitraryHeight                                      = 0x01
    }

    /// <summary>
    /// Values 0 and 1 name neither container nor shelf. From 2 up, each pair puts the container
    /// form on the even value and the shelf form on the odd one.
    /// </summary>
    public enum EContainerShelfStop : byte
    {
        Set_CBDecide                                        = 0x00,
        Clear_CBDecide                                      = 0x01,
        SetActHeightAsContainer                             = 0x02,
        SetActHeightAsShelf                                 = 0x03,
        SetHeightXAsContainer                               = 0x04,
        SetHeightXAsShelf                                   = 0x05,
        ClearContainer                                      = 0x06,
        ClearShelf                                          = 0x07
    }

    public enum EInputState : byte
    {
        CurrentUserInput                                    = 0x00,
        ReplayOfLastInput                                   = 0x01
    }

    /// <summary>
    /// Members without a value count on from the previous one: Pressed 0, Hold 1, Hovered 2,
    /// PendingMulti 3. Singel then restarts at 8, so Double_ is 9, Triple 10 and Release 11.
    /// </summary>
    public enum EState: byte
    {
        Pressed = 0x00,
        Hold,
        Hovered,
        PendingMulti,
        Singel = 0x08,
        Double_,
        Triple,
        Release
    }
}
