using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.ComponentModel;
using System.Threading;

namespace GarroVik.Communication.LIN.Accessory
{
    /// <summary>
    /// communication wrapper for use with services based communication on LIN
    /// </summary>
    /// <title>Service LIN DMUI_C</title>
    /// <description>
    /// <para>Device specific and devirtualised communication wrapper to use services with the LIN handset <b>DMUI_C</b>.</para>
    /// </description>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class DMUI_C : UnknownPDPHandsetDevice
    {
        #region Private constants

        /// <summary>
        /// the controlbox identifier
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "DMUI_C";

        /// <summary>
        /// the controlbox enumeration
        /// </summary>
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.DMUI_C;

        /// <summary>
        /// the device type
        /// </summary>
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPHandsetDevices;
        /// <summary>
        /// Bootloader entry command specific to DMUI_C; each hand control class carries its own
        /// value.
        /// </summary>
        private const int C_ENTERBOOTLOADER_CMD = 0x0000B00D;
        #endregion

        #region Public constructors

        /// <summary>
        /// Initializes a new instance of the PDPHandsetDevice
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port to use for communication</param>
        public DMUI_C(
            IPortWrapper oSerialInterfaceInstance)
            : base(
                  oSerialInterfaceInstance,
                  EDeviceClasses.PDPHandsetDevices,
                  C_CONTROLBOX_ENUM,
                  C_CONTROLBOX_IDENTIFIER)
        {
            // Set in every constructor so that EnterBootloader always sends the DMUI_C command.
            this.BootloaderCmd = C_ENTERBOOTLOADER_CMD;
        }
        /// <summary>
        /// Initializes a new instance of the PDPHandsetDevice
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port to use for communication</param>
        /// <param name="bIsCANDevice">is this a can device</param>
        /// <param name="oBusType">Bustype</param>
        public DMUI_C(
            IPortWrapper oSerialInterfaceInstance,
            bool bIsCANDevice,
            EBUSType oBusType)
            : base(
                  oSerialInterfaceInstance,
                  EDeviceClasses.PDPHandsetDevices,
                  C_CONTROLBOX_ENUM,
                  C_CONTROLBOX_IDENTIFIER)
        {
            this.BootloaderCmd = C_ENTERBOOTLOADER_CMD;
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Unlocks protected ressource
        /// </summary>
        /// <param name="iChallenge">device challenge</param>
        /// <returns>error information</returns>
        protected override SCommunicationError UnlockProtectedRessource(uint iChallenge)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            UInt32 response;
            byte[] byteResponse;
            byte[] send = new byte[PDPPackageSize];
            byte[] receive = new byte[PDPPackageSize];

            response = Xorshift32(iChallenge);
            // The key is four characters packed into the high to low bytes plus a constant. The
            // uint addition wraps modulo 2^32 in the default unchecked context, so changing the
            // order of the terms does not change the key.
            response = response ^ Convert.ToUInt32((Convert.ToUInt32('P') << 0x18) + (Convert.ToUInt32('R') << 0x10) + (Convert.ToUInt32('K') << 8) + Convert.ToUInt32('R') + 0xB0C67DA5);

            response = Xorshift32(response);

            byteResponse = BitConverter.GetBytes(response);
            // BitConverter gives little-endian bytes on Windows; reversing them sends the most
            // significant byte first, the order the device checks.
            Array.Reverse(byteResponse);

            // Header bytes of the unlock response frame; the 4 response bytes follow at offsets 2
            // to 5.
            send[0] = 0xEF;
            send[1] = 0xE6;

            Array.Copy(byteResponse, 0, send, 2, byteResponse.Length);

            oError = this.TransferData(send, PDPPackageSize, out receive, PDPPackageSize);
            if (oError.IsError)
            {
                return oError;
            }

            // The device rejects the answer only by 0xE5 in byte 0 together with a non-zero status
            // in byte 2. Any other reply counts as unlocked.
            if ((receive[0] == 0xE5)
                && (0x00 != receive[2]))
            {
                return new SCommunicationError(
                    ECommunicationError.ECU_REJECT_REQUEST, new SCommunicationError.SErrorSpecifier<byte[]>(receive));
            }

            if (oError.IsError)
            {
                return oError;
            }

            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }
        /// <summary>
        /// calulation of the response for the unlock procedure
        /// </summary>
        /// <param name="iChallange">challenge</param>
        /// <returns>calulated Xorshift32</returns>
        private uint Xorshift32(uint iChallange)
        {
            iChallange ^= (iChallange << 13);
            iChallange ^= (iChallange >> 17);
            iChallange ^= (iChallange << 5);
            return (iChallange);
        }
        ///<inheritdoc/>
        public override SCommunicationError EnterBootloader()
        {
            // The wait runs after the base call, whatever its result, so a caller never touches
            // the bus while the device drops off.
            SCommunicationError oError = base.EnterBootloader();

            //slave device will disconnect itself after sc_session end to enter bootloader mode
            Thread.Sleep(DISCONNECT_DELAY);
            return oError;
        }
        #endregion
    }
}
