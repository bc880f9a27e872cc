using System;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.Base.CB
{
    /// <summary>
    /// Single parameters of an XCP box: the user commands READ/WRITE/COMMIT_SINGLE_PARAMETER
    /// ([cmd][parameter ID, two bytes, high first][data]; the commit carries XSAVE and the
    /// sub command of the parameter type, the box answers with its commit result). The LOGICdrive
    /// CAN box keeps its own copy (LOGICdrive unlock, commit retries), the DMS LIN boxes read factory
    /// parameters from their factory image.
    /// </summary>
    public partial class ControlBoxXCP
    {
        protected byte[] CMD_PARAMETER_XSAVE = new byte[] { 0x00, 0xD2 };
        protected byte[] CMD_XSAVE_SUBCMD_APPLICATION_PARAMETER = new byte[] { 0x00, 0x00, 0x00, 0x0B };
        protected byte[] CMD_XSAVE_SUBCMD_ADATIVE_PARAMETER = new byte[] { 0x00, 0x00, 0x00, 0x03 };
        protected byte[] CMD_XSAVE_SUBCMD_FACTORY_PARAMETER = new byte[] { 0x00, 0x00, 0x00, 0x0A };
        protected byte[] CMD_XSAVE_SUBCMD_APPLICATION_AND_FACTORY_PARAMETER = new byte[] { 0x00, 0x00, 0x00, 0x01 };

        private static byte[] SingleParameterCommand(byte[] aCommand, int iParameterID, byte[] aData)
        {
            byte[] aSend = new byte[aCommand.Length + 2 + aData.Length];
            Array.Copy(aCommand, aSend, aCommand.Length);
            aSend[aCommand.Length] = (byte)(iParameterID >> 8);
            aSend[aCommand.Length + 1] = (byte)iParameterID;
            Array.Copy(aData, 0, aSend, aCommand.Length + 2, aData.Length);
            return aSend;
        }

        /// <summary>The first read of a series unlocks the parameters.</summary>
        public override SCommunicationError Read(EParameterTypes EParameterType, int iParameterID, out byte[] aReadData, int iBytesToRead, bool bFirstRead)
        {
            aReadData = new byte[iBytesToRead];
            SCommunicationError oError = bFirstRead ? UnlockProtectedRessource(ERESOURCE.CalibrationAndPaging) : new SCommunicationError(ECommunicationError.OK);
            if (oError.IsError) return oError;
            oError = XCPUserCommand(SingleParameterCommand(CMD_USER_COMMAND_READ_SINGLE_PARAMETER, iParameterID, new byte[0]), out byte[] aAnswer, iBytesToRead);
            Array.Copy(aAnswer, aReadData, Math.Min(aAnswer.Length, iBytesToRead));
            return oError;
        }

        /// <summary>The first write of a series unlocks the parameters.</summary>
        public override SCommunicationError Write(EParameterTypes EParameterType, int iParameterID, byte[] aWriteData, bool bFirstWrite)
        {
            SCommunicationError oError = bFirstWrite ? UnlockProtectedRessource(ERESOURCE.CalibrationAndPaging) : new SCommunicationError(ECommunicationError.OK);
            if (oError.IsError) return oError;
            return XCPUserCommand(SingleParameterCommand(CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER, iParameterID, aWriteData));
        }

        /// <summary>Commits the written single parameters of each type given (global, factory, adaptive, in that order).</summary>
        public override SCommunicationError SingleParameterCommit(EParameterTypes EParameterType, out EXCPCommitErrors oCommitError)
        {
            oCommitError = EXCPCommitErrors.NONE;
            SCommunicationError oError = new SCommunicationError(ECommunicationError.ArgumentInvalid);
            foreach (var oType in new[] { (EParameterTypes.PARAMETER_GLOBAL, CMD_XSAVE_SUBCMD_APPLICATION_PARAMETER), (EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, CMD_XSAVE_SUBCMD_FACTORY_PARAMETER), (EParameterTypes.PARAMETER_ADAPTIVE, CMD_XSAVE_SUBCMD_ADATIVE_PARAMETER) })
            {
                if ((EParameterType & oType.Item1) != oType.Item1) continue;
                byte[] aSend = new byte[CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length + CMD_PARAMETER_XSAVE.Length + oType.Item2.Length];
                Array.Copy(CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER, aSend, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length);
                Array.Copy(CMD_PARAMETER_XSAVE, 0, aSend, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length, CMD_PARAMETER_XSAVE.Length);
                Array.Copy(oType.Item2, 0, aSend, aSend.Length - oType.Item2.Length, oType.Item2.Length);
                oError = ParameterCommitBase(aSend, false, out oCommitError);
                if (oError.IsError) return oError;
            }
            return oError;
        }
    }
}
