/*
 * Connects to a Dynamic Motion controlbox over XCP on LIN and reads its factory parameter image.
 * The constructors only pass the port, an optional slave address, the device enum and the
 * identifier to the base class. The single override works out the image length, reads that many
 * bytes from the non-sensitive MFS location and checks them with a FactoryParameterDMS parser
 * before it reports success.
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
    public class DynamicMotion : UnknownXCPOnLINControlbox
    {
        /// <summary>
        /// Both identifier constants hold the same text.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "Dynamic Motion";

        internal const string C_CONTROLBOX_ALTERNATIVE_IDENTIFIER = "Dynamic Motion";

        internal const string C_CONTROLBOX_TYPE_GENERIC = "Generic";
        internal const string C_CONTROLBOX_TYPE_DMD500 = "DMD500";
        internal const string C_CONTROLBOX_TYPE_DMD660 = "DMD660";
        internal const string C_CONTROLBOX_TYPE_DMG90 = "DMG90";

        internal const EDevice C_CONTROLBOX_ENUM = EDevice.Dynamic_Motion;

        public DynamicMotion(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, EDevice.Dynamic_Motion, C_CONTROLBOX_IDENTIFIER)
        {
        }

        public DynamicMotion(IPortWrapper oSerialInterfaceInstance, byte[] aSlaveAddress)
            : base(oSerialInterfaceInstance, aSlaveAddress, EDevice.Dynamic_Motion, C_CONTROLBOX_IDENTIFIER)
        {
        }

        /// <summary>
        /// Returns NO_ERROR carrying the image size only when the header version check and the full
        /// parse both succeed. A failed header or parse gives CB_FC_CHECK_INVALID. A failed size
        /// read or data read is returned unchanged, and oFactoryParameter then stays the empty
        /// instance created at the start.
        /// </summary>
        protected override SCommunicationError ReadFactoryParameterImage(out IFactoryParameter oFactoryParameter)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            oFactoryParameter = new FactoryParameterDMS();

            HardwareInfo oHardware = FactoryParameterDMS.GetHardwareInfo(EDevice.Dynamic_Motion);

            int iImageSize = 0;
            if (oHardware.UseFixedEpromImageSize)
            {
                iImageSize = oHardware.MaxEpromImageSize;
            }
            else
            {
                byte[] aBuffer = new byte[2];
                oError = ReadID(
                    out aBuffer,
                    ECBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM,
                    2);
                if (oError.IsError)
                {
                    return oError;
                }
                // The size arrives little-endian: bytes 0x00, 0x02 give 0x0200 = 512, so the read
                // length is at most 65535.
                iImageSize = aBuffer[0] | (aBuffer[1] << 8);
            }

            byte[] aConfiguration = new byte[iImageSize];
            oError = base.Read(EDataLocation.eLocMFS_NonSensitive, out aConfiguration, 0, iImageSize);

            if (!oError.IsError)
            {
                oFactoryParameter = new FactoryParameterDMS();

                Version oVersion = ControlboxVersionInfo.FactoryConfigVersion;
                // The out argument replaces oVersion's initial value, so Parse uses the version
                // found in the image header, not the stored one.
                if (oFactoryParameter.GetMFTHeaderConfigVersion(aConfiguration, out oVersion))
                {
                    List<string> oIdentifierList;
                    Dictionary<int, decimal> oMotorDifferences;
                    // The identifier list and motor differences from parsing are discarded here;
                    // only the success flag matters.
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
    }
}
