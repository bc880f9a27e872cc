/*
 * Talks to a DMDinline controlbox over XCP on LIN. It reads and validates the factory parameter
 * image and identifies the drive's service address. ReadFactoryParameterImage follows the same
 * steps as the Dynamic Motion class, but it parses with FactoryParameterDMDInline while still
 * taking hardware info from FactoryParameterDMS for EDevice.DMDinline. IdentifyDrive without
 * arguments needs ControlboxVersionInfo.ServiceAddress to be filled first, because it forwards the
 * first address to the static overload. That overload sends one request frame and reads one reply
 * frame on the service PIDs.
 */
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.LIN.ParameterImage;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.Communication.LIN.CB
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class DynamicMotion2 : UnknownXCPOnLINControlbox
    {
        internal const string C_CONTROLBOX_IDENTIFIER = "DMDinline";

        /// <summary>
        /// The type strings and the variant suffix strings below are plain constants; nothing in
        /// this class combines them.
        /// </summary>
        internal const string C_CONTROLBOX_TYPE_DMDinline_GENERIC = "DMDinline-Generic";
        internal const string C_CONTROLBOX_TYPE_DMDinline_SingleStage = "DMDinline-S";
        internal const string C_CONTROLBOX_TYPE_DMDinline_DualStage = "DMDinline-D";
        internal const string C_CONTROLBOX_TYPE_DMDinline_DMG90 = "DMDinline-DMG90";
        internal const string C_CONTROLBOX_TYPE_DMDinline_LowVoltage12V_GENERIC = "DMDinline-LV-Generic";
        internal const string C_CONTROLBOX_TYPE_DMDinline_LowVoltage12V_SingleStage = "DMDinline-LV-S";
        internal const string C_CONTROLBOX_TYPE_DMDinline_LowVoltage12V_DualStage = "DMDinline-LV-D";

        internal const string C_CONTROLBOX_VARIANT_DMDinline_Regular = "-R";
        internal const string C_CONTROLBOX_VARIANT_DMDinline_HighSpeed = "-H";
        internal const string C_CONTROLBOX_VARIANT_DMDinline_LowCost = "-C";
        internal const string C_CONTROLBOX_VARIANT_DMDinline_NewBrake = "-L";
        internal const string C_CONTROLBOX_VARIANT_DMDinline_HighLoad = "-W";
        internal const string C_CONTROLBOX_VARIANT_DMDinline_ShortStroke = "-K";

        /// <summary>
        /// This is static rather than const, so both constructors read its value at run time when
        /// they pass it to the base.
        /// </summary>
        internal static EDevice C_CONTROLBOX_ENUM = EDevice.DMDinline;

        internal string C_CONTROLBOX_ALTERNATIVE_IDENTIFIER = "DMDinline";

        public DynamicMotion2(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }

        public DynamicMotion2(IPortWrapper oSerialInterfaceInstance, byte[] aSlaveAddress)
            : base(oSerialInterfaceInstance, aSlaveAddress, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }

        /// <summary>
        /// The image length comes either from the hardware info's fixed EPROM size or from a
        /// two-byte ReadID of MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM; a failed ReadID returns at
        /// once.
        /// </summary>
        protected override SCommunicationError ReadFactoryParameterImage(out IFactoryParameter oFactoryParameter)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            oFactoryParameter = new FactoryParameterDMDInline();

            HardwareInfo oHardware = FactoryParameterDMS.GetHardwareInfo(EDevice.DMDinline);

            int iImageSize = 0;
            if (oHardware.UseFixedEpromImageSize)
            {
                iImageSize = oHardware.MaxEpromImageSize;
            }
            else
            {
                byte[] aBuffer;
                oError = ReadID(
                    out aBuffer,
                    ECBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM,
                    2);
                if (oError.IsError)
                {
                    return oError;
                }
                // Little-endian: bytes 0x2C, 0x01 give 0x012C = 300 bytes to read.
                iImageSize = aBuffer[0] | (aBuffer[1] << 8);
            }

            byte[] aConfiguration = new byte[iImageSize];
            // On a failed read the error falls through to the final return, and oFactoryParameter
            // stays the empty instance from the start.
            oError = base.Read(EDataLocation.eLocMFS_NonSensitive, out aConfiguration, 0, iImageSize);

            if (!oError.IsError)
            {
                oFactoryParameter = new FactoryParameterDMDInline();

                Version oVersion = ControlboxVersionInfo.FactoryConfigVersion;
                // The header version check and the full parse must both pass. Either failure
                // returns CB_FC_CHECK_INVALID, while success returns NO_ERROR carrying the image
                // size.
                if (oFactoryParameter.GetMFTHeaderConfigVersion(aConfiguration, out oVersion))
                {
                    List<string> oIdentifierList;
                    Dictionary<int, decimal> oMotorDifferences;
                    if (oFactoryParameter.Parse(oVersion, aConfiguration, out oIdentifierList, out oMotorDifferences, false))
                    {
                        oError = new SCommunicationError(
                        ECommunicationError.NO_ERROR, iImageSize);
                    }
                    else
                    {
                        return new SCommunicationError(
                        ECommunicationError.CB_FC_CHECK_INVALID);
                    }
                }
                else
                {
                    return new SCommunicationError(
                        ECommunicationError.CB_FC_CHECK_INVALID);
                }
            }
            return oError;
        }


        /// <summary>
        /// Without a stored service address (null or empty), nothing is sent on the bus and
        /// DEVICE_PROPERTY_INVALID is returned; otherwise only the first address is tried.
        /// </summary>
        public override SCommunicationError IdentifyDrive()
        {
            if (ControlboxVersionInfo.ServiceAddress is object &&
              0 != ControlboxVersionInfo.ServiceAddress.Length)
            {
                return IdentifyDrive(this.SerialPort,
                    ControlboxVersionInfo.ServiceAddress[0]);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.DEVICE_PROPERTY_INVALID);
            }
        }

        /// <summary>
        /// identifies the currently connected controlbox service address in DMS mode
        /// </summary>
        /// <param name="oSerial">used serial interface wrapper instance</param>
        /// <param name="bNodeAddress">controlbox service address</param>
        /// <returns>error information</returns>
        public static SCommunicationError IdentifyDrive(IPortWrapper oSerial, byte bNodeAddress)
        {
            // The request is eight bytes and the reply six, matching the lengths passed to Write
            // and Read.
            byte[] aSending = new byte[8];
            byte[] aReceive = new byte[6];

            // Addresses above 8 are rejected before anything is sent.
            if (bNodeAddress < 0 || 8 < bNodeAddress)
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER);
            }

            // The first byte carries the node address and the second a fixed command byte; the
            // remaining six stay zero.
            aSending[0] = bNodeAddress;
            aSending[1] = 0x0B;

            // Only a negative return from Write counts as failure; zero does not.
            int iRC = oSerial.Write(C_PID_SERVICE_DEVICE_SEND, aSending, 0, 8);
            if (iRC < 0)
            {
                return new SCommunicationError(ECommunicationError.COMMUNICATION_ERROR);
            }

            iRC = oSerial.Read(C_PID_SERVICE_DEVICE_REQUEST, out aReceive, 0, 6);
            // Reply byte 0 decides the result: 0xFF gives NO_ERROR with the read count, and 0xFD
            // gives NO_ERROR without it. Any other value, or a read returning zero or less, gives
            // DEVICE_CLASS_INVALID.
            if (0 < iRC)
            {
                if (aReceive[0] == 0xFF)
                {
                    return new SCommunicationError(ECommunicationError.NO_ERROR, iRC);
                }
                else if (aReceive[0] == 0xFD)
                {
                    return new SCommunicationError(ECommunicationError.NO_ERROR);
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.DEVICE_CLASS_INVALID);
                }
            }
            return new SCommunicationError(ECommunicationError.DEVICE_CLASS_INVALID);
        }
    }
}
