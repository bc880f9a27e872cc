using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Runtime.CompilerServices;

using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.Adapter;

using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Base.CB.DataTypes;
using static GarroVik.Communication.Base.CB.ControlBoxXCP;


namespace GarroVik.Communication.CAN.Accessory
{
    /// <summary>
    /// LOGICpower power supply unit
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LOGICpower : GarroVik.Communication.Base.Accessory.UnknownDORTERIOControlUnit
    {
        #region Constants

        internal const string C_CONTROLBOX_IDENTIFIER = "LOGICpower";
        internal const string C_CONTROLBOX_IDENTIFIER_ALTERNATE = "LogicPower";
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.LOGICpower;
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PowerSupply;

        #endregion

        #region Private Variables

        /// <summary>
        /// Name used to identify object in various debug message.
        /// </summary>
        static private string C_DEBUG_NAME = "LOGICPOWER";

        #endregion


        #region Private Fields


        /// <summary>
        /// Max 32 Bit value as string. needed for constructor :/
        /// </summary>
        static string C_STRING_INTEGER_MAX = int.MaxValue.ToString();

        /// <summary>
        /// List of supported FW Versions
        /// </summary>
        protected static List<sVersionsMinMax> lstSupportedFWVersions = new List<sVersionsMinMax>{
                new sVersionsMinMax("1.0.0", $"{C_STRING_INTEGER_MAX}.{C_STRING_INTEGER_MAX}.{C_STRING_INTEGER_MAX}", 1)
        };

        protected int CMD_WRITE_ID_LENGTH;
        protected int CMD_ANSWER_WRITE_ID_OK_LENGTH;
        protected int CMD_ANSWER_WRITE_ID_ERR_LENGTH;
        protected int CMD_READ_ID_LENGTH;
        protected int CMD_ANSWER_READ_IT_OK_LENGTH;
        protected int CMD_TIMEBASE_OPERATION_TIME_LENGTH;
        protected int CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH;

        protected byte[] CMD_WRITE_ID = new byte[] { 0x97, 0x26 };
        protected byte[] CMD_ANSWER_WRITE_ID_OK = new byte[] { 0x94, 0xB3, 0x00 };
        protected byte[] CMD_ANSWER_WRITE_ID_ERR = new byte[] { 0x94, 0xB3, 0xFF };
        protected byte[] CMD_READ_ID = new byte[] { 0x93, 0x27 };
        protected byte[] CMD_ANSWER_READ_IT_OK = new byte[] { 0x97, 0xB2 };
        protected byte[] CMD_TIMEBASE_OPERATION_TIME = new byte[] { 0x93, 0x24, 0x08 };
        protected byte[] CMD_ANSWER_TIMEBASE_OPERATION_TIME = new byte[] { 0x96, 0x0F };

        /// <summary>
        /// Currently active list of EEPROM Parameters
        /// </summary>
        protected Dictionary<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> lstEEPROMParameterID = new Dictionary<EPowerConverterLOGICdriveEEPROM_ID, SParameterID>();

        /// <summary>
        /// List of supported EEPROM Parameters (EEPROM Config Version 1.0.0)
        /// </summary>
        protected Dictionary<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> lstEEPROMParameterIDv100 = new Dictionary<EPowerConverterLOGICdriveEEPROM_ID, SParameterID>(){
                { EPowerConverterLOGICdriveEEPROM_ID.CALIBRATION_TIME                     ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.CALIBRATION_TIME                     , EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_1_MAX_TEMP_POLYFUSE   ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_1_MAX_TEMP_POLYFUSE   , EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_2_HEATING_CONSTANT_POLYFUSE  , new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_2_HEATING_CONSTANT_POLYFUSE  , EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_3_COOLING_CONSTANT_POLYFUSE  , new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_3_COOLING_CONSTANT_POLYFUSE  , EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_4_HEATING_CONSTANT_INDOOR_AIR, new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_4_HEATING_CONSTANT_INDOOR_AIR, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_5_MAX_SENSOR_TEMP_INDOOR_AIR,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_5_MAX_SENSOR_TEMP_INDOOR_AIR, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_6_MAX_CURRENT              ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_6_MAX_CURRENT              , EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_7_COOLING_CONSTANT_INDOOR_AIR, new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_7_COOLING_CONSTANT_INDOOR_AIR, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_1                         ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_1                         , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.No,  EParameterKind.ProductionData)},
                { EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_2                         ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_2                         , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.No,  EParameterKind.ProductionData)},
                { EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_3                         ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_3                         , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.No,  EParameterKind.ProductionData)},
                { EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_4                         ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_4                         , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.No,  EParameterKind.ProductionData)},
                { EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_5                         ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_5                         , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.FULL,  EParameterIDVerifyNeeded.No,  EParameterKind.ProductionData)},
                { EPowerConverterLOGICdriveEEPROM_ID.WATCHDOG_ERROR_LAST_RECORD_TIME           ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.WATCHDOG_ERROR_LAST_RECORD_TIME           , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.READ,  EParameterIDVerifyNeeded.No,  EParameterKind.ErrorCode)},
                { EPowerConverterLOGICdriveEEPROM_ID.WATCHDOG_ERROR_DATA                       ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.WATCHDOG_ERROR_DATA                       , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.READ,  EParameterIDVerifyNeeded.No,  EParameterKind.ErrorCode)},
                { EPowerConverterLOGICdriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_LAST_RECORD_TIME    ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_LAST_RECORD_TIME    , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.READ,  EParameterIDVerifyNeeded.No,  EParameterKind.ErrorCode)},
                { EPowerConverterLOGICdriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_DATA                ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_DATA                , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.READ,  EParameterIDVerifyNeeded.No,  EParameterKind.ErrorCode)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_8_POWERSUPPLY_TYPE         ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_8_POWERSUPPLY_TYPE         , EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_9_RESPAWN_TIME             ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_9_RESPAWN_TIME             , EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.DRIVING_TIME                              ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.DRIVING_TIME                              , EParameterIDParameterSize.FOUR_BYTES,EParameterIDAccessLevel.READ, EParameterIDVerifyNeeded.No, EParameterKind.ErrorCode)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_10_DUMMY_1                 ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_10_DUMMY_1                 , EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
                { EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_11_DUMMY_2                 ,  new SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_11_DUMMY_2                 , EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)}
        };

        /// <summary>
        /// List of Dictionaries with lists of supported EEPROM Parameters (EEPROM Config Version 1.0.0)
        /// </summary>
        protected Dictionary<Version, Dictionary<EPowerConverterLOGICdriveEEPROM_ID, LOGICpower.SParameterID>> dicEEPROMParameter;


        #endregion

        #region Internal Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="oSerialInterfaceInstance"></param>
        public LOGICpower(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, EDeviceClasses.PowerSupply, EDevice.LOGICpower, C_CONTROLBOX_IDENTIFIER)
        {
            // The low nibble of each command's first byte is its frame length: 0x97 gives 7 bytes
            // for a write (2 command bytes, 1 address byte, 4 data bytes), 0x93 gives 3 for a read
            // request, 0x94 gives 4 for a write answer and 0x96 gives 6 for the operation time
            // answer. Changing a command byte therefore also changes the frame size.
            CMD_WRITE_ID_LENGTH = CMD_WRITE_ID[0] & 0x0F;

            CMD_ANSWER_WRITE_ID_OK_LENGTH = CMD_ANSWER_WRITE_ID_OK[0] & 0x0F;
            CMD_ANSWER_WRITE_ID_ERR_LENGTH = CMD_ANSWER_WRITE_ID_ERR[0] & 0x0F;

            CMD_READ_ID_LENGTH = CMD_READ_ID[0] & 0x0F;

            CMD_ANSWER_READ_IT_OK_LENGTH = CMD_ANSWER_READ_IT_OK[0] & 0x0F;

            CMD_TIMEBASE_OPERATION_TIME_LENGTH = CMD_TIMEBASE_OPERATION_TIME[0] & 0x0F;

            CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH = CMD_ANSWER_TIMEBASE_OPERATION_TIME[0] & 0x0F;

            // Maps each EEPROM layout version to its parameter table. The keys must equal the
            // configMajorVersion values in lstSupportedFWVersions (here 1.0.0), or a supported
            // firmware resolves to a layout that Read, Write and Verify reject.
            dicEEPROMParameter = new()
            {
                { new Version(1, 0, 0), lstEEPROMParameterIDv100 }
            };
        }

        #endregion

        #region public properties and fields

        /// <summary>
        /// Type of used bootloader
        /// </summary>
        public override EBootloaderClasses SupportedBootloader
        {
            get { return SupportedBootloaderStatic; }
        }

        /// <summary>
        /// Type of used bootloader
        /// </summary>
        public static EBootloaderClasses SupportedBootloaderStatic
        {
            get { return EBootloaderClasses.LD_HSBUS__STM8; }
        }

        /// <summary>
        /// EEPROM Parameter Settings of Basic Configuration
        /// </summary>
        public Dictionary<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> ParameterIDList
        {
            get { return lstEEPROMParameterID; }
            set { lstEEPROMParameterID = value; }
        }

        /// <summary>
        /// SupportedFWVersions Read-Only List
        /// </summary>
        public static List<sVersionsMinMax> SupportedFWVersions
        {
            get { return lstSupportedFWVersions; }
        }

        #endregion


        #region internal trickery methods

        /// <summary>
        /// Identify command is not supported
        /// </summary>
        internal override bool SupportIdentifyCommand
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region Serial Communcation Methods

        /// <summary>
        /// Initzialize serial communication setting
        /// </summary>
        /// <returns>SCommunicationError</returns>
        protected override SCommunicationError InitSerialInterfaceInternal()
        {
            SCommunicationError EReturnValue = new();

            // Switching mode, clearing the filters and sending the wake-up are done only once. The
            // port mode is set last, so if any earlier step fails, the whole sequence runs again
            // on the next call.
            if (oSerial.ActivePortMode == EPortMode.USB2LD_HSBUS_HS)
            {
                return new SCommunicationError(ECommunicationError.NONE);
            }

            EReturnValue = USB2LOGICdrive.SwitchMode(oSerial, USB2LOGICdrive.EUSB2LogicDriveMode.USB2HSBUS, USB2LOGICdrive.EUSB2LogicDriveHSBusMode.POWERSUPPLY);

            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }

            EReturnValue = USB2LOGICdrive.SetFilter(oSerial, USB2LOGICdrive.EUSB2LogicDriveFilter.CLEAR_WHITEBLACKLISTS);
            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }

            // The result of the wake-up is not checked. The port is marked as being in HS bus mode
            // either way.
            USB2LOGICdrive.SendSystemWakeUp(oSerial, 20000);
            oSerial.ActivePortMode = EPortMode.USB2LD_HSBUS_HS;
            return new SCommunicationError(ECommunicationError.NONE);
        }

        /// <summary>
        /// Send a command on special Inv-Can ID to trigger LOGICpower command interface.
        /// </summary>
        /// <param name="iTime">Time to send System_Wake_Up</param>
        /// <returns>SCommunicationError</returns>
        public SCommunicationError SendSystemWakeUp(Int32 iTime)
        {
            return USB2LOGICdrive.SendSystemWakeUp(oSerial, iTime);
        }

        /// <summary>
        /// Is Alive
        /// </summary>
        /// <returns>true = alife, false = dead</returns>
        public override bool IsAlive()
        {
            // If the first probe fails, the unit may be asleep. It is sent a wake-up and then
            // probed once more, and that second answer decides the result.
            if (base.IsAlive(EControlTypeID.POWERSUPPLY, false))
            {
                return true;
            }
            else
            {
                SendSystemWakeUp(20000);
                return base.IsAlive(EControlTypeID.POWERSUPPLY, false);
            }
        }

        /// <summary>
        /// Get Control Box Version
        /// </summary>
        /// <param name="SVersionInfo">Version Info</param>
        /// <returns>SCommunicationError</returns>
        public override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
        {
            // DeviceType and the parameterization mode are set even if GetVersion failed, so
            // callers must check the returned error before using the version data.
            SCommunicationError EReturnValue = GetVersion(EControlTypeID.POWERSUPPLY, out SVersionInfo, true, false);

            SVersionInfo.DeviceType = "PowerSupply-Unit";
            SVersionInfo.SingleParameterParameterization = ESingleParameterParameterizations.NATIVE;

            return EReturnValue;
        }

        /// <summary>
        /// Get Control Box Version compatible with LOGICLink and output it as string
        /// </summary>
        /// <returns>Version</returns>
        internal String GetVersionSimpleOld2Digits()
        {
            return GetVersionSimpleOld2Digits(EControlTypeID.POWERSUPPLY);
        }

        /// <summary>
        /// Get Control Box Version
        /// </summary>
        /// <returns>Version</returns>
        internal String GetVersionSimple()
        {
            return GetVersionSimple(EControlTypeID.POWERSUPPLY);
        }
        #endregion

        #region EEPROM read/write member methods

        #region ListByte from bytearrays methods

        /// <summary>
        /// Reads every EEPROM parameter of the given layout version, one after the other.
        /// </summary>
        /// <param name="aReadData">List(byte[]) of the read bytes</param>
        /// <param name="oVersion">Version of EEPROM layout</param>
        /// <returns>SCommunicationError, the affected bytes are the total number of read bytes</returns>
        public SCommunicationError Read(out List<byte[]> aReadData, Version oVersion)
        {
            SCommunicationError EReturnValue = new();
            byte[] aRW_Buffer;
            int iReadBytes = 0;

            aReadData = new List<byte[]>();

            // Only a layout version that is a key in dicEEPROMParameter is accepted. Any other
            // version returns WRONG_EEPROM_VERSION without touching the bus.
            if (dicEEPROMParameter.ContainsKey(oVersion))
            {
                EReturnValue = InitSerialInterfaceInternal();
                if (EReturnValue.IsError)
                {
                    return EReturnValue;
                }

                // Makes this layout the active one. Later single-parameter calls that go through
                // ParameterIDList use it.
                lstEEPROMParameterID = dicEEPROMParameter[oVersion];

                aReadData = new List<byte[]>();
                // The list follows the enumeration order of the layout table. Write, Verify and
                // the flat byte image all rely on this same order.
                foreach (KeyValuePair<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> pair in lstEEPROMParameterID)
                {
                    aRW_Buffer = new byte[(int)pair.Value.Size];
                    EReturnValue = Read(out aRW_Buffer, pair.Key, (int)pair.Value.Size);
                    if (EReturnValue.IsError)
                    {
                        return EReturnValue;
                    }
                    aReadData.Add(aRW_Buffer);
                    // The byte total is returned in AffectedDataBytesOrElements. For layout 1.0.0
                    // it is 12 two-byte entries plus 10 four-byte entries, which is 64 bytes.
                    iReadBytes += (int)pair.Value.Size;
                }

                return new SCommunicationError(ECommunicationError.NONE, iReadBytes);
            }

            return new SCommunicationError(ECommunicationError.WRONG_EEPROM_VERSION);
        }

        #endregion

        #region single parameter based read and write methods

        /// <summary>
        /// Read a single EEPROM parameter
        /// </summary>
        /// <param name="iParameterID">Enum of parameter to be read</param>
        /// <param name="aReadData">Read data</param>
        /// <param name="iBytesToRead">Number of bytes to read</param>
        /// <param name="bFirstRead">not available for LOGICpower</param>
        /// <returns>SCommunicationError</returns>
        public SCommunicationError Read(int iParameterID, out byte[] aReadData, int iBytesToRead, bool bFirstRead)
        {
            return Read(EParameterTypes.PARAMETER_GLOBAL, iParameterID, out aReadData, iBytesToRead, bFirstRead);
        }

        /// <summary>
        /// Read a single EEPROM parameter
        /// </summary>
        /// <param name="EParameterType">not available for LOGICpower</param>
        /// <param name="iParameterID">Enum of parameter to be read</param>
        /// <param name="aReadData">Read data</param>
        /// <param name="iBytesToRead">Number of bytes to read</param>
        /// <param name="bFirstRead">not available for LOGICpower</param>
        /// <returns>SCommunicationError</returns>
        public override SCommunicationError Read(EParameterTypes EParameterType, int iParameterID, out byte[] aReadData, int iBytesToRead,
            bool bFirstRead)
        {
            EPowerConverterLOGICdriveEEPROM_ID EParameterID = (EPowerConverterLOGICdriveEEPROM_ID)iParameterID;

            aReadData = new byte[iBytesToRead];

            if (ParameterIDList.ContainsKey(EParameterID))
            {
                // The caller's byte count is replaced by the size in the table, so a wrong
                // iBytesToRead cannot cause a short or long read here.
                iBytesToRead = (int)ParameterIDList[EParameterID].Size;

                return Read(out aReadData, EParameterID, iBytesToRead);
            }

            return new SCommunicationError(ECommunicationError.WRONG_PARAMETERID);
        }

        #endregion

        #region real data read and write methods

        /// <summary>
        /// Perform a read operation of a single parameter. If that address is not found, an error is generated.
        /// </summary>
        /// <param name="aReadData">Array of the bytes read</param>
        /// <param name="iIDAddress">EEPROM parameter to read</param>
        /// <param name="iBytesToRead">Number of bytes to read. <br/>
        /// Must correspond with the Paramater Size. See <see cref="EPowerConverterLOGICdriveEEPROM_ID"/> to get a list of available parameters and their sizes.</param>
        /// <returns></returns>
        public SCommunicationError Read(out byte[] aReadData, EPowerConverterLOGICdriveEEPROM_ID iIDAddress, int iBytesToRead)
        {
            SCommunicationError EReturnValue = new();

            aReadData = new byte[iBytesToRead];

            if (ParameterIDList.ContainsKey(iIDAddress))
            {
                SParameterID iParameterIDStruct = ParameterIDList[iIDAddress];

                // An entry whose access level is WRITE only cannot be read.
                if ((iParameterIDStruct.AccessLevel != EParameterIDAccessLevel.READ) && (iParameterIDStruct.AccessLevel != EParameterIDAccessLevel.FULL))
                {
                    return new SCommunicationError(ECommunicationError.STRUCT_WITHOUT_READ_ACCESS);
                }

                int iReadBytes = 0;
                // Lesen der einzelnen Bytes
                int iByteCounter = iBytesToRead - iReadBytes;
                // Array.Resize allocates a new array, so filling in the address below does not
                // change the shared CMD_READ_ID template. Resizing the 2-byte template to 3 bytes
                // makes room for the address at index 2.
                byte[] aDataBuffer = CMD_READ_ID;
                Array.Resize(ref aDataBuffer, CMD_READ_ID_LENGTH);

                int iReadBytesTmp;
                // A single answer frame carries at most 4 data bytes. Every parameter is 2 or 4
                // bytes, so one request is enough.
                if (iByteCounter < 4)
                {
                    iReadBytesTmp = iByteCounter;
                }
                else
                {
                    iReadBytesTmp = 4;
                }

                // The EEPROM address is the enum value truncated to one byte. All defined IDs (0
                // to 29) fit.
                aDataBuffer[2] = (byte)iIDAddress;

                EReturnValue = TransferData(aDataBuffer, CMD_READ_ID_LENGTH, out byte[] aRW_Buffer, CMD_ANSWER_READ_IT_OK_LENGTH, true);
                if (EReturnValue.IsError)
                {
                    return EReturnValue;
                }

                // The answer must be exactly 7 bytes and start with the 0x97 0xB2 header. The data
                // starts at index 2.
                if (EReturnValue.AffectedDataBytesOrElements == CMD_ANSWER_READ_IT_OK_LENGTH)
                {
                    if (aRW_Buffer[0] == CMD_ANSWER_READ_IT_OK[0] && aRW_Buffer[1] == CMD_ANSWER_READ_IT_OK[1])
                    {
                        for (int iIndex = 0; iIndex < iReadBytesTmp; iIndex++)
                        {
                            aReadData[iReadBytes] = aRW_Buffer[iIndex + 2];
                            iReadBytes = iReadBytes + 1;
                        }
                    }
                    else
                    {
                        return new SCommunicationError(ECommunicationError.READ_OF_INVERTER_ID_FAILS);
                    }
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.DATA_RECEIVE_HARDWARE_FAILED);
                }

                // This catches an iBytesToRead larger than 4. Only up to 4 bytes are ever copied,
                // so the count would not match.
                if (iReadBytes != iBytesToRead)
                {
                    return new SCommunicationError(ECommunicationError.DATA_RECEIVE_HARDWARE_FAILED);
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.NONE, iReadBytes);
                }
            }

            return new SCommunicationError(ECommunicationError.WRONG_PARAMETERID);
        }

        /// <summary>
        /// Read the bytes of the EEPROM directly and convert them
        /// </summary>
        /// <param name="aReadData">Array of the bytes read</param>
        /// <param name="lAddress">the EEPROM position from which to read. <br/>
        /// Use the <see cref="EPowerConverterLOGICdriveEEPROM_ID"/> to get a list of available parameters. The EEPROM address corresponds to the value of the <see cref="EPowerConverterLOGICdriveEEPROM_ID"/>.</param>
        /// <param name="iBytesToRead">Number of bytes to read</param>
        /// <remarks> The EEPROM address corresponds to the values of the associated enum in reduced format. </remarks>
        /// <returns>SCommunicationError</returns>
        public override SCommunicationError Read(out byte[] aReadData, long lAddress, Int32 iBytesToRead)
        {
            SCommunicationError EReturnValue = new();

            aReadData = new byte[iBytesToRead];
            StructVersionInfo SVersionInfo = ControlboxVersionInfo;
            // The firmware version is read again on every call so that the layout matches the unit
            // that is connected right now. The result is cached in ControlboxVersionInfo.
            EReturnValue = GetVersion(out SVersionInfo);
            ControlboxVersionInfo = SVersionInfo;
            if (!EReturnValue.IsError)
            {
                ShowAndLogDebugMessage("Read(): GetVersion(): " + ControlboxVersionInfo.FirmwareVersion, EDebugLevel.ERROR);
            }
            // Maps the firmware version to its layout version through lstSupportedFWVersions. This
            // fails with WRONG_EEPROM_VERSION if no range matches.
            EReturnValue = GetEEPROMParameterIDofVersion(ControlboxVersionInfo.FirmwareVersion.ToString(), out Version oVersion);
            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }
            return Read(out oVersion, out aReadData, lAddress, iBytesToRead);
        }

        /// <summary>
        /// Read the bytes of the EEPROM directly and convert them
        /// </summary>
        /// <param name="oVersion">Version of EEPROM layout</param>
        /// <param name="aReadData">Array of the bytes read</param>
        /// <param name="lAddress">Address from which to read</param>
        /// <param name="iBytesToRead">Number of bytes to read. <br/>
        /// Use the <see cref="EPowerConverterLOGICdriveEEPROM_ID"/> to get a list of available parameters. The EEPROM address corresponds to the value of the <see cref="EPowerConverterLOGICdriveEEPROM_ID"/>.</param>
        /// <returns>SCommunicationError
        /// <list type="bullet">
        /// no error = No error.
        /// </list></returns>
        public override SCommunicationError Read(out Version oVersion, out byte[] aReadData, long lAddress, Int32 iBytesToRead)
        {
            SCommunicationError EReturnValue = new();
            List<byte[]> aRW_ByteList = new();

            aReadData = new byte[iBytesToRead];

            // the layout of the unit's firmware (as GetVersion last read it)
            EReturnValue = GetEEPROMParameterIDofVersion(ControlboxVersionInfo.FirmwareVersion.ToString(), out oVersion);
            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }
            EReturnValue = Read(out aRW_ByteList, oVersion);
            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }

            // The flat image is the concatenation of all entries in table order, sized from the
            // byte total reported by the list read (64 bytes for layout 1.0.0).
            aReadData = new byte[EReturnValue.AffectedDataBytesOrElements];
            Int32 iPosition = 0;
            for (int iIndex = 0; iIndex < aRW_ByteList.Count; iIndex++)
            {
                aRW_ByteList[iIndex].CopyTo(aReadData, iPosition);
                iPosition += aRW_ByteList[iIndex].Length;
            }

            return new SCommunicationError(ECommunicationError.NONE, EReturnValue.AffectedDataBytesOrElements);
        }

        /// <summary>
        /// Perform a write operation of the whole EEPROM image using the version matching the firmware<br/>
        /// <b>If an error occurs after the write operation, the data is not consistent!</b>
        /// </summary>
        /// <param name="aWriteData">The list of bytes to write</param>
        /// <param name="lAddress">the EEPROM position</param>
        /// <param name="iBytesToWrite">Number of bytes to write</param>
        /// <returns>SCommunicationError</returns>
        public override SCommunicationError Write(byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            SCommunicationError EReturnValue = new();

            StructVersionInfo SVersionInfo = ControlboxVersionInfo;
            EReturnValue = GetVersion(out SVersionInfo);
            ControlboxVersionInfo = SVersionInfo;
            if (!EReturnValue.IsError)
            {
                ShowAndLogDebugMessage("Write(): GetVersion(): " + ControlboxVersionInfo.FirmwareVersion, EDebugLevel.ERROR);
            }
            // As in Read, the layout is taken from the firmware version reported by the unit, not
            // from whatever layout was active before.
            EReturnValue = GetEEPROMParameterIDofVersion(ControlboxVersionInfo.FirmwareVersion.ToString(), out Version oVersion);
            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }

            return Write(oVersion, aWriteData, lAddress, iBytesToWrite);
        }

        /// <summary>
        /// Perform a write operation of the whole EEPROM image with a specific version sent as parameter<br/>
        /// <b>If an error occurs after the write operation, the data is not consistent!</b>
        /// </summary>
        /// <param name="oVersion">Version of EEPROM layout</param>
        /// <param name="aWriteData">The list of bytes to write</param>
        /// <param name="lAddress">the EEPROM position</param>
        /// <param name="iBytesToWrite">Number of bytes to write</param>
        /// <returns>SCommunicationError</returns>
        public override SCommunicationError Write(Version oVersion, byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            List<byte[]> aWriteDataList = new();

            int iArrayPosition = 0;
            // Splits the flat image into one array per entry, in table order. aWriteData must hold
            // at least the layout's total size (64 bytes for 1.0.0), or Array.Copy throws.
            if (dicEEPROMParameter.ContainsKey(oVersion))
            {
                lstEEPROMParameterID = dicEEPROMParameter[oVersion];
                foreach (KeyValuePair<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> pair in lstEEPROMParameterID)
                {
                    var CurrentStructArray = new byte[(int)pair.Value.Size];
                    Array.Copy(aWriteData, iArrayPosition, CurrentStructArray, 0, (int)pair.Value.Size);
                    iArrayPosition += (int)pair.Value.Size;
                    aWriteDataList.Add(CurrentStructArray);
                }
            }
            else
            {
                return new SCommunicationError(ECommunicationError.WRONG_EEPROM_VERSION);
            }
            return Write(aWriteDataList, oVersion, false);
        }

        /// <summary>
        /// Perform a write operation using the specific version<br/>
        /// <b>If an error occurs after the write operation, the data is not consistent!</b>
        /// </summary>
        /// <param name="aWriteData">The list of bytes to write</param>
        /// <param name="oVersion">Version of EEPROM layout</param>
        /// <param name="bOverrideProduction">if set, EEPROM data will be overwritten even if factory data/reserved)</param>
        /// <returns>SCommunicationError</returns>
        public SCommunicationError Write(List<byte[]> aWriteData, Version oVersion, bool bOverrideProduction = false)
        {
            SCommunicationError EReturnValue = new();
            bool bWriteOperationTime = false;

            if (dicEEPROMParameter.ContainsKey(oVersion))
            {
                EReturnValue = InitSerialInterfaceInternal();
                if (EReturnValue.IsError)
                {
                    return EReturnValue;
                }

                lstEEPROMParameterID = dicEEPROMParameter[oVersion];
                // The list count decides the mode. For layout 1.0.0, 22 entries means parameters,
                // production data and error codes, and 17 means no error codes. Any other count is
                // rejected before anything is written.
                if (aWriteData.Count == GetEEPROMParameterSize(true))
                {
                    bWriteOperationTime = true;
                }
                else if (aWriteData.Count == GetEEPROMParameterSize(false))
                {
                    bWriteOperationTime = false;
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.DATA_TO_WRITE_SIZE_NOT_MATCHING_EEPROM_AND_VERSION);
                }

                if (bWriteOperationTime)
                {
                    // i indexes aWriteData and is advanced for every table entry, including
                    // skipped ones, so the list must have one element per table entry in table
                    // order.
                    int i = 0;
                    foreach (KeyValuePair<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> pair in lstEEPROMParameterID)
                    {
                        // Production data is written only when bOverrideProduction is set.
                        // Otherwise it is skipped, but its slot in the list is still used up.
                        if ((lstEEPROMParameterID[pair.Key].Kind == EParameterKind.Parameter) || (bOverrideProduction && lstEEPROMParameterID[pair.Key].Kind == EParameterKind.ProductionData))
                        {
                            EReturnValue = Write(aWriteData[i], pair.Key, aWriteData[i].Length, false);
                            if (EReturnValue.IsError)
                            {
                                // The loop stops at the first failed write. Entries written before
                                // that keep their new values, which is why the EEPROM can be left
                                // half updated.
                                break;
                            }
                        }
                        else if (lstEEPROMParameterID[pair.Key].Kind == EParameterKind.ErrorCode)
                        {
                            // Error-code entries are not taken from the input. They are cleared to
                            // zeros of their table size.
                            byte[] ByteArray = new byte[(int)lstEEPROMParameterID[pair.Key].Size];
                            for (int local = 0; local < (int)lstEEPROMParameterID[pair.Key].Size; local++)
                            {
                                ByteArray[local] = 0;
                            }
                            EReturnValue = Write(ByteArray, pair.Key, ByteArray.Length, false);
                            if (EReturnValue.IsError)
                            {
                                break;
                            }

                        }
                        i++;
                    }
                }
                else
                {
                    // This form holds only the parameter and production entries, in table order.
                    int i = 0;
                    foreach (KeyValuePair<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> pair in lstEEPROMParameterID)
                    {
                        if (pair.Value.Kind != EParameterKind.Parameter && pair.Value.Kind != EParameterKind.ProductionData) continue;
                        if (pair.Value.Kind == EParameterKind.Parameter || bOverrideProduction)
                        {
                            EReturnValue = Write(aWriteData[i], pair.Key, aWriteData[i].Length, false);
                            if (EReturnValue.IsError) break;
                        }
                        i++;
                    }
                }

                return EReturnValue;
            }
            return new SCommunicationError(ECommunicationError.WRONG_EEPROM_VERSION);
        }

        /// <summary>
        /// Perform a single write operation
        /// </summary>
        /// <param name="iParameterID">EEPROM parameter to write</param>
        /// <param name="aWriteData">Data to write</param>
        /// <param name="bFirstWrite">not available for LOGICpower</param>
        /// <returns>SCommunicationError</returns>
        public SCommunicationError Write(int iParameterID, byte[] aWriteData, bool bFirstWrite)
        {
            return Write(EParameterTypes.PARAMETER_GLOBAL, iParameterID, aWriteData, bFirstWrite);
        }


        /// <summary>
        /// Perform a write operation on a specific address <br/>
        /// <b>If an error occurs after the write operation, the data is not consistent!</b>
        /// </summary>
        /// <param name="iParameterID">EEPROM parameter to write</param>
        /// <param name="oParameterType">not available for LOGICpower</param>
        /// <param name="aWriteData">The list of bytes to write</param>
        /// <param name="bFirstWrite">not available for LOGICpower</param>
        /// <returns>SCommunicationError</returns>
        /// <remarks> The EEPROM address corresponds to the values of the associated enum in reduced format. </remarks>
        public override SCommunicationError Write(EParameterTypes oParameterType, int iParameterID, byte[] aWriteData, bool bFirstWrite)
        {
            return Write(aWriteData, (EPowerConverterLOGICdriveEEPROM_ID)iParameterID, aWriteData.Length, bFirstWrite);
        }

        /// <summary>
        /// Perform a write operation on a specific address.<br/>
        /// <b>If an error occurs after the write operation, the data is not consistent!</b>
        /// </summary>
        /// <param name="aWriteData">Array of the bytes to write</param>
        /// <param name="iIDAddress">EEPROM address you want to write on</param>
        /// <param name="iBytesToWrite">Number of bytes to write. <br/>
        /// Must correspond with the Paramater Size. See <see cref="EPowerConverterLOGICdriveEEPROM_ID"/> to get a list of available parameters and their sizes.</param>
        /// <param name="bFirstWrite">not used</param>
        /// <returns>SCommunicationError
        /// <list type="bullet">
        /// <item> - <c>no error</c>: No error.</item>
        /// <item> - <c> READ_OF_INVERTER_ID_FAILS</c>: Unexpected answer.</item>
        /// <item> - <c> DATA_RECEIVE_HARDWARE_FAILED</c>: Data receive fail.</item>
        /// <item> - <c> ERROR_IN_WRITE_OPERATION</c>: Write operation failed.</item>
        /// </list></returns>
        public SCommunicationError Write(byte[] aWriteData, EPowerConverterLOGICdriveEEPROM_ID iIDAddress, int iBytesToWrite, bool bFirstWrite)
        {
            SCommunicationError EReturnValue = new();

            int iWroteBytes = 0;
            // Schreiben der einzelnen Bytes
            EPowerConverterLOGICdriveEEPROM_ID iLoopAddress = iIDAddress;
            // Resizing the 2-byte template to 7 bytes gives a new buffer with room for the address
            // and 4 data bytes, and CMD_WRITE_ID itself stays unchanged.
            byte[] aDataBuffer = CMD_WRITE_ID;
            Array.Resize(ref aDataBuffer, CMD_WRITE_ID_LENGTH);

            // One frame carries 4 data bytes. Since parameters are 2 or 4 bytes, a valid call
            // sends exactly one frame.
            for (long i = (Int64)iLoopAddress; i < (Int64)iLoopAddress + iBytesToWrite; i = i + 4)
            {
                int iByteCounter = iBytesToWrite - iWroteBytes;

                int iWrittenByteTmp;

                if (iByteCounter < 4)
                {
                    iWrittenByteTmp = iByteCounter;
                }
                else
                {
                    iWrittenByteTmp = 4;
                }

                aDataBuffer[2] = (byte)iLoopAddress;

                // A 2-byte parameter is padded with two 0x00 bytes, so the frame always carries 4
                // data bytes.
                for (int iIndex = 0; iIndex < 4; iIndex++)
                {
                    if ((iWrittenByteTmp - iIndex) > 0)
                    {
                        aDataBuffer[3 + iIndex] = aWriteData[(int)(i - (Int32)iLoopAddress) + iIndex];
                    }
                    else
                    {
                        aDataBuffer[3 + iIndex] = 0x00;
                    }
                }

                EReturnValue = TransferData(aDataBuffer, CMD_WRITE_ID_LENGTH, out byte[] aRW_Buffer, CMD_ANSWER_WRITE_ID_OK_LENGTH, true);
                if (EReturnValue.IsError)
                {
                    return EReturnValue;
                }

                // The OK and error answers are both 4 bytes long. The header 0x94 0xB3 is checked
                // first, and then the status byte: 0x00 means success, 0xFF means a failed write
                // (and the raw answer is attached), and anything else is treated as an unexpected
                // answer.
                if ((EReturnValue.AffectedDataBytesOrElements == CMD_ANSWER_WRITE_ID_OK_LENGTH) || (EReturnValue.AffectedDataBytesOrElements == CMD_ANSWER_WRITE_ID_ERR_LENGTH))
                {
                    if (aRW_Buffer[0] == CMD_ANSWER_WRITE_ID_OK[0] && aRW_Buffer[1] == CMD_ANSWER_WRITE_ID_OK[1])
                    {
                        if (aRW_Buffer[2] == CMD_ANSWER_WRITE_ID_OK[2])
                        {
                            iWroteBytes += iWrittenByteTmp;
                        }
                        else
                        {
                            if (aRW_Buffer[2] == CMD_ANSWER_WRITE_ID_ERR[2])
                            {
                                return new SCommunicationError(ECommunicationError.ERROR_IN_WRITE_OPERATION, new SCommunicationError.SErrorSpecifier<byte[]>(aRW_Buffer));
                            }
                            else
                            {
                                return new SCommunicationError(ECommunicationError.READ_OF_INVERTER_ID_FAILS);
                            }
                        }
                    }
                    else
                    {
                        return new SCommunicationError(ECommunicationError.READ_OF_INVERTER_ID_FAILS);
                    }
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.DATA_RECEIVE_HARDWARE_FAILED);
                }
            }


            return new SCommunicationError(ECommunicationError.NONE, iWroteBytes);
        }
        #endregion


        #region Commit operations

        /// <summary>
        /// Commit single flash pages (NOT available!)
        /// </summary>
        /// <param name="EParameterType">not available for LOGICpower</param>
        /// <returns>SCommunicationError</returns>
        public override SCommunicationError SingleParameterCommit(EParameterTypes EParameterType)
        {
            // The unit needs no separate commit step, so this always reports success.
            return new SCommunicationError(ECommunicationError.NONE);
        }

        /// <summary>
        /// Commit single flash pages
        /// </summary>
        /// <param name="EParameterType">not available for LOGICpower</param>
        /// <param name="oCommitError">not available for LOGICpower</param>
        /// <returns>SCommunicationError</returns>
        public override SCommunicationError SingleParameterCommit(EParameterTypes EParameterType, out EXCPCommitErrors oCommitError)
        {
            oCommitError = EXCPCommitErrors.NONE;
            return new SCommunicationError(ECommunicationError.NONE);
        }

        #endregion

        #endregion

        #region Private member methods

        /// <summary>
        /// Get EEPROM layout corresponding to the version sent
        /// </summary>
        /// <param name="vVersion">Version info</param>
        /// <param name="vConfigVersion">Version of the config</param>
        /// <returns>SCommunicationError
        /// <list type="bullet">
        /// <item> - <c>no error</c>: No error.</item>
        /// <item> - <c>WRONG_EEPROM_VERSION</c>: Version unknown.</item>
        /// </list></returns>
        private SCommunicationError GetEEPROMParameterIDofVersion(string vVersion, out Version vConfigVersion)
        {
            // Throws if vVersion is not a parseable version string.
            Version vCurrentVersion = new(vVersion);

            vConfigVersion = new Version(0, 0, 0);

            foreach (sVersionsMinMax SupportedFWVersionPair in lstSupportedFWVersions)
            {
                // The bounds are inclusive. The first range that contains the version wins, so
                // ranges listed earlier take precedence over overlapping later ones.
                if ((vCurrentVersion <= SupportedFWVersionPair.highestSupportedVersion) && (SupportedFWVersionPair.lowestSupportedVersion <= vCurrentVersion))
                {
                    vConfigVersion = SupportedFWVersionPair.configMajorVersion;
                    return new SCommunicationError(ECommunicationError.NONE);
                }
            }
            return new SCommunicationError(ECommunicationError.WRONG_EEPROM_VERSION);
        }

        /// <summary>
        /// Number of parameters in the active EEPROM layout
        /// </summary>
        /// <param name="bErrorCodes">if set, error codes are counted too</param>
        /// <returns>Number of parameters</returns>
        private int GetEEPROMParameterSize(bool bErrorCodes)
        {
            // Counts entries, not bytes. For layout 1.0.0 this is 12 parameters plus 5 production
            // entries, which is 17, or 22 when the 5 error-code entries are included.
            int iCount = 0;
            foreach (KeyValuePair<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> pair in lstEEPROMParameterID)
            {
                if (pair.Value.Kind == EParameterKind.Parameter)
                {
                    iCount++;
                }
                else if (pair.Value.Kind == EParameterKind.ProductionData)
                {
                    iCount++;
                }
                else if ((pair.Value.Kind == EParameterKind.ErrorCode) && bErrorCodes)
                {
                    iCount++;
                }
            }
            return iCount;
        }

        #endregion

        #region Verify Operations
        /// <summary>
        /// Verify the values in array
        /// </summary>
        /// <param name="aDataArrayToVerify">Values to verify</param>
        /// <returns>SCommunicationError</returns>
        public SCommunicationError Verify(byte[] aDataArrayToVerify)
        {
            SCommunicationError EReturnValue = new();
            StructVersionInfo SVersionInfo = ControlboxVersionInfo;
            EReturnValue = GetVersion(out SVersionInfo);
            ControlboxVersionInfo = SVersionInfo;
            if (!EReturnValue.IsError)
            {
                ShowAndLogDebugMessage("Verify(): GetVersion(): " + ControlboxVersionInfo.FirmwareVersion, EDebugLevel.ERROR);
            }
            else
            {
                // Unlike Read and Write, Verify stops here if the version query fails, instead of
                // going on with the cached version info.
                return EReturnValue;
            }
            EReturnValue = GetEEPROMParameterIDofVersion(ControlboxVersionInfo.FirmwareVersion.ToString(), out Version Versions);
            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }
            return Verify(Versions, aDataArrayToVerify);
        }

        /// <summary>
        /// Verify the values in array with specific version
        /// </summary>
        /// <param name="oVersion">Version of EEPROM layout</param>
        /// <param name="aDataArrayToVerify">Values to verify</param>
        /// <returns>SCommunicationError</returns>
        /// <remarks>Must be in same order as the read or write operation!</remarks>
        public SCommunicationError Verify(Version oVersion, byte[] aDataArrayToVerify)
        {
            SCommunicationError EReturnValue = new();
            int iIndex = 0;
            int iValueCount = 0;
            List<byte[]> aDataToVerifyList = new();
            if (!dicEEPROMParameter.ContainsKey(oVersion))
            {
                return new SCommunicationError(ECommunicationError.WRONG_EEPROM_VERSION);
            }
            // Reads the whole EEPROM back with the given layout. The comparison below uses that
            // layout, which the read also makes the active one.
            EReturnValue = Read(out aDataToVerifyList, oVersion);
            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }
            foreach (KeyValuePair<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> pair in lstEEPROMParameterID)
            {
                var CurrentArray = new byte[(int)pair.Value.Size];
                // Every entry consumes its bytes from the flat input, even entries that are not
                // compared, so offsets stay aligned with the table order. The input must be at
                // least the full image size, or Array.Copy throws.
                Array.Copy(aDataArrayToVerify, iIndex, CurrentArray, 0, (int)pair.Value.Size);
                iIndex += (int)pair.Value.Size;
                // Only entries marked VerifyNeeded.Yes are compared. Production data and error
                // codes may differ from the given data without failing.
                if ((pair.Value.VerifyNeeded == EParameterIDVerifyNeeded.Yes) && (!ArrayCompare(aDataToVerifyList[iValueCount], CurrentArray)))
                {
                    EReturnValue = new SCommunicationError(ECommunicationError.DATA_GIVEN_TO_VERIFY_NOT_MATCHING_READ_DATA);
                    break;
                }
                iValueCount++;
            }
            return EReturnValue;
        }

        /// <summary>
        /// Verify the values in array of byte[]
        /// </summary>
        /// <param name="oVersion">Version of EEPROM layout</param>
        /// <param name="aDataArrayToVerify">List of bytes to verify</param>
        /// <returns>SCommunicationError
        /// <list type="bullet">
        /// <item> - <c>no error</c>: No error.</item>
        /// <item> - <c>DATA_GIVEN_TO_VERIFY_NOT_MATCHING_READ_DATA</c>: Read value not equal to value to verify.</item>
        /// <item> - <c>WRONG_EEPROM_VERSION</c>: Version to verify not exist.</item>
        /// </list></returns>
        public SCommunicationError Verify(Version oVersion, List<byte[]> aDataArrayToVerify)
        {
            SCommunicationError EReturnValue = new();
            int iValueCount = 0;
            List<byte[]> aDataToVerifyList = new();
            if (!dicEEPROMParameter.ContainsKey(oVersion))
            {
                return new SCommunicationError(ECommunicationError.WRONG_EEPROM_VERSION);
            }
            EReturnValue = Read(out aDataToVerifyList, oVersion);
            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }
            foreach (KeyValuePair<EPowerConverterLOGICdriveEEPROM_ID, SParameterID> pair in lstEEPROMParameterID)
            {
                // The list must have one element per table entry in table order, including entries
                // that are not compared, because iValueCount indexes both lists.
                if ((pair.Value.VerifyNeeded == EParameterIDVerifyNeeded.Yes) && (!ArrayCompare(aDataToVerifyList[iValueCount], aDataArrayToVerify[iValueCount])))
                {
                    EReturnValue = new SCommunicationError(ECommunicationError.DATA_GIVEN_TO_VERIFY_NOT_MATCHING_READ_DATA);
                    break;
                }
                iValueCount++;
            }
            return EReturnValue;
        }

        #endregion


        #region Operation Time Counter Operations

        /// <summary>
        /// Read Operation Time
        /// </summary>
        /// <param name="iOperationTime">Operation time</param>
        /// <returns>SCommunicationError
        /// <list type="bullet">
        /// <item> - <c>no error</c>: No error.</item>
        /// <item> - <c>DATA_RECEIVE_HARDWARE_FAILED</c>: Wrong answer length.</item>
        /// </list></returns>
        public SCommunicationError GetOperationTime(out UInt32 iOperationTime)
        {
            SCommunicationError EReturnValue = new();
            iOperationTime = 0;

            byte[] aDataBuffer = new byte[CMD_TIMEBASE_OPERATION_TIME_LENGTH];
            byte[] aRW_Buffer = new byte[CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH];
            byte[] aURED_output = new byte[4];
            int iTransferRetries = iTransferRetriesData;

            EReturnValue = InitSerialInterfaceInternal();
            if (EReturnValue.IsError)
            {
                return EReturnValue;
            }

            Array.Copy(CMD_TIMEBASE_OPERATION_TIME, aDataBuffer, CMD_TIMEBASE_OPERATION_TIME.Length);

            try
            {
                // For this request the retry count is temporarily set to 3. The finally block
                // restores the previous value even on an early return or an exception.
                iTransferRetriesData = 3;

                EReturnValue = TransferData(aDataBuffer, aDataBuffer.Length, out aRW_Buffer, aRW_Buffer.Length, true);
                if (EReturnValue.IsError)
                {
                    return EReturnValue;
                }
            }
            finally
            {
                iTransferRetriesData = iTransferRetries;
            }

            if (EReturnValue.AffectedDataBytesOrElements != CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH)
            {
                iOperationTime = 0;
                return new SCommunicationError(ECommunicationError.DATA_RECEIVE_HARDWARE_FAILED);
            }
            // The answer is the 2 header bytes followed by a 4-byte big-endian count. Reversing
            // the bytes gives the little-endian order that BitConverter expects on Windows, so 00
            // 00 01 2C becomes 300.
            Array.Copy(aRW_Buffer, 2, aURED_output, 0, 4);
            Array.Reverse(aURED_output);
            iOperationTime = BitConverter.ToUInt32(aURED_output, 0);
            return EReturnValue;
        }
        #endregion


        /// <summary>
        /// Selects the active layout without reading the firmware version. It returns false if the
        /// port setup fails or the version is not in dicEEPROMParameter, and in that case the
        /// active layout stays unchanged.
        /// </summary>
        public bool SetParameterVersion(Version oVersion)
        {
            if (InitSerialInterfaceInternal().IsError == true)
            {
                return false;
            }
            if (dicEEPROMParameter.ContainsKey(oVersion))
            {
                ParameterIDList = dicEEPROMParameter[oVersion];
                return true;
            }
            else
            {
                return false;
            }
        }


        /// <summary>
        /// Compare two arrays of same size and returns TRUE if every item is same one.
        /// </summary>
        /// <param name="aArray1"></param>
        /// <param name="aArray2"></param>
        /// <returns>true if arrays are equals</returns>
        private bool ArrayCompare(byte[] aArray1, byte[] aArray2)
        {
            int index = 0;
            // The same reference, or both null, counts as equal. If exactly one array is null, the
            // length check below throws.
            if (aArray1 == aArray2)
            {
                return true;
            }
            // if array length differ...
            if (aArray1.Length != aArray2.Length)
            {
                return false;
            }
            // search every value into the second one.
            foreach (byte val in aArray1)
            {
                if (val != aArray2[index])
                {
                    return false;
                }
                index++;
            }
            return true;
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The text is wrapped lazily so that the message is only built when the logger
            // actually uses it.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Show Debug Message, create debug message to log
        /// </summary>
        /// <param name="s">Text</param>
        /// <param name="iDebugLevel">Debuglevel</param>
        /// <param name="data">byte[]</param>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(()
                => s
                + " : "
                + ((data is not null && data.Length > 0) ? BitConverter.ToString(data) : "null|empty")
            ), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        #region Data types

        /// <summary>
        /// Description of a single EEPROM parameter
        /// </summary>
        public struct SParameterID
        {
            public EPowerConverterLOGICdriveEEPROM_ID ID;
            public EParameterIDParameterSize Size;
            public EParameterIDAccessLevel AccessLevel;
            public EParameterIDVerifyNeeded VerifyNeeded;
            public EParameterKind Kind;

            public SParameterID(EPowerConverterLOGICdriveEEPROM_ID iID, EParameterIDParameterSize iSize, EParameterIDAccessLevel iAccessLevel, EParameterIDVerifyNeeded iVerifyNeeded, EParameterKind eKind)
            {
                ID = iID;
                Size = iSize;
                AccessLevel = iAccessLevel;
                VerifyNeeded = iVerifyNeeded;
                Kind = eKind;
            }
        }

        /// <summary>
        /// Range of firmware versions and the EEPROM layout version they use
        /// </summary>
        public struct sVersionsMinMax
        {
            public Version lowestSupportedVersion;
            public Version highestSupportedVersion;
            public Version configMajorVersion;

            /// <summary>
            /// A configMajorVersion of 1 gives layout version 1.0.0. That version must match a key
            /// in dicEEPROMParameter.
            /// </summary>
            public sVersionsMinMax(string lowestSupportedVersion, string highestSupportedVersion, int configMajorVersion)
            {
                this.lowestSupportedVersion = new Version(lowestSupportedVersion);
                this.highestSupportedVersion = new Version(highestSupportedVersion);
                this.configMajorVersion = new Version(configMajorVersion, 0, 0);
            }
        }

        public enum EParameterIDAccessLevel : int
        {
            READ = 0,
            WRITE = 1,
            FULL = 2,
        }

        public enum EParameterIDParameterSize : int
        {
            /// <summary>
            /// The enum values are byte counts. The code casts them to int to size buffers and to
            /// advance offsets.
            /// </summary>
            TWO_BYTES = 2,
            FOUR_BYTES = 4,
        }

        public enum EParameterIDVerifyNeeded : int
        {
            No = 0,
            Yes = 1,
        }

        public enum EParameterKind : int
        {
            Parameter = 0,
            ErrorCode = 1,
            ProductionData = 2,
            OperationTime = 3,
        }

        public enum EPowerConverterLOGICdriveEEPROM_ID : int
        {
            CALIBRATION_TIME = 0,
            OPERATING_DATA_1_MAX_TEMP_POLYFUSE = 1,
            OPERATING_DATA_2_HEATING_CONSTANT_POLYFUSE = 2,
            OPERATING_DATA_3_COOLING_CONSTANT_POLYFUSE = 3,
            OPERATING_DATA_4_HEATING_CONSTANT_INDOOR_AIR = 4,
            OPERATING_DATA_5_MAX_SENSOR_TEMP_INDOOR_AIR = 5,
            OPERATING_DATA_6_MAX_CURRENT = 6,
            OPERATING_DATA_7_COOLING_CONSTANT_INDOOR_AIR = 7,
            PRODUCTION_DATA_1 = 8,
            PRODUCTION_DATA_2 = 9,
            PRODUCTION_DATA_3 = 10,
            PRODUCTION_DATA_4 = 11,
            PRODUCTION_DATA_5 = 12,
            WATCHDOG_ERROR_LAST_RECORD_TIME = 13,
            WATCHDOG_ERROR_DATA = 14,
            REAL_TIME_CLOCK_ERROR_LAST_RECORD_TIME = 15,
            REAL_TIME_CLOCK_ERROR_DATA = 16,
            OPERATING_DATA_8_POWERSUPPLY_TYPE = 17,
            OPERATING_DATA_9_RESPAWN_TIME = 18,
            DRIVING_TIME = 19,
            /// <summary>
            /// The IDs jump from 19 to 28, and the value is also the EEPROM byte address. Table
            /// order, not numeric order, decides the position of an entry in the image.
            /// </summary>
            OPERATING_DATA_10_DUMMY_1 = 28,
            OPERATING_DATA_11_DUMMY_2 = 29,
        }

        #endregion
    }
}
