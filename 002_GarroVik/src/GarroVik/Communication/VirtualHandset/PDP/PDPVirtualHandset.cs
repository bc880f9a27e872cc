/*
 * Abstract base for PDP virtual handsets. Each Send method builds a command packet and passes it
 * to the abstract SendHandsetCommand, which a transport subclass implements, as it does Connect,
 * Disconnect, SendRAW and both Parse methods. Packets are built in two ways: typed PDP.DataTypes
 * command objects whose RawPackage supplies the bytes, or six-byte 0x13 templates held in
 * protected fields and patched in place before sending. ParseRaw goes the other way, turning a
 * received packet into a typed command object by its first byte. Movement methods turn their
 * button flags into one EState: release takes priority over single, which takes priority over
 * hold.
 */
using System;
using System.Collections.Concurrent;
using GarroVik.Communication.Base;
using GarroVik.Communication.CAN.Base;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using de.lorrezo.LIN.Devices;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.VirtualHandset.DataTypes;

namespace GarroVik.Communication.VirtualHandset.PDP
{
    public abstract class PDPVirtualHandset : IPDPVirtualHandset
    {
        #region ByteArrayCommands

        //CMD's reverse engineered, no further description known
        /// <summary>
        /// [ 0x13 0x00 0x00 0x00 0x00 0xXX ] XX: enMotGrpMask, Cmd sent by handset on enter set menu
        /// </summary>
        protected byte[] CMD_SetContainerOrShelf = { 0x13, 0x00, 0x00, 0x00, 0x00, 0x00 };
        /// <summary>
        /// [ 0x13 0x01 0x00 0x00 0x00 0xXX ] XX: enMotGrpMask
        /// </summary>
        protected byte[] CMD_ClearContainerOrShelf = { 0x13, 0x01, 0x00, 0x00, 0x00, 0x00 };

        /// <summary>
        /// [ 0x13 0x02 0x00 0x00 0x00 0xXX ] XX: enMotGrpMask, Cmd sent by handset after SetContainerOrShelf, ClearContainerOrShelf (after returning to normal menu)
        /// </summary>
        protected byte[] CMD_SetActualPositionContainer = { 0x13, 0x02, 0x00, 0x00, 0x00, 0x00 };
        /// <summary>
        /// [ 0x13 0x03 0x00 0x00 0x00 0xXX ] XX: enMotGrpMask
        /// </summary>
        protected byte[] CMD_SetActualPositionShelf = { 0x13, 0x03, 0x00, 0x00, 0x00, 0x00 };

        /// <summary>
        /// [ 0x13 0x04 0xHH 0xLL 0x00 0xXX ] HH: SetContainerHeight (upper byte), LL: (lower byte), XX: enMotGrpMask
        /// </summary>
        protected byte[] CMD_SetContainer = { 0x13, 0x04, 0x00, 0x00, 0x00, 0x00 };
        /// <summary>
        /// [ 0x13 0x05 0xHH 0xLL 0x00 0xXX ] HH: SetShelfHeight (upper byte), LL: (lower byte), XX: enMotGrpMask
        /// </summary>
        protected byte[] CMD_SetShelf = { 0x13, 0x05, 0x00, 0x00, 0x00, 0x00 };

        /// <summary>
        /// [ 0x13 0x06 0x00 0x00 0x00 0xXX ] XX: enMotGrpMask, Cmd sent by handset after SetContainer, ClearContainer (after exit to normal menu)
        /// </summary>
        protected byte[] CMD_ClearContainer = { 0x13, 0x06, 0x00, 0x00, 0x00, 0x00 };
        /// <summary>
        /// [ 0x13 0x07 0x00 0x00 0x00 0xXX ] XX: enMotGrpMask
        /// </summary>
        protected byte[] CMD_ClearShelf = { 0x13, 0x07, 0x00, 0x00, 0x00, 0x00 };

        #endregion ByteArrayCommands


        // ####################################################################################################
        // PublicMethods
        // ####################################################################################################  
        #region PublicMethods
        public PDPVirtualHandset()
        {
        }

        #region IVirtualHandset

        /// <summary>
        /// Every Send method routes its bytes through SendHandsetCommand, so the subclass alone
        /// decides how packets are framed and transported.
        /// </summary>
        public abstract SCommunicationError Connect(string ComPort);
        public abstract SCommunicationError Disconnect();
        public abstract SCommunicationError SendHandsetCommand(byte[] aData);

        #endregion
        #region IPDPVirtualHandset

        /// <summary>
        /// Example: bReleaseButton=false with bSingle=true gives Singel; bReleaseButton=true gives
        /// Release whatever bSingle is; both false gives Hold.
        /// </summary>
        public SCommunicationError SendUp(byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton, bool bSingle)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;

            PDP.DataTypes.EState lState = bReleaseButton ? PDP.DataTypes.EState.Release : bSingle ? PDP.DataTypes.EState.Singel : PDP.DataTypes.EState.Hold;

            PDP.DataTypes.Up objCmd;
            objCmd = new PDP.DataTypes.Up(bSpeed, lState, PDP.DataTypes.EInputState.Normal, enMotGrpMask);
            bCmd = objCmd.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        /// <summary>
        /// Same state mapping and flow as SendUp, using a Down packet.
        /// </summary>
        public SCommunicationError SendDown(byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton, bool bSingle)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;

            PDP.DataTypes.EState lState = bReleaseButton ? PDP.DataTypes.EState.Release : bSingle ? PDP.DataTypes.EState.Singel : PDP.DataTypes.EState.Hold;

            PDP.DataTypes.Down objCmd;
            objCmd = new PDP.DataTypes.Down(bSpeed, lState, PDP.DataTypes.EInputState.Normal, enMotGrpMask);
            bCmd = objCmd.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        /// <summary>
        /// Same state mapping as SendUp; the memory slot number goes into the packet along with
        /// speed and motor groups.
        /// </summary>
        public SCommunicationError SendMoveToMemPos(byte bMemPos, byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton, bool bSingle)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;

            PDP.DataTypes.EState lState = bReleaseButton ? PDP.DataTypes.EState.Release : bSingle ? PDP.DataTypes.EState.Singel : PDP.DataTypes.EState.Hold;

            PDP.DataTypes.MoveToMemPos objCmd;
            objCmd = new PDP.DataTypes.MoveToMemPos(bMemPos, bSpeed, lState, PDP.DataTypes.EInputState.Normal, enMotGrpMask);
            bCmd = objCmd.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        /// <summary>
        /// No single-press option: the state is Release or Hold only. Because the byte overload
        /// below is a better match for small integer constants, SendMoveToX(500, ...) reaches this
        /// height overload, but SendMoveToX(50, ...) picks the percentage overload unless 50 is
        /// cast to short.
        /// </summary>
        public SCommunicationError SendMoveToX(short iHeight, byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;

            PDP.DataTypes.EState lState = bReleaseButton ? PDP.DataTypes.EState.Release : PDP.DataTypes.EState.Hold;

            PDP.DataTypes.MoveToHeight objCmd;
            objCmd = new PDP.DataTypes.MoveToHeight(iHeight, bSpeed, lState, PDP.DataTypes.EInputState.Normal, enMotGrpMask);
            bCmd = objCmd.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        /// <summary>
        /// The state is fixed to Singel; bReleaseButton does not change the packet.
        /// </summary>
        public SCommunicationError SendMoveToX(byte bPercentageOfHeight, byte bSpeed, EMotorGroups enMotGrpMask, bool bReleaseButton)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;

            PDP.DataTypes.MoveToPercentage objCmd;
            objCmd = new PDP.DataTypes.MoveToPercentage(bPercentageOfHeight, bSpeed, PDP.DataTypes.EState.Singel, PDP.DataTypes.EInputState.Normal, enMotGrpMask);
            bCmd = objCmd.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendAnyKey()
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;

            // Takes no parameters; the command object supplies its own contents.
            PDP.DataTypes.AnyOrInvalidKey objCmd = new PDP.DataTypes.AnyOrInvalidKey();

            bCmd = objCmd.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendSaveActualPosAsMemPos(byte bMemPos, EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;

            PDP.DataTypes.SavePosAsMemPos CmdObj;

            // Saves the current position in slot bMemPos with a fixed Singel state.
            CmdObj = new PDP.DataTypes.SavePosAsMemPos(bMemPos, PDP.DataTypes.EState.Singel, PDP.DataTypes.EInputState.Normal, enMotGrpMask);
            bCmd = CmdObj.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendSaveAbitraryPosAsMemPos(byte bMemPos, short iHeight, EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;
            PDP.DataTypes.SaveAbitraryPosAsMemPos CmdObj;

            // Unlike SendSaveActualPosAsMemPos, the height is given by the caller rather than
            // taken from the current position.
            CmdObj = new PDP.DataTypes.SaveAbitraryPosAsMemPos(bMemPos, iHeight, PDP.DataTypes.EState.Singel, PDP.DataTypes.EInputState.Normal, enMotGrpMask);
            bCmd = CmdObj.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendSKey(bool bSingle)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;

            PDP.DataTypes.SFunctions CmdObj;

            // A non-single press maps to Pressed here, not to Hold as in the movement methods.
            PDP.DataTypes.EState lState = bSingle ? PDP.DataTypes.EState.Singel : PDP.DataTypes.EState.Pressed;

            CmdObj = new PDP.DataTypes.SFunctions(new PDP.DataTypes.SFunctions.SKey(lState, PDP.DataTypes.EInputState.Normal));

            bCmd = CmdObj.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendEnterSMenu()
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;
            PDP.DataTypes.SFunctions CmdObj;

            CmdObj = new PDP.DataTypes.SFunctions(new PDP.DataTypes.SFunctions.EnterMenu(0));

            bCmd = CmdObj.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }


        /// <summary>
        /// Layers 1 and 2 are passed as 0xFF when omitted, so SendExecuteSMenu(2) sends (2, 0xFF,
        /// 0xFF).
        /// </summary>
        public SCommunicationError SendExecuteSMenu(byte bLayer0, byte bLayer1 = 0xFF
        , byte bLayer2 = 0xFF)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd;

            PDP.DataTypes.SFunctions CmdObj;

            CmdObj = new PDP.DataTypes.SFunctions(new PDP.DataTypes.SFunctions.ExecuteMenu(bLayer0, bLayer1, bLayer2));

            bCmd = CmdObj.RawPackage;
            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendSetContainerOrShelf(EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            // The assignment copies only the array reference, so the write below changes the field
            // itself. Later calls reuse that array, and each call rewrites every byte its command
            // varies.
            byte[] bCmd = CMD_SetContainerOrShelf;

            // Only the low byte of the mask is kept; a mask value of 0x103 is sent as 0x03.
            bCmd[5] = (byte)((int)enMotGrpMask & 0xFF);

            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendClearContainerOrShelf(EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd = CMD_ClearContainerOrShelf;

            // Same in-place patching of the shared template as SendSetContainerOrShelf.
            bCmd[5] = (byte)((int)enMotGrpMask & 0xFF);

            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendSetActualPositionContainer(EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd = CMD_SetActualPositionContainer;

            // Same in-place patching; only byte 5 varies for this command.
            bCmd[5] = (byte)((int)enMotGrpMask & 0xFF);

            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendSetActualPositionShelf(EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd = CMD_SetActualPositionShelf;

            // Same in-place patching; only byte 5 varies for this command.
            bCmd[5] = (byte)((int)enMotGrpMask & 0xFF);

            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendSetContainer(short iHeight, EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd = CMD_SetContainer;

            // The height is written big-endian into bytes 2 and 3. For example, 1000 (0x03E8)
            // gives 0x03 then 0xE8. A negative height such as -1 is promoted to int, and the masks
            // turn it into 0xFF and 0xFF.
            bCmd[2] = (byte)((iHeight & 0xFF00) >> 8);
            bCmd[3] = (byte)(iHeight & 0xFF);
            bCmd[5] = (byte)((int)enMotGrpMask & 0xFF);

            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendSetShelf(short iHeight, EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd = CMD_SetShelf;

            // The same big-endian split as SendSetContainer, written into the shelf template.
            bCmd[2] = (byte)((iHeight & 0xFF00) >> 8);
            bCmd[3] = (byte)(iHeight & 0xFF);
            bCmd[5] = (byte)((int)enMotGrpMask & 0xFF);

            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendClearContainer(EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd = CMD_ClearContainer;

            // Only byte 5 changes; bytes 2 and 3 stay zero in this template.
            bCmd[5] = (byte)((int)enMotGrpMask & 0xFF);

            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        public SCommunicationError SendClearShelf(EMotorGroups enMotGrpMask)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            byte[] bCmd = CMD_ClearShelf;

            // Same in-place patching of byte 5 on the shared template.
            bCmd[5] = (byte)((int)enMotGrpMask & 0xFF);

            lRetVal = this.SendHandsetCommand(bCmd);

            return lRetVal;
        }

        //-------------------------------------------------------------------------
        /// <summary>
        /// Parst den im Parameter übergebenen Datenstring und tut etwas
        /// </summary>
        /// <param name="aData">CommandID followed by Payload bytes</param>
        /// <returns></returns>
        public abstract Object Parse(byte[] aData);

        /// <summary>
        /// Uses the fully qualified PDP object to parse it into a byte array
        /// </summary>
        /// <param name="PDPObject"></param>
        /// <returns></returns>
        public abstract byte[] Parse(IPDPCommand PDPObject);

        //-------------------------------------------------------------------------
        /// <summary>
        /// Sendet Raw Data
        /// </summary>
        /// <param name="aPID"></param>
        /// <param name="aData"></param>
        /// <returns></returns>
        public abstract SCommunicationError SendRAW(byte[] aPID, byte[] aData);

        #endregion IPDPVirtualHandset


        /// <summary>
        /// Returns either a typed command object or a string describing the problem. Callers must
        /// check the type of the result, because nothing is thrown for bad input.
        /// </summary>
        public static Object ParseRaw(byte[] aData)
        {
            // The null test comes first, so Length is never read on null. Any packet of at least 6
            // bytes goes on to the switch.
            if (aData == null || aData.Length < 6)
            {
                return "Min. 6 bytes required!";
            }
            else
            {
                // The first byte selects the command type. Codes missing from this switch,
                // including 0x13 used by the container and shelf templates above, fall through to
                // the unknown-command text.
                switch (aData[0])
                {
                    case 0x00:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.Up(aData);
                    case 0x01:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.Down(aData);
                    case 0x02:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.MoveToMemPos(aData);
                    case 0x03:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.MoveToHeight(aData);
                    case 0x04:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.MoveToPercentage(aData);
                    case 0x08:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.AnyOrInvalidKey(aData);
                    case 0x10:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.SavePosAsMemPos(aData);
                    case 0x11:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.SaveAbitraryPosAsMemPos(aData);
                    case 0x12:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.SFunctions(aData);
                    case 0x60:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.DisplayHeight(aData);
                    case 0x61:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.DisplayInfo(aData);
                    case 0xFF:
                        return new GarroVik.Communication.VirtualHandset.PDP.DataTypes.DebugCmd(aData);
                    default:
                        // The code is shown as two uppercase hex digits, so 0x13 gives "Unknown or
                        // not supported Command! (13)".
                        return "Unknown or not supported Command! (" + aData[0].ToString("X2") + ")";
                }
            }
        }

        #endregion PublicMethods
    }
}
