using GarroVik.Communication.VirtualHandset;
using GarroVik.Communication.VirtualHandset.DataTypes;
using GarroVik.Communication.VirtualHandset.DORTERIO.DataTypes;
using GarroVik.Communication.VirtualHandset.PDP;
using GarroVik.Communication.VirtualHandset.PDP.DataTypes;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.VirtualHandset.DORTERIO
{
    /// <summary>
    /// DORTERIO handset commands. Every command reports its outcome as an SCommunicationError value.
    /// </summary>
    public interface ILDPVirtualHandset : IVirtualHandset
    {
        #region General

        int DisplayDigits
        {
            get;
            set;
        }

        bool ProtocolSerial
        {
            get;
        }
        #endregion

        /// <summary>
        /// iMotorGroup defaults to 0, so a call without arguments addresses motor group 0.
        /// </summary>
        SCommunicationError SendMoveUpCmd(int iMotorGroup = 0);

        SCommunicationError SendMoveDownCmd(int iMotorGroup = 0);

        /// <summary>
        /// Addresses motor groups through an EMotorGroups value instead of the single int index
        /// used by the plain up and down commands.
        /// </summary>
        SCommunicationError SendMoveMotGrpCombUpCmd(EMotorGroups enMotorGroups);

        SCommunicationError SendMoveMotGrpCombDownCmd(EMotorGroups enMotorGroups);

        /// <summary>
        /// iMemoPos defaults to 0. The plain, DoubleClick and Automatic variants all take the same
        /// memo index.
        /// </summary>
        SCommunicationError SendMoveToMemoPos(int iMemoPos = 0);

        SCommunicationError SendMoveToMemoPosDoubleClick(int iMemoPos = 0);

        SCommunicationError SendMoveToMemoPosAutomatic(int iMemoPos = 0);

        /// <summary>
        /// Target positions are pulses held in a short, so they are limited to -32768..32767.
        /// </summary>
        SCommunicationError SendMoveToPosition(short iPositionInPulses, int iMotorGroup = 0);

        SCommunicationError SendMoveToPositionDoubleClick(short iPositionInPulses, int iMotorGroup = 0);

        /// <summary>
        /// Overloads are chosen by argument type: an EMoveDirection argument selects this one, and
        /// a short selects the pulse-target overload below.
        /// </summary>
        SCommunicationError SendMoveToPositionAutomatic(EMoveDirection oDirection, int iMotorGroup = 0);

        SCommunicationError SendMoveToPositionAutomatic(short iPositionInPulses, int iMotorGroup = 0);

        SCommunicationError SendSaveMemoCmd(int iMemoNumber = 0);

        /// <summary>
        /// iMemoNumber has no default here, unlike in SendSaveMemoCmd, so it must always be given
        /// before the optional motor group.
        /// </summary>
        SCommunicationError SendSetMemoPosition(short iPositionInPulses, int iMemoNumber, int iMotorGroup = 0);

        /// <summary>
        /// Both arguments are optional, so a bare call passes true and motor group 0.
        /// </summary>
        SCommunicationError SendSetContainerShelfStop(bool bSetContainerShelfStop = true, int iMotorGroup = 0);

        SCommunicationError SendSetContainerShelfStopToPosition(short iPositionInPulses, bool bSetContainerShelfStop = true, int iMotorGroup = 0);

        SCommunicationError SendForceDisplayUpdate();

        /// <summary>
        /// Sends all to the device marked buttons TOGETHER in one package. Can only be used with the very latest(!) controlbox firmware.
        /// </summary>
        SCommunicationError SendMultiButtons(byte[] bSend);

        /// <summary>
        /// Simulates a single click of the Haus-F key. 
        /// </summary>
        SCommunicationError SendSKey();

        /// <summary>
        /// Simulates a long hold of the Haus-F key
        /// </summary>
        SCommunicationError SendSKeyLong();

        /// <summary>
        /// Stops the motor group that moves currently, and does not have to have an itnerupt hold
        /// </summary>
        SCommunicationError SendStopMovement();

        /// <summary>
        /// Parallel sliding moves the Head section and Leg up or down.
        /// </summary>
        /// <param name="sMoveToHead">Move to coordinate value/position if the head section.</param>
        /// <param name="sMoveToLeg">Move to coordinate value/position if the leg section.</param>
        SCommunicationError SendMoveToPositionSimplicityDoubleClick(short sMoveToHead, short sMoveToLeg);

        /// <summary>
        /// Turns the selected channel Off
        /// </summary>
        SCommunicationError SendHeatingChannelOff(int iHeatingChannel);

        /// <summary>
        /// Selects the channel and given intensity for this heating on the level of the protocol handling
        /// </summary>
        SCommunicationError SendHeatingChannelStart(int iHeatingChannel, byte bIntensity);

        /// <summary>
        /// Clears all heating channels == turns heating off
        /// </summary>
        SCommunicationError SendHeatAllOff();

        /// <summary>
        /// Selects a specific massage channel and sets an intensity (set to 0 == off)
        /// </summary>
        SCommunicationError SendMassageIntensity(int iMassageChannel, byte bIntensity);

        /// <summary>
        /// Clears all massage channels == turns massage off
        /// </summary>
        SCommunicationError SendMassageAllOff();

        /// <summary>
        /// Selects (ready to run) a specific program for this channel to run, setting an intensity with the IntensityLevel command is referring to this program
        /// </summary>
        SCommunicationError SendMassageProgramStartPeriod(int iMassageChannel, byte bPeriodDuration);

        /// <summary>
        /// Special version for the liberty massage programs
        /// </summary>
        SCommunicationError SendMassageProgramStartPeriodLiberty(int iMassageChannel, byte bPeriodDuration);

        /// <summary>
        /// System state command
        /// </summary>
        SCommunicationError SendS0Command();

        /// <summary>
        /// Simulates the behavior of simplicity frame platform in case of falling below the minimum required supply voltage, performing a force reset.
        /// This timestamps the current movement task, to exceed the minimum movement task time length afterwards to catch up the unfinished movement.
        /// </summary>
        SCommunicationError SendForceResetMovement();

        /// <summary>
        /// Light control takes no channel or intensity, only on and off.
        /// </summary>
        SCommunicationError SendLightOn();

        SCommunicationError SendLightOff();

        /// <summary>
        /// Sends a menu directly to an access level
        /// </summary>
        SCommunicationError SendDirectMenuAcces(byte bMenuLevel, byte bMenuItem);

        #region Special PDP Macros

        /// <summary>
        /// Simulates a double click up command, with 1 sec separation between the clicks
        /// </summary>
        SCommunicationError SendMBUp(int iMotGrp);

        /// <summary>
        /// Simulates a double click dawn command, with 1 sec separation between the clicks
        /// </summary>
        SCommunicationError SendMBDown(int iMotGrp);

        /// <summary>
        /// Simulates a double click mem position
        /// </summary>
        SCommunicationError SendMBMemPos(int iMemPos);

        #endregion
    }
}
