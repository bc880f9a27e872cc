/*
 * Declares the command set of a DORTERIO virtual handset on top of IVirtualHandset. It covers
 * movement, memory positions, container and shelf stops, heating, massage, light, menu access and
 * raw button sends, plus a settable display digit count and a serial-protocol flag. Defaults of 0
 * let callers leave out the motor group or the memory slot. EMoveDirection, declared at the end in
 * the nested DataTypes namespace, is the argument type of one automatic-move overload.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.VirtualHandset.DataTypes;
using GarroVik.Communication.VirtualHandset.DORTERIO.DataTypes;

namespace GarroVik.Communication.VirtualHandset.DORTERIO
{
    /// <summary>
    /// Handset commands for the DORTERIO protocol. Every send returns an SCommunicationError instead of
    /// throwing, so callers must check the result.
    /// </summary>
    public interface ILDPVirtualHandset : IVirtualHandset
    {
        int DisplayDigits { get; set; }
        bool ProtocolSerial { get; }

        /// <summary>
        /// The int-indexed moves target one motor group, 0 when omitted. The MotGrpComb variants
        /// below take an EMotorGroups value instead.
        /// </summary>
        SCommunicationError SendMoveUpCmd(int iMotorGroup = 0);

        SCommunicationError SendMoveDownCmd(int iMotorGroup = 0);

        SCommunicationError SendMoveMotGrpCombUpCmd(EMotorGroups enMotorGroups);
        SCommunicationError SendMoveMotGrpCombDownCmd(EMotorGroups enMotorGroups);
        SCommunicationError SendMoveToMemoPos(int iMemoPos = 0);

        SCommunicationError SendMoveToMemoPosDoubleClick(int iMemoPos = 0);
        SCommunicationError SendMoveToMemoPosAutomatic(int iMemoPos = 0);

        /// <summary>
        /// Positions are short, so pulse targets range from -32768 to 32767, and an int argument
        /// needs an explicit cast.
        /// </summary>
        SCommunicationError SendMoveToPosition(short iPositionInPulses, int iMotorGroup = 0);
        SCommunicationError SendMoveToPositionDoubleClick(short iPositionInPulses, int iMotorGroup = 0);
        /// <summary>
        /// A direction value picks this overload, and a short position picks the next one.
        /// </summary>
        SCommunicationError SendMoveToPositionAutomatic(EMoveDirection oDirection, int iMotorGroup = 0);
        SCommunicationError SendMoveToPositionAutomatic(short iPositionInPulses, int iMotorGroup = 0);

        SCommunicationError SendSaveMemoCmd(int iMemoNumber = 0);

        /// <summary>
        /// The memory number has no default here, unlike SendSaveMemoCmd, so it must always be
        /// passed; only the motor group falls back to 0.
        /// </summary>
        SCommunicationError SendSetMemoPosition(short iPositionInPulses, int iMemoNumber, int iMotorGroup = 0);

        /// <summary>
        /// The flag defaults to true, so a call with no arguments passes true for motor group 0.
        /// </summary>
        SCommunicationError SendSetContainerShelfStop(bool bSetContainerShelfStop = true, int iMotorGroup = 0);
        SCommunicationError SendSetContainerShelfStopToPosition(short iPositionInPulses, bool bSetContainerShelfStop = true, int iMotorGroup = 0);

        SCommunicationError SendForceDisplayUpdate();

        SCommunicationError SendMultiButtons(byte[] bSend);

        SCommunicationError SendSKey();

        SCommunicationError SendSKeyLong();

        SCommunicationError SendStopMovement();

        SCommunicationError SendMoveToPositionSimplicityDoubleClick(short sMoveToHead, short sMoveToLeg);

        SCommunicationError SendHeatingChannelOff(int iHeatingChannel);

        SCommunicationError SendHeatingChannelStart(int iHeatingChannel, byte bIntensity);

        SCommunicationError SendHeatAllOff();

        SCommunicationError SendMassageIntensity(int iMassageChannel, byte bIntensity);

        SCommunicationError SendMassageAllOff();

        SCommunicationError SendMassageProgramStartPeriod(int iMassageChannel, byte bPeriodDuration);

        SCommunicationError SendMassageProgramStartPeriodLiberty(int iMassageChannel, byte bPeriodDuration);

        SCommunicationError SendS0Command();

        SCommunicationError SendForceResetMovement();

        SCommunicationError SendLightOn();

        SCommunicationError SendLightOff();       

        SCommunicationError SendDirectMenuAcces(byte bMenuLevel, byte bMenuItem);

        SCommunicationError SendMBUp(int iMotGrp);
        SCommunicationError SendMBDown(int iMotGrp);

        SCommunicationError SendMBMemPos(int iMemPos);
    }

    namespace DataTypes
    {
        /// <summary>
        /// The enum sits in a nested DataTypes namespace, so its full name ends in
        /// DORTERIO.DataTypes.EMoveDirection and the using at the top brings it in. UPWARDS is 0
        /// and DOWNWARDS is 1.
        /// </summary>
        public enum EMoveDirection
        {
            UPWARDS,
            DOWNWARDS
        }
    }
}
