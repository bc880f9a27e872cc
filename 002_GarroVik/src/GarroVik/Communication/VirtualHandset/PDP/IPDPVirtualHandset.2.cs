/*
 * Declares the send operations of a PDP handset. Each takes speed, motor-group mask and button
 * flags as needed and returns an SCommunicationError. Two Parse overloads go from raw PDP bytes to
 * an object and from a command object to bytes.
 */
using GarroVik.Communication.Base.DataTypes;

using GarroVik.Communication.VirtualHandset.DataTypes;

namespace GarroVik.Communication.VirtualHandset.PDP
{
    using System;

    public interface IPDPVirtualHandset : IVirtualHandset
    {
        SCommunicationError SendUp(byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton, bool bSingle);
        SCommunicationError SendDown(byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton, bool bSingle);
        SCommunicationError SendMoveToMemPos(byte bMemPos, byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton, bool bSingle);
        /// <summary>
        /// The two overloads differ only in the first parameter type. A constant such as 50 fits
        /// both byte and short, and C# prefers byte, so SendMoveToX(50, ...) picks the percentage
        /// form. A value of 300 fits only short and picks the height form.
        /// </summary>
        SCommunicationError SendMoveToX(short iHeight, byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton);
        SCommunicationError SendMoveToX(byte bPercentageOfHeight, byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton);

        SCommunicationError SendAnyKey();

        SCommunicationError SendSaveActualPosAsMemPos(byte bMemPos, EMotorGroups enMotGrpMask);

        SCommunicationError SendSaveAbitraryPosAsMemPos(byte bMemPos, short iHeight, EMotorGroups enMotGrpMask);

        SCommunicationError SendSKey(bool bSingle);

        SCommunicationError SendEnterSMenu();

        /// <summary>
        /// Layers 1 and 2 default to 0xFF, so a call that passes only bLayer0 sends 0xFF for the
        /// other two.
        /// </summary>
        SCommunicationError SendExecuteSMenu(byte bLayer0, byte bLayer1 = 0xFF, byte bLayer2 = 0xFF);

        SCommunicationError SendSetContainerOrShelf(EMotorGroups enMotGrpMask);

        SCommunicationError SendClearContainerOrShelf(EMotorGroups enMotGrpMask);

        SCommunicationError SendSetActualPositionContainer(EMotorGroups enMotGrpMask);

        SCommunicationError SendSetActualPositionShelf(EMotorGroups enMotGrpMask);

        SCommunicationError SendSetContainer(short iHeight, EMotorGroups enMotGrpMask);

        SCommunicationError SendSetShelf(short iHeight, EMotorGroups enMotGrpMask);

        SCommunicationError SendClearContainer(EMotorGroups enMotGrpMask);

        SCommunicationError SendClearShelf(EMotorGroups enMotGrpMask);

        /// <summary>
        /// The result is typed Object, so callers must cast or type-test it.
        /// </summary>
        Object Parse(Byte[] aPDPData);

        Byte[] Parse(IPDPCommand PDPObject);
    }
}
