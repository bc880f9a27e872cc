using GarroVik.Communication.VirtualHandset;
using GarroVik.Communication.VirtualHandset.DataTypes;
using GarroVik.Communication.VirtualHandset.PDP.DataTypes;
using GarroVik.Communication.Base.DataTypes;


namespace GarroVik.Communication.VirtualHandset.PDP
{
    /// <summary>
    /// PDP handset commands. Speed is passed as a byte and motor groups as an EMotorGroups mask,
    /// and every command returns an SCommunicationError.
    /// </summary>
    public interface IPDPVirtualHandset : IVirtualHandset
    {
        /// <summary>
        /// Sends a manual up command with a desired speed to the device
        /// </summary>
        SCommunicationError SendUp(byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton, bool bSingle);

        /// <summary>
        /// Sends a manual down command with a desired speed to the device 
        /// </summary>
        SCommunicationError SendDown(byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton, bool bSingle);

        /// <summary>
        /// Sends a move to mempos command to the device 
        /// </summary>
        SCommunicationError SendMoveToMemPos(byte bMemPos, byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton, bool bSingle);

        /// <summary>
        /// Sends a move to mempos command relative to the absolute transition height
        /// </summary>
        SCommunicationError SendMoveToX(short iHeight, byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton);

        /// <summary>
        /// Sends a move to mempos command relative to the percentage of the transition height
        /// </summary>
        SCommunicationError SendMoveToX(byte bPercentageOfHeight, byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton);

        /// <summary>
        /// Sends a special command to stop a moving motion instead of releasing the UP or DOWN keys
        /// </summary>
        SCommunicationError SendAnyKey();

        /// <summary>
        /// Sets the actual position of the respective motor group relatively to that group's memo position
        /// </summary>
        SCommunicationError SendSaveActualPosAsMemPos(byte bMemPos, EMotorGroups enMotGrpMask);

        /// <summary>
        /// Sets the actual position of the respective motor group relatively to that group's memo position
        /// </summary>
        SCommunicationError SendSaveAbitraryPosAsMemPos(byte bMemPos, short iHeight, EMotorGroups enMotGrpMask);

        /// <summary>
        /// Sends a special command to reach the lowest position
        /// </summary>
        SCommunicationError SendSKey(bool bSingle);

        /// <summary>
        /// Sends a special command to enter the S-Key Menu
        /// </summary>
        SCommunicationError SendEnterSMenu();

        /// <summary>
        /// Sends a special command to execute the selected (and already highlighted) S-Menu point 
        /// </summary>
        SCommunicationError SendExecuteSMenu(byte bLayer0, byte bLayer1 = 0xFF, byte bLayer2 =0xFF);

        /// <summary>
        /// Sets the container or shelf True refering to the actual position of the motor group
        /// </summary>
        SCommunicationError SendSetContainerOrShelf(EMotorGroups enMotGrpMask);

        /// <summary>
        /// Clears the container or shelf True at the actual position of the motor group
        /// </summary>
        SCommunicationError SendClearContainerOrShelf(EMotorGroups enMotGrpMask);

        /// <summary>
        /// Sets the actual position of the respective motor group relatively as a container position
        /// </summary>
        SCommunicationError SendSetActualPositionContainer(EMotorGroups enMotGrpMask);

        /// <summary>
        /// Sets the actual position of the respective motor group relatively as a shelf position
        /// </summary>
        SCommunicationError SendSetActualPositionShelf(EMotorGroups enMotGrpMask);

        /// <summary>
        /// Sets the respective motor group relatively to the absolute transition height as a container position
        /// </summary>
        SCommunicationError SendSetContainer(short iHeight, EMotorGroups enMotGrpMask);

        /// <summary>
        /// Sets the respective motor group relatively to the absolute transition height as a shelf position
        /// </summary>
        SCommunicationError SendSetShelf(short iHeight, EMotorGroups enMotGrpMask);

        /// <summary>
        /// Clears the container True at the respective motor groups height
        /// </summary>
        SCommunicationError SendClearContainer(EMotorGroups enMotGrpMask);

        /// <summary>
        /// Clears the shelf True at the respective motor groups height
        /// </summary>
        SCommunicationError SendClearShelf(EMotorGroups enMotGrpMask);

        /// <summary>
        /// Parse a received raw package of data into a PDP object, this is needed to construct ("unpack") object members out of the raw byte buffer received as it provides a mirrored context of object and protocol doubling memory, could also be done with a union in C or C++     
        /// </summary>
        object Parse(byte[] aPDPData);

        /// <summary>
        /// Reverse parse a PDP object into a raw package of data, to prepare all object data in a bytebuffer ready to transport it over the communication line, this is needed to pack object members into the single raw byte buffer that can be transmitted as it provides a mirrored context of object and protocol doubling memory, could also be done with a union in C or C++ 
        /// </summary>
        byte[] Parse(IPDPCommand PDPObject);
    }
}
