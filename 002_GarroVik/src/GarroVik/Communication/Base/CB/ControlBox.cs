/*
 * Defines the base device class that the program talks through: every communication operation is a
 * virtual method whose default either reports ControlboxCommandNotSupported or NoError and hands
 * back empty or zero-filled outputs, so a subclass overrides only what its protocol really
 * implements. Several overload chains end in one method, so overriding that target changes every
 * overload that leads to it. Static helpers merge the supported-product tables of the XCP, Logic X
 * and CBXx families, and map each EDevice value to a device class. Per-instance lookup tables,
 * exposed through internal virtual properties, turn version information into a device type and a
 * display name. When a lookup fails, the result falls back to an "unknown" device type chosen from
 * the runtime subclass. The version record is never modified in place here; each setter swaps in a
 * newly constructed copy.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarroVik.Communication.Legacy;
using GarroVik.Communication.CAN.Base;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Base.Accessory;
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.Base;

namespace GarroVik.Communication.Base.CB
{
    /// <summary>
    /// Summary description for CControlBox.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class ControlBox : IControlBox, IDevice
    {
        #region Members
        /// <summary>
        /// Name returned by GetDeviceTypeName; it keeps the value "None" when the parameterless
        /// constructor is used.
        /// </summary>
        String strCBName = "None";
        /// <summary>
        /// Starts as a dummy wrapper, so Serial refers to an object even before a subclass assigns
        /// a real port through the protected setter.
        /// </summary>
        protected IPortWrapper oSerial = new DummyPortWrapper();

        /// <summary>
        /// Set only by the protected constructor. With the parameterless constructor both fields
        /// keep their enum default value, and DeviceType and DeviceClassType report that value.
        /// </summary>
        private EDevice oCBType;
        private EDeviceClasses oDeviceClass;

        private bool bRaiseDoEvents;

        /// <summary>
        /// Backing field for ControlboxVersionInfo. Both constructors assign a fresh record again,
        /// and CustomStationID, Branding and ToString read this field directly.
        /// </summary>
        protected StructVersionInfo oControlboxVersionInfo = new StructVersionInfo(true);  //generic data - to be overloaded in subclasses
        #endregion

        public StructVersionInfo ControlboxVersionInfo
        {
            get { return oControlboxVersionInfo; }
            set { oControlboxVersionInfo = value; }
        }

        /// <summary>
        /// These defaults are returned by the virtual ReconnectAfterFirmwareFlashTimeout
        /// properties. ReconnectAfterFlashing waits the minimum first and then stops retrying once
        /// the total elapsed time reaches the maximum.
        /// </summary>
        public const int C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN = 2000;  //wait 2.0s after firmware flashing before reconnecting attempts begin
        public const int C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX = 6000;  //do not attempt for more than 6.0 seconds
        /// <summary>
        /// Poll step for WaitMS in milliseconds. A wait can overshoot the requested time by up to
        /// about one step plus the time the GUI update takes.
        /// </summary>
        private const int WAIT_THREAD_SLEEP_TIME = 10;
 
        [EditorBrowsable(EditorBrowsableState.Never)]
        protected static byte[] oConnectEncr;
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static byte[] ConnectEncr
        {
            // A null value is stored as an empty array, so after any assignment through this
            // setter the field holds an array and its Length can be read.
            set
            {
                if (value == null)
                    oConnectEncr = new byte[0];
                else
                    oConnectEncr = value;
            }
        }

        #region Constructor & Destructor
        /// <summary>
        /// Parameterless construction leaves class, type and name at their defaults and only resets
        /// the version record.
        /// </summary>
        public ControlBox()
        {
            ControlboxVersionInfo = new StructVersionInfo(true);
        }

        /// <summary>
        /// Subclasses fix their identity here. The three values are what GetDeviceClassEnum,
        /// GetDeviceTypeEnum and GetDeviceTypeName return, and DeviceType and DeviceClassType are
        /// based on them.
        /// </summary>
        protected ControlBox(EDeviceClasses oDeviceClass, EDevice oCBType, String sCBName)
        {
            ControlboxVersionInfo = new StructVersionInfo(true);

            this.oDeviceClass = oDeviceClass;
            this.oCBType = oCBType;
            this.strCBName = sCBName;
        }

        #endregion

        /// <summary>
        /// Get Supported Products, per Device.
        /// </summary>
        /// <param name="device"></param>
        /// <returns></returns>
        public static SProduct GetSupportedProduct(EDevice device)
        {
            // The merged table is rebuilt by GetSupportedProducts on every call; nothing is
            // cached. The two name and variant tables it fills are not used by this method.
            Dictionary<String, EDevice> dicSupportedCBNameEnum = new Dictionary<string, EDevice>();
            Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();
            Dictionary<EDevice, SProduct> ret = new Dictionary<EDevice, SProduct>();

            ret = ControlBox.GetSupportedProducts(out dicSupportedCBNameEnum, out dicSupportedCBVariantName);
            // For a device absent from all merged families, the result is a product with UNKNOWN
            // type, an empty variant list, and UNKNOWN platform and product line. It is never
            // null.
            if (ret != null && ret.ContainsKey(device))
            {
                return ret[device];
            }

            return new SProduct(EInternalProductType.UNKNOWN, new List<EInternalProductVariant>(),
                            GarroVik.FlashTool.DataTypes.EFWPlatformType.UNKNOWN,
                            GarroVik.FlashTool.DataTypes.EProductLine.UNKNOWN);
        }

        #region New Static Methods
        /// <summary>
        /// Get Supported Products, per Device.
        /// </summary>
        /// <returns></returns>
        public static Dictionary<EDevice, SProduct> GetSupportedProducts()
        {
            // Convenience overload that throws away the merged name and variant tables and returns
            // only the device-to-product map.
            Dictionary<String, EDevice> dicSupportedCBNameEnum;
            Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName;

            return ControlBox.GetSupportedProducts(out dicSupportedCBNameEnum, out dicSupportedCBVariantName);
        }
        /// <summary>
        /// Get Supported Products, per Device.
        /// </summary>
        /// <param name="dicSupportedCBNameEnum"></param>
        /// <param name="dicSupportedCBVariantName"></param>
        /// <returns></returns>
        public static Dictionary<EDevice, SProduct> GetSupportedProducts(out Dictionary<String, EDevice> dicSupportedCBNameEnum, out Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName)
        {
            // Out parameters must be assigned on every path, so they start empty here. The XCP
            // results then replace them outright.
            dicSupportedCBNameEnum = new Dictionary<string, EDevice>();
            dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();

            Dictionary<String, EDevice> dicSupportedCBNameEnumTmp = new Dictionary<string, EDevice>();
            Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantNameTmp = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();

            #region XCP
            // The XCP family forms the base of the merge. Because later families only add keys
            // that are missing, XCP entries win whenever a key appears in more than one family.
            Dictionary<EDevice, SProduct> dicSupportedCBType2ProdInfo = 
                ControlBoxXCP.GetSupportedProducts(out dicSupportedCBNameEnumTmp, out dicSupportedCBVariantNameTmp);
            dicSupportedCBNameEnum = dicSupportedCBNameEnumTmp;
            dicSupportedCBVariantName = dicSupportedCBVariantNameTmp;
            #endregion

            #region Logic X
            // Fresh temporaries are created before each family's call, so each foreach below sees
            // only that family's entries.
            dicSupportedCBNameEnumTmp = new Dictionary<string, EDevice>();
            dicSupportedCBVariantNameTmp = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();
            Dictionary<EDevice, SProduct> dicSupportedCBType2ProdInfoTmp =
                UnknownLogicXControlbox.GetSupportedProducts(out dicSupportedCBNameEnumTmp, out dicSupportedCBVariantNameTmp);

            // First-come wins for name keys. For example, if a name maps to device A in the XCP
            // table and to device B in the Logic X table, the merged table keeps A.
            foreach (KeyValuePair<String, EDevice> kvpCBName in dicSupportedCBNameEnumTmp)
            {
                if (!dicSupportedCBNameEnum.ContainsKey(kvpCBName.Key))
                {
                    dicSupportedCBNameEnum.Add(kvpCBName.Key, kvpCBName.Value);
                }
            }
            // The merge works at product-type level. If the XCP table already has a product type,
            // all of Logic X's variants for that type are dropped, even variants the XCP table
            // lacks.
            foreach (KeyValuePair<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> kvp in dicSupportedCBVariantNameTmp)
            {
                if (!dicSupportedCBVariantName.ContainsKey(kvp.Key))
                {
                    dicSupportedCBVariantName.Add(kvp.Key, kvp.Value);
                }
            }
            // Device-to-product entries are added into the XCP dictionary itself, which is the
            // object this method finally returns.
            foreach (KeyValuePair<EDevice, SProduct> kvp in dicSupportedCBType2ProdInfoTmp)
            {
                if (!dicSupportedCBType2ProdInfo.ContainsKey(kvp.Key))
                {
                    dicSupportedCBType2ProdInfo.Add(kvp.Key, kvp.Value);
                }
            }
            #endregion

            #region CBXx
            // CBXx is merged last, so its entries survive only for keys that neither XCP nor Logic
            // X supplied.
            dicSupportedCBNameEnumTmp = new Dictionary<string, EDevice>();
            dicSupportedCBVariantNameTmp = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();
            dicSupportedCBType2ProdInfoTmp =
                UnknownCBXXControlbox.GetSupportedProducts(out dicSupportedCBNameEnumTmp, out dicSupportedCBVariantNameTmp);

            foreach (KeyValuePair<String, EDevice> kvpCBName in dicSupportedCBNameEnumTmp)
            {
                if (!dicSupportedCBNameEnum.ContainsKey(kvpCBName.Key))
                {
                    dicSupportedCBNameEnum.Add(kvpCBName.Key, kvpCBName.Value);
                }
            }
            foreach (KeyValuePair<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> kvp in dicSupportedCBVariantNameTmp)
            {
                if (!dicSupportedCBVariantName.ContainsKey(kvp.Key))
                {
                    dicSupportedCBVariantName.Add(kvp.Key, kvp.Value);
                }
            }
            foreach (KeyValuePair<EDevice, SProduct> kvp in dicSupportedCBType2ProdInfoTmp)
            {
                if (!dicSupportedCBType2ProdInfo.ContainsKey(kvp.Key))
                {
                    dicSupportedCBType2ProdInfo.Add(kvp.Key, kvp.Value);
                }
            }
            #endregion

            // The merged name and variant tables leave through the out parameters; the return
            // value carries the device-to-product map.
            return dicSupportedCBType2ProdInfo;
        }


        /// <summary>
        /// Returns the EDeviceClasses of a (possible) Control Box Type
        /// </summary>
        /// <param name="oDeviceType"></param>
        /// <returns></returns>
        public static EDeviceClasses GetDeviceTypeClassEnum(EDevice oDeviceType)
        {
            // A pure static mapping with no instance state. Any value that is not listed,
            // including UnknownLogicX and UnknownCBXX, falls to None.
            EDeviceClasses oDeviceClass;
            switch (oDeviceType)
            {
                #region XCP
                // Each placeholder "unknown" device maps to the same class as the concrete devices
                // on its transport. This lets class-based logic such as FWPlatformType treat it
                // the same way.
                case EDevice.UnknownXCP:
                    oDeviceClass = EDeviceClasses.XCPDevices;
                    break;

                case EDevice.UnknownXCPOnCAN:
                    oDeviceClass = EDeviceClasses.XCPOnCANDevices;
                    break;

                case EDevice.UnknownXCPOnLIN:
                    oDeviceClass = EDeviceClasses.XCPOnLINDevices;
                    break;

                case EDevice.UnknownHandsetDevice:
                    oDeviceClass = EDeviceClasses.DORTERIOHandsetDevices;
                    break;

                case EDevice.UnknownTestDevice:
                    oDeviceClass = EDeviceClasses.TestDevices;
                    break;

                // Members of this class report BasicSFamily from FWPlatformType.
                case EDevice.BasicS:
                case EDevice.CBCRenlatix:
                case EDevice.CBCLAZBOY:
                case EDevice.FLEXBasic:
                case EDevice.FLEXComfort:
                case EDevice.COMPACT_2:
                case EDevice.COMPACT_3:
                case EDevice.CBCKB:
                case EDevice.SMART_2:
                case EDevice.SMART_2_KB:
                case EDevice.LIBERTY:
                case EDevice.SIMPLICITYframe:
                case EDevice.SMARTneo:
                case EDevice.SMARTneoPro:
                case EDevice.SMARTneoKB:
                case EDevice.SMARTneoKBPro:
                case EDevice.SMARTneoProV2:
                case EDevice.SMARTneoKBV2:
                case EDevice.SMARTneoKBProV2:
                case EDevice.SMARTneoSga:
                case EDevice.SMARTneoSgaV2:
                case EDevice.SMARTneo3G:
                case EDevice.COMPACTneo:
                    oDeviceClass = EDeviceClasses.XCPDevices;
                    break;

                // Members of this class report LOGICdriveFamily from FWPlatformType.
                case EDevice.LOGICdrive:
                case EDevice.LOGICdrive_KB:
                    oDeviceClass = EDeviceClasses.XCPOnCANDevices;
                    break;

                // Members of this class report LOGICdrive2_0Family from FWPlatformType.
                case EDevice.Dynamic_Motion:
                case EDevice.DMDinline:
                    oDeviceClass = EDeviceClasses.XCPOnLINDevices;
                    break;

                // Handset, power-supply and test classes have no case in FWPlatformType, so they
                // report Unknown there.
                case EDevice.HSTOUCH:
                case EDevice.HSCLAZ:
                case EDevice.HSCOV:
                    oDeviceClass = EDeviceClasses.DORTERIOHandsetDevices;
                    break;

                case EDevice.LOGICpower:
                    oDeviceClass = EDeviceClasses.PowerSupply;
                    break;

                case EDevice.TE_BURNIN:
                    oDeviceClass = EDeviceClasses.TestDevices;
                    break;
                #endregion

                #region Logic X
                // The CBXx and Logic X classes also have no firmware family in FWPlatformType.
                case EDevice.CBX1:    
                case EDevice.CBX2:
                case EDevice.CBXI:
                    oDeviceClass = EDeviceClasses.CBXxDevices;
                    break;

                case EDevice.LogicS:    
                case EDevice.LogicB: 
                case EDevice.LogicK:
                case EDevice.FLEX:
                    oDeviceClass = EDeviceClasses.LogicXDevices;
                    break;
                #endregion

                default:
                    oDeviceClass = EDeviceClasses.None;
                    break;
            }

            return oDeviceClass;
        }
        #endregion

        #region Abstract Functions
        /// <summary>
        /// Read access is public, but only this class and its subclasses can swap the port wrapper.
        /// </summary>
        public IPortWrapper Serial
        {
            get { return this.oSerial; }
            protected set {this.oSerial = value;}
        }

        /// <summary>
        /// Virtual, so a subclass can lengthen or shorten the wait that ReconnectAfterFlashing
        /// applies before its first Connect attempt.
        /// </summary>
        public virtual int ReconnectAfterFirmwareFlashTimeoutMin
        {
            get { return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN; }
        }

        /// <summary>
        /// Upper bound in milliseconds that ReconnectAfterFlashing measures from its own start,
        /// including the initial minimum wait.
        /// </summary>
        public virtual int ReconnectAfterFirmwareFlashTimeoutMax
        {
            get { return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX; }
        }
        #endregion Abstract Functions

        #region Virtual Functions


        /// <summary>
        /// A get-only auto-property that no constructor here assigns, so the base value is false.
        /// Only an override can report true.
        /// </summary>
        public virtual bool MulticastActive
        {
            get;
        }

        /// <summary>
        /// Comes from the identity fixed at construction, not from the version record. The
        /// GetDeviceType overloads further down derive a type from version data separately.
        /// </summary>
        public EDevice DeviceType
        {
            get { return GetDeviceTypeEnum(); }
        }

        public EDeviceClasses DeviceClassType
        {
            get { return GetDeviceClassEnum(); }
        }

        public EFirmwareFamily FWPlatformType
        {
            get
            {
                // Only the three XCP device classes map to a firmware family; every other class,
                // including None, yields Unknown.
                switch (DeviceClassType)
                {
                    case EDeviceClasses.XCPDevices:
                        return EFirmwareFamily.BasicSFamily;

                    case EDeviceClasses.XCPOnCANDevices:
                        return EFirmwareFamily.LOGICdriveFamily;

                    case EDeviceClasses.XCPOnLINDevices:
                        return EFirmwareFamily.LOGICdrive2_0Family;

                    default:
                        return EFirmwareFamily.Unknown;
                }
            }
        }

        public String DeviceDisplayName
        {
            get
            {
                // DisplayName is tried first. Only when it returns null, for example because the
                // version record's DisplayName is null in the default branch, does the record's
                // DeviceName appear instead.
                if (DisplayName != null)
                {
                    return DisplayName;
                }
                else
                {
                    return ControlboxVersionInfo.DeviceName;
                }
            }
        }

        private String DisplayName
        {
            get
            {
                // The branch is chosen by the constructor-given DeviceType, not by anything stored
                // in the version record.
                switch (this.DeviceType)
                {
                    // These types return the record's stored DisplayName unchanged, just as the
                    // default branch does.
                    case EDevice.SMARTneo:
                    case EDevice.SMARTneoPro:
                    case EDevice.SMARTneoV2:
                    case EDevice.SMARTneoProV2:
                        return ControlboxVersionInfo.DisplayName;

                    // UnknownHandsetDevice is not in this list, so it takes the default branch and
                    // returns the stored DisplayName.
                    case EDevice.Unknown:
                    case EDevice.UnknownXCP:
                    case EDevice.UnknownLogicX:
                    case EDevice.UnknownCBXX:
                    case EDevice.UnknownTestDevice:
                    case EDevice.UnknownXCPOnCAN:
                    case EDevice.UnknownXCPOnLIN:
                        // The comparison ignores case by upper-casing both sides. A DeviceName of
                        // "XYZ" yields "Unknown (XYZ)", while "unknown" is returned as is. A null
                        // DeviceName throws at ToUpper.
                        if (ControlboxVersionInfo.DeviceName.ToUpper().CompareTo("Unknown".ToUpper()) != 0)
                        {
                            return ("Unknown (" + ControlboxVersionInfo.DeviceName + ")");
                        }
                        else
                        {
                            return (ControlboxVersionInfo.DeviceName);
                        }

                    default:
                        return ControlboxVersionInfo.DisplayName;
                }
            }
        }


        public bool IsAnUnknownControlboxType
        {
            get
            {
                // True for exactly the eight placeholder types listed, including
                // UnknownHandsetDevice. Every concrete device type yields false.
                bool bRet = false;

                switch (DeviceType)
                {
                    case EDevice.Unknown:
                    case EDevice.UnknownXCP:
                    case EDevice.UnknownLogicX:
                    case EDevice.UnknownCBXX:
                    case EDevice.UnknownTestDevice:
                    case EDevice.UnknownXCPOnCAN:
                    case EDevice.UnknownXCPOnLIN:
                    case EDevice.UnknownHandsetDevice:
                        bRet = true;
                        break;

                    default:
                        bRet = false;
                        break;
                }

                return bRet;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public String CustomStationID
        {
            get
            {
                // Reads straight from the backing field, bypassing the ControlboxVersionInfo
                // property.
                return oControlboxVersionInfo.CustomStationID; 
            }
            set
            {
                // The whole record is replaced by a copy-constructed one that carries the new
                // station ID. Any record obtained earlier through ControlboxVersionInfo is not the
                // one stored after this assignment.
                oControlboxVersionInfo =
                    new StructVersionInfo(oControlboxVersionInfo) { CustomStationID = value };
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public int Branding
        {
            get
            {
                return oControlboxVersionInfo.Branding;
            }
            set
            {
                // Uses the constructor overload that takes an int, and replaces the stored record
                // the same way CustomStationID does.
                oControlboxVersionInfo =
                    new StructVersionInfo(oControlboxVersionInfo, value);
            }
        }

        public bool RaiseDoEvents
        {
            get { return this.bRaiseDoEvents; }
            set { this.bRaiseDoEvents = value; }
        }

        protected bool RetriesOnFailSupported
        {
            get
            {
                // Returns false only when this instance implements IMulticastCBDevice and its
                // Container is set. Every other instance, and a multicast device without a
                // container, gets true.
                if (typeof(IMulticastCBDevice).IsAssignableFrom(GetType()) && ((IMulticastCBDevice)this).Container != null &&
                     ((IMulticastCBDevice)this).Container != null)
                {
                    // retries with old method not allowed
                    return false;
                }

                return true;
            }
        }

        public virtual SCommunicationError InitSerialInterface()
        {
            // The default reports NoError, so callers can run interface setup on any device
            // without checking first.
            return new SCommunicationError(ECommunicationError.NoError); 
        }

        public virtual SCommunicationError Connect()
        {
            // The default Connect reports not supported. ReconnectAfterFlashing repeats Connect
            // for as long as it reports an error.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError Disconnect()
        {
            return new SCommunicationError(ECommunicationError.NoError);
        }


        /// <summary>
        /// Generic Command... needs to be overridden
        /// </summary>
        /// <param name="aPacketToSend"></param>
        /// <param name="iBytesToSend"></param>
        /// <param name="iBytesToReceive"></param>
        /// <returns></returns>
        public virtual SCommunicationError Command(Byte[] aPacketToSend, int iBytesToSend, out Byte[] aPacketToReceive, int iBytesToReceive)
        {
            // The out buffer is allocated at the requested size even on the not-supported path, so
            // callers receive a zero-filled array of the expected length. A negative size throws
            // OverflowException.
            aPacketToReceive = new byte[iBytesToReceive];
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        /// <summary>
        /// Generic Read... needs to be overridden
        /// </summary>
        /// <param name="iBytesToRead"></param>
        /// <param name="read"></param>
        /// <returns></returns>
        public virtual SCommunicationError Read(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            // Zero-filled buffer of iBytesToRead bytes. lAddress and the data location are ignored
            // by the default.
            aReadData = new byte[iBytesToRead];
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }
        /// <summary>
        /// Generic Read... needs to be overridden
        /// </summary>
        /// <param name="iBytesToRead"></param>
        /// <param name="read"></param>
        /// <returns></returns>
        public virtual SCommunicationError Read(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iBytesToRead, int iReadChunkSize)
        {
            // The chunk size is dropped and the call is forwarded, so overriding the four-argument
            // Read also serves this overload.
            return this.Read(EDataLocation, out aReadData, lAddress, iBytesToRead);
        }

        public virtual SCommunicationError ReadID(out byte[] aReadData, Enum lAddress, int iBytesToRead)
        {
            // Same allocation rule as Read: a zero-filled array of iBytesToRead bytes with a
            // not-supported result.
            aReadData = new byte[iBytesToRead];
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError ReadID(out byte[] aReadData, Enum lAddress, int iBytesToRead, int iReadChunkSize)
        {
            // The chunk size is ignored; overriding the three-argument ReadID covers both
            // overloads.
            return ReadID(out aReadData, lAddress, iBytesToRead);
        }

        public virtual SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            aReadData = new byte[iBytesToRead];
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError Read(out Version oVersion, out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            // The out version is set to new Version() (0.0) before forwarding to the address-based
            // Read, whose buffer and result are passed through.
            oVersion = new Version();
            return this.Read(out aReadData, lAddress, iBytesToRead);
        }

        /// <summary>
        /// Generic Read... needs to be overridden
        /// </summary>
        /// <param name="iParameterID">The ParameterID on the 8th Bit is used by ControlBoxXCP to indicate that this is a new read</param>
        /// <param name="iBytesToRead"></param>
        /// <param name="read"></param>
        /// <returns></returns>
        public virtual SCommunicationError Read(EParameterTypes EParameterType, int iParameterID, out byte[] aReadData, int iBytesToRead, bool bFirstRead)
        {
            // Default parameter read: a zero-filled buffer of the requested length, and bFirstRead
            // is ignored.
            aReadData = new byte[iBytesToRead];
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError SingleBeginParameterDownload(EParameterTypes EParameterType)
        {
            // Beginning a single-parameter download reports NoError by default, while both
            // SingleParameterCommit overloads report not supported.
            return new SCommunicationError(ECommunicationError.NoError);
        }

        public virtual SCommunicationError SingleParameterCommit(EParameterTypes EParameterType)
        {
            // The commit error detail is discarded; overriding the out-parameter overload changes
            // this one as well.
            ControlBoxXCP.EXCPCommitErrors oCommitError;
            return this.SingleParameterCommit(EParameterType, out oCommitError);
        }

        public virtual SCommunicationError SingleParameterCommit(EParameterTypes EParameterType, out ControlBoxXCP.EXCPCommitErrors oCommitError)
        {
            // NONE is reported alongside the not-supported result, so a caller cannot tell a
            // rejected commit from an absent one by this value alone.
            oCommitError = ControlBoxXCP.EXCPCommitErrors.NONE;
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }        

        

        /// <summary>
        /// Generic Write... needs to be overridden
        /// </summary>
        /// <param name="iBytesToRead"></param>
        /// <param name="read"></param>
        /// <returns></returns>
        public virtual SCommunicationError Write(EDataLocation EDataLocation, Byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            // Default write: the data is not inspected and nothing is sent.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError Write(Byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            // Address-only write; the Version-taking overload forwards here.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError Write(Version oVersion, Byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            // The version argument is dropped, so overriding the three-argument Write covers this
            // overload too.
            return this.Write(aWriteData, lAddress, iBytesToWrite);
        }

        /// <summary>
        /// Generic Write... needs to be overridden
        /// </summary>
        /// <param name="iParameterID">The ParameterID on the 8th Bit is used by ControlBoxXCP to indicate that this is a new read</param>
        /// <param name="iBytesToRead"></param>
        /// <param name="read"></param>
        /// <returns></returns>
        public virtual SCommunicationError Write(EParameterTypes EParameterType, int iParameterID, Byte[] aWriteData, bool bFirstRead)
        {
            // Default parameter write; the data, ID and bFirstRead flag are ignored.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual bool IsOnline()
        {
            // IsOnline and SendBurst both return IsAlive, so overriding IsAlive alone changes all
            // three. In the base class all three return false.
            return this.IsAlive();
        }

        public virtual bool SendBurst()
        {
            return this.IsAlive();
        }

        public virtual bool IsAlive()
        {
            return false;
        }

        public virtual bool IsDongleConnected()
        {
            // Without an override, no dongle is ever reported as present.
            return false;
        }

        public virtual SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
        {
            // The out record is a fresh default record built with true, the same form the
            // constructors use.
            SVersionInfo = new StructVersionInfo(true);
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError IdentifyDrive()
        {
            // Default: drive identification is reported as not supported.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }


        #endregion

        #region Parameter Downloading...
        public virtual SCommunicationError GetChecksum(out EChecksumType EChecksumType, out long lCalculatedChecksum, long lAddress, long lBlockSize)
        {
            // A checksum of -1 together with type NONE signals that no checksum was calculated.
            EChecksumType = EChecksumType.NONE;
            lCalculatedChecksum = -1;
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError BeginParameterDownload()
        {
            // The parameterless overload means the PARAMETER_GLOBAL parameter type.
            return BeginParameterDownload(EParameterTypes.PARAMETER_GLOBAL);
        }

        public virtual SCommunicationError BeginParameterDownload(EParameterTypes ParameterType)
        {
            // Reports NoError, so a download can begin on any device even though the commit below
            // reports not supported.
            return new SCommunicationError(ECommunicationError.NoError);
        }

        public virtual SCommunicationError ParameterCommit(bool bAvoidS0)
        {
            // Every ParameterCommit overload ends in the four-argument version, directly or
            // through another overload, with PARAMETER_GLOBAL as the type where none is given.
            return this.ParameterCommit(EParameterTypes.PARAMETER_GLOBAL, bAvoidS0);
        }

        public virtual SCommunicationError ParameterCommit(EParameterTypes ParameterType, bool bAvoidS0)
        {
            ControlBoxXCP.EXCPCommitErrors oCommitError;
            // The commit error detail is dropped for callers that do not ask for it.
            return this.ParameterCommit(ParameterType, bAvoidS0, out oCommitError);
        }

        public virtual SCommunicationError ParameterCommit(bool bAvoidS0, out ControlBoxXCP.EXCPCommitErrors oCommitError)
        {
            // Fills in PARAMETER_GLOBAL and keeps the caller's out parameter.
            return this.ParameterCommit(EParameterTypes.PARAMETER_GLOBAL, bAvoidS0, out oCommitError);
        }

        public virtual SCommunicationError ParameterCommit(EParameterTypes ParameterType, bool bAvoidS0, out ControlBoxXCP.EXCPCommitErrors oCommitError)
        {
            // Target of the overload chain; an override here changes the result of all four
            // overloads.
            oCommitError = ControlBoxXCP.EXCPCommitErrors.NONE;
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }
        #endregion Parameter Downloading...

        #region UserCommands...
        public virtual SCommunicationError UserCommand(byte[] aUserCommand, out byte[] aReceivedData, int iDataBytesToReceive)
        {
            // Zero-filled reply buffer of iDataBytesToReceive bytes, allocated even though nothing
            // is sent.
            aReceivedData = new byte[iDataBytesToReceive];
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError UserCommand(byte[] aCommand)
        {
            // Default: user commands are reported as not supported.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }
        #endregion UserCommands...

        #region Windows Communication standard Routines

        public virtual long WaitForBytesReceived(int iBytesToReceive)
        {
            // The one-argument overload returns -1, whereas the overload that also takes a timeout
            // returns 0. Callers that compare results must keep this difference in mind.
            return -1;
        }

        public virtual SCommunicationError WriteInternalProductInfo(Byte[] aInternalProductInfo)
        {
            // Default: writing the product information is reported as not supported.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError WriteIUCharacteristic(Byte[] aIUCharacteristic)
        {
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError WriteHWCalibrationData(Byte[] aHWCalibrationData)
        {
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError SetParametrizationTestMode()
        {
            // The test-mode, S0 reset, restart and both bootloader-entry defaults report NoError.
            // S0 reload, the clear commands and GotoBootloader report not supported.
            return new SCommunicationError(ECommunicationError.NoError);
        }

        public virtual SCommunicationError SendS0ResetCommand()
        {
            return new SCommunicationError(ECommunicationError.NoError);
        }

        public virtual SCommunicationError SendS0ReloadDefault()
        {
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError RestartDevice()
        {
            return new SCommunicationError(ECommunicationError.NoError);
        }

        public virtual SCommunicationError ClearFaultMemory()
        {
            // Default: clearing the fault memory is reported as not supported.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError ClearCurrents()
        {
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError ClearDriveStatistics()
        {
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        internal static long WaitMS(long lMilliseconds)
        {
            // DateTime ticks are 100 ns, so dividing by 10000 gives milliseconds. For 25 ms the
            // loop checks at about 0, 10 and 20 ms and exits near 30, returning about 30. Zero or
            // negative requests skip the loop.
            long lBegTick = DateTime.Now.Ticks;
            while ((DateTime.Now.Ticks - lBegTick) / 10000 < lMilliseconds)
            {
                System.Threading.Thread.Sleep(WAIT_THREAD_SLEEP_TIME);
                // Runs between sleeps so the wait does not freeze GUI updates. The check uses
                // wall-clock time, so changing the system clock shortens or lengthens the wait.
                Communication.GUIUpdate();
            }
            return (DateTime.Now.Ticks - lBegTick) / 10000;
        }

        public virtual long WaitForBytesReceived(int iBytesToReceive, int iTimeout)
        {
            return 0;
        }

        public long ReconnectAfterFlashing()
        {
            // The start tick is taken before the minimum wait, so that wait counts toward the
            // maximum. With the defaults, it sleeps 2000 ms, then retries Connect about every 150
            // ms until roughly 6000 ms have passed, then returns -1.
            long lBegTick = DateTime.Now.Ticks;
            int iSleep = 150;

            // Blocks the calling thread for the whole minimum without the GUI updates that WaitMS
            // performs.
            System.Threading.Thread.Sleep(ReconnectAfterFirmwareFlashTimeoutMin);

            // Connect runs at least once even when the minimum already equals or exceeds the
            // maximum, because the timeout is checked only after a failed attempt.
            while (Connect().IsError)
            {
                if (iSleep >= 0)
                    System.Threading.Thread.Sleep(iSleep);
                // Elapsed time includes each Connect call, so the last attempt can end later than
                // the maximum by the length of one Connect.
                if ((DateTime.Now.Ticks - lBegTick) / 10000 >= ReconnectAfterFirmwareFlashTimeoutMax)
                    return -1;
            }
            // On success this returns the total milliseconds since the call began, including the
            // initial minimum wait.
            return (DateTime.Now.Ticks - lBegTick) / 10000;
        }

        public virtual SCommunicationError EnterBootloader()
        {
            // Default: entering the bootloader reports NoError without doing anything.
            return new SCommunicationError(ECommunicationError.NoError);
        }

        public virtual SCommunicationError EnterROMBootloader()
        {
            return new SCommunicationError(ECommunicationError.NoError);
        }

        public virtual SCommunicationError GotoBootloader()
        {
            // Unlike the two Enter methods, GotoBootloader reports not supported by default.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        #endregion

        #region Usual Getter & Setter

        public string GetDeviceTypeName()
        {
            // Returns the name given to the protected constructor, or "None".
            return this.strCBName;
        }

        public EDevice GetDeviceTypeEnum()
        {
            return this.oCBType;
        }

        public EDeviceClasses GetDeviceClassEnum()
        {
            return oDeviceClass;
        }

        /// <summary>
        /// Production Data Command, reading data from control units
        /// </summary>
        /// <param name="sData"></param>
        /// <returns></returns>
        public virtual SCommunicationError ReadProductionData(out String sData)
        {
            // The out string is empty, not null, on the not-supported path; the string overload
            // below turns that result into null.
            sData = "";
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public String ReadProductionData()
        {
            String sData;

            // Any error result becomes null, and a successful read returns the string the virtual
            // overload produced.
            if (ReadProductionData(out sData).IsError)
            { return null; }

            return sData;
        }

        /// <summary>
        /// Production Data Command, reading raw data from control units
        /// </summary>
        /// <param name="aData">String representation, which was serialized into a raw byte array</param>
        /// <returns></returns>
        public virtual SCommunicationError ReadProductionDataRaw(out Byte[] aData)
        {
            // An empty array, not null, accompanies the not-supported result.
            aData = new byte[0];
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }


        /// <summary>
        /// Production Data Command, writing data to mutliple control units
        /// </summary>
        /// <param name="sProductionDataString"></param>
        public virtual SCommunicationError WriteProductionData(String sProductionDataString)
        {
            // Default: writing production data is reported as not supported.
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        /// <summary>
        /// Production Data Command, writing raw data to mutliple control units
        /// </summary>
        /// <param name="sProductionDataString"></param>
        public virtual SCommunicationError WriteProductionDataRaw(Byte[] aData)
        {
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }
        #endregion


        #region Fault Handling

        public virtual SCommunicationError ReadNumberOfLoggedFaults(out int iLoggedFaults)
        {
            // Reports zero logged faults with NoError, so callers see an empty fault log rather
            // than an error, although reading the entries themselves reports not supported.
            iLoggedFaults = 0;
            return new SCommunicationError(ECommunicationError.NoError);
        }

        public virtual SCommunicationError ReadFaultEntryDiagVersion(out Version DiagVersion)
        {
            // The out version is new Version() (0.0) when not supported.
            DiagVersion = new Version();
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError ReadFaultEntries(out List<Base.DataTypes.Fault.StructFaultEntry> SFaultEntries)
        {
            // An empty list, not null, is returned with the not-supported result.
            SFaultEntries = new List<Base.DataTypes.Fault.StructFaultEntry>();
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError ReadFaultEntry(out byte[] aDataRead, int iFaultEntryNumber, ref int iFaultEntryLength)
        {
            aDataRead = new byte[0];
            // The ref length is overwritten with -1, whatever value the caller passed in.
            iFaultEntryLength = -1;
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        public virtual SCommunicationError ReadFaultEntryLength(out int iFaultEntryLength)
        {
            // -1 marks an unknown entry length.
            iFaultEntryLength = -1;
            return new SCommunicationError(ECommunicationError.ControlboxCommandNotSupported);
        }

        #endregion Fault Handling


        #region Class Specific Information
        /// <summary>
        /// Return a list of supported Devices
        /// </summary>
        public static List<SDeviceClassification> SupportedDevices
        {
            get
            {
                // A new list is built on every read by concatenating five subclass lists in a
                // fixed order. Entries that appear in more than one list are kept, not removed.
                List<SDeviceClassification> oSupportedDevices = new List<SDeviceClassification>();

                oSupportedDevices.AddRange(UnknownXCPOnUARTControlbox.SupportedDevices);
                oSupportedDevices.AddRange(UnknownXCPOnCANControlbox.SupportedDevices);
                oSupportedDevices.AddRange(UnknownXCPOnLINControlbox.SupportedDevices);

                oSupportedDevices.AddRange(UnknownDORTERIOControlUnit.SupportedDevices);
                oSupportedDevices.AddRange(UnknownPDPControlUnit.SupportedDevices);

                return oSupportedDevices;
            }
        }

        /// <summary>
        /// Returns the supported bootloader(s) of the instantiated CB
        /// </summary>
        public virtual EBootloaderClasses SupportedBootloader
        {
            get
            {
                // The instance property forwards to the static one; a static member cannot be
                // overridden, so subclasses change the result through this virtual property.
                return SupportedBootloaderStatic;
            }
        }

        /// <summary>
        /// Returns the supported bootloader(s) of the instantiated CB 
        /// </summary>
        public static EBootloaderClasses SupportedBootloaderStatic
        {
            get
            {
                // The base class declares no bootloader support.
                return EBootloaderClasses.None;
            }
        }

        #endregion Class Specific Information


        #region Generic Static Helpers
        /// <summary>
        /// key: Firmware prodType, value: key: FirmwareType, value: DeviceClassification
        /// </summary>
        internal virtual Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> SupportedDeviceTypeDeviceVariantDisplayNames
        {
            // Maps product type to variant to a list of display entries. When a list holds several
            // entries, MFChannels decides between them in the lookups below.
            get { return dicSupportedCBVariantName; }
            set { dicSupportedCBVariantName = value; }
        }

        /// <summary>
        /// Starts empty for each instance, so until a table is assigned every lookup takes its "not
        /// found" path.
        /// </summary>
        protected Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();

        internal virtual Dictionary<EDevice, SProduct> SupportedCBType2ProdInfo
        {
            // Device-to-product table read by GetProductInfo and GetProductType.
            get { return dicSupportedCBType2ProdInfo; }
            set { dicSupportedCBType2ProdInfo = value; }
        }

        protected Dictionary<EDevice, SProduct> dicSupportedCBType2ProdInfo = new Dictionary<EDevice, SProduct>();

        public SProduct GetProductInfo(GarroVik.Communication.Base.DataTypes.EDevice oDevice)
        {
            // Missing devices yield default(SProduct). This differs from the static
            // GetSupportedProduct, which builds an explicit UNKNOWN product.
            if (SupportedCBType2ProdInfo.ContainsKey(oDevice))
            {
                return SupportedCBType2ProdInfo[oDevice];
            }
            return default(SProduct);
        }

        public EInternalProductType GetProductType(GarroVik.Communication.Base.DataTypes.EDevice oDevice)
        {
            if (SupportedCBType2ProdInfo.ContainsKey(oDevice))
            {
                return SupportedCBType2ProdInfo[oDevice].InternalProductType;
            }
            // NotDefined marks a device absent from this instance's table.
            return EInternalProductType.NotDefined;
        }

        public GarroVik.Communication.Base.DataTypes.EDevice GetDeviceType(EInternalProductType oProdType, EInternalProductVariant oProdVariant, int iMFChannels)
        {
            // Missing type or variant, or a null list, yields None. A single entry is returned
            // whatever the channel count. With entries for 2 and 4 channels, iMFChannels 4 picks
            // the second, while 3 yields Unknown.
            if (SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(oProdType) &&
                SupportedDeviceTypeDeviceVariantDisplayNames[oProdType].ContainsKey(oProdVariant))
            {
                List<SDeviceDisplay> DevDispList = SupportedDeviceTypeDeviceVariantDisplayNames[oProdType][oProdVariant];
                if (DevDispList == null)
                {
                    return (GarroVik.Communication.Base.DataTypes.EDevice.None);
                }
                else if (DevDispList.Count == 1)
                {
                    return (DevDispList[0].DeviceType);
                }
                else
                {
                    // An empty list also reaches this branch, and its result is Unknown.
                    GarroVik.Communication.Base.DataTypes.EDevice oDevice = GarroVik.Communication.Base.DataTypes.EDevice.Unknown;

                    foreach (SDeviceDisplay DevDisp in DevDispList)
                    {
                        if (DevDisp.MFChannels == iMFChannels)
                        {
                            oDevice = DevDisp.DeviceType;
                            break;
                        }
                    }
                    return oDevice;
                }
            }
            return (GarroVik.Communication.Base.DataTypes.EDevice.None);
        }

        public String GetDeviceDisplayName(EInternalProductType oProductType, EInternalProductVariant oProductVariant, int iMFChannels)
        {
            // The presence check must come before GetDeviceDefinition, which indexes both levels
            // without checking.
            if (SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(oProductType) &&
                SupportedDeviceTypeDeviceVariantDisplayNames[oProductType].ContainsKey(oProductVariant))
            {
                // GetDeviceDefinition returns an entry named "Unknown" when it finds no match, so
                // this returns "Unknown" in that case as well.
                return (GetDeviceDefinition(oProductType, oProductVariant, iMFChannels).DisplayName);
            }
            return "Unknown";
        }

        public String GetDongleDeviceDisplayName(EInternalProductType oProductType, EInternalProductVariant oProductVariant, int iMFChannels)
        {
            if (SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(oProductType) &&
                SupportedDeviceTypeDeviceVariantDisplayNames[oProductType].ContainsKey(oProductVariant))
            {
                // Same resolution as GetDeviceDisplayName, but it returns the entry's dongle
                // display name.
                return (GetDeviceDefinition(oProductType, oProductVariant, iMFChannels).DongleDisplayName);
            }
            return "Unknown";
        }

        private SDeviceDisplay GetDeviceDefinition(EInternalProductType oProductType, EInternalProductVariant oProductVariant, int iMFChannels)
        {
            // Indexes both dictionary levels directly and throws KeyNotFoundException if a caller
            // skipped the presence check.
            List<SDeviceDisplay> DevDispList = SupportedDeviceTypeDeviceVariantDisplayNames[oProductType][oProductVariant];
            if (DevDispList == null)
            {
                return new SDeviceDisplay(GarroVik.Communication.Base.DataTypes.EDevice.Unknown, "Unknown", "Unknown");
            }
            else if (DevDispList.Count == 1)
            {
                // A single entry is taken without comparing MFChannels.
                return DevDispList[0];
            }
            else
            {
                foreach (SDeviceDisplay DevDisp in DevDispList)
                {
                    if (DevDisp.MFChannels == iMFChannels)
                    {
                        return DevDisp;
                    }
                }
            }
            // Reached when the list is empty or no entry's MFChannels matches; the placeholder
            // entry carries the Unknown type and "Unknown" names.
            return new SDeviceDisplay(GarroVik.Communication.Base.DataTypes.EDevice.Unknown, "Unknown", "Unknown");
        }

        internal virtual Dictionary<String, EDevice> SupportedDeviceNameEnums
        {
            // Maps a reported device name straight to a device type; GetDeviceType checks it
            // before any product-info lookup.
            get { return dicSupportedCBNameEnum; }
            set { dicSupportedCBNameEnum = value; }
        }

        protected Dictionary<String, EDevice> dicSupportedCBNameEnum = new Dictionary<string, EDevice>();

        #region to be kept - FlashTool
        internal GarroVik.Communication.Base.DataTypes.EDevice GetDeviceType(StructVersionInfo SVersionInfo)
        {
            // Resolves the given version record against this instance's own tables.
            return GetDeviceType(this, SVersionInfo);
        }

        internal GarroVik.Communication.Base.DataTypes.EDevice GetDeviceType()
        {
            // Uses the record currently stored on this instance.
            return (GetDeviceType(this, ControlboxVersionInfo));
        }

        internal GarroVik.Communication.Base.DataTypes.EDevice GetDeviceType(ControlBox oDevice, String sDeviceName, String sProductInfo)
        {
            try
            {
                // The product-info string is parsed first, inside the try, so a parse failure ends
                // as EDevice.Unknown even when the name alone would have matched.
                SInternalProductInfo stProdInfo = new SInternalProductInfo(sProductInfo);

                #region look at DeviceName
                // The null check is required because Dictionary.ContainsKey throws on a null key.
                // A name match wins over any product-info match.
                if (sDeviceName != null && oDevice.SupportedDeviceNameEnums.ContainsKey(sDeviceName))
                {
                    return (oDevice.SupportedDeviceNameEnums[sDeviceName]);
                }
                #endregion

                #region look at ProductInfo
                else if (oDevice.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(stProdInfo.InternalProductType) &&
                         oDevice.SupportedDeviceTypeDeviceVariantDisplayNames[stProdInfo.InternalProductType].ContainsKey(stProdInfo.ProductVariant))
                {
                    List<SDeviceDisplay> DevDispList = oDevice.SupportedDeviceTypeDeviceVariantDisplayNames[stProdInfo.InternalProductType][stProdInfo.ProductVariant];
                    if (DevDispList == null)
                    {
                        // A null list yields the placeholder type chosen from oDevice's runtime
                        // class.
                        return (GetUnknownDeviceType(oDevice));
                    }
                    else if (DevDispList.Count == 1)
                    {
                        return (DevDispList[0].DeviceType);
                    }
                    else
                    {
                        // Starts from the subclass placeholder and keeps it unless an entry's
                        // MFChannels equals the parsed channel count.
                        GarroVik.Communication.Base.DataTypes.EDevice oDevice1 = oDevice.GetUnknownDeviceType(oDevice);

                        foreach (SDeviceDisplay DevDisp in DevDispList)
                        {
                            if (DevDisp.MFChannels == stProdInfo.MFChannels)
                            {
                                oDevice1 = DevDisp.DeviceType;
                                break;
                            }
                        }
                        return oDevice1;
                    }
                }
                else
                {
                    return (GetUnknownDeviceType(oDevice));
                }
                #endregion
            }
            catch (Exception)
            {
                // Any exception yields the generic Unknown, not the subclass-specific placeholder
                // that the normal fallback returns.
                return GarroVik.Communication.Base.DataTypes.EDevice.Unknown;
            }
        }

        internal virtual GarroVik.Communication.Base.DataTypes.EDevice GetDeviceType(ControlBox oDevice, StructVersionInfo SVersionInfo)
        {
            try
            {
                #region look at DeviceName
                // Same order as the string overload: the exact DeviceName is looked up first, then
                // product type, variant and channel count from the record.
                if (SVersionInfo.DeviceName != null && oDevice.SupportedDeviceNameEnums.ContainsKey(SVersionInfo.DeviceName))
                {
                    return (oDevice.SupportedDeviceNameEnums[SVersionInfo.DeviceName]);
                }
                #endregion

                #region look at ProductInfo
                else if (oDevice.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(SVersionInfo.InternalProductType) &&
                         oDevice.SupportedDeviceTypeDeviceVariantDisplayNames[SVersionInfo.InternalProductType].ContainsKey(SVersionInfo.ProductVariant))
                {
                    List<SDeviceDisplay> DevDispList = oDevice.SupportedDeviceTypeDeviceVariantDisplayNames[SVersionInfo.InternalProductType][SVersionInfo.ProductVariant];
                    if (DevDispList == null)
                    {
                        return (GetUnknownDeviceType(oDevice));
                    }
                    else if (DevDispList.Count == 1)
                    {
                        return (DevDispList[0].DeviceType);
                    }
                    else
                    {
                        // Placeholder unless an entry's MFChannels equals SVersionInfo.MFChannels;
                        // the first match wins.
                        GarroVik.Communication.Base.DataTypes.EDevice oDevice1 = oDevice.GetUnknownDeviceType(oDevice);

                        foreach (SDeviceDisplay DevDisp in DevDispList)
                        {
                            if (DevDisp.MFChannels == SVersionInfo.MFChannels)
                            {
                                oDevice1 = DevDisp.DeviceType;
                                break;
                            }
                        }
                        return oDevice1;
                    }
                }
                else
                {
                    // Product type or variant missing from the table falls back to the
                    // runtime-class placeholder.
                    return (GetUnknownDeviceType(oDevice));
                }
                #endregion
            }
            catch (Exception)
            {
                // Exceptions raised in the lookups are turned into the generic Unknown.
                return GarroVik.Communication.Base.DataTypes.EDevice.Unknown;
            }
        }

        private GarroVik.Communication.Base.DataTypes.EDevice GetUnknownDeviceType(ControlBox oDevice)
        {
            // Exact type equality: a class derived from one of these types matches none of the
            // branches and gets the generic Unknown.
            if (oDevice.GetType()               == typeof(UnknownXCPOnUARTControlbox))
            {
                return (GarroVik.Communication.Base.DataTypes.EDevice.UnknownXCP);
            }
            else if (oDevice.GetType()          == typeof(UnknownXCPOnCANControlbox))
            {
                return (GarroVik.Communication.Base.DataTypes.EDevice.UnknownXCPOnCAN);
            }
            else if (oDevice.GetType()          == typeof(UnknownXCPOnLINControlbox))
            {
                // This refinement reads oDevice's stored record, not the record passed to
                // GetDeviceType. For HamsterDrive, firmware 1.5 gives Dynamic_Motion, 2.0 gives
                // DMDinline, and 3.0 or any other product gives UnknownXCPOnLIN.
                if (oDevice.ControlboxVersionInfo.ProductType == EProductType.HamsterDrive && oDevice.ControlboxVersionInfo.FirmwareVersion.CompareTo(new Version(1, 0)) >= 0 && oDevice.ControlboxVersionInfo.FirmwareVersion.CompareTo(new Version(2, 0)) < 0)
                {
                    return (GarroVik.Communication.Base.DataTypes.EDevice.Dynamic_Motion);
                }
                else if (oDevice.ControlboxVersionInfo.ProductType == EProductType.HamsterDrive && oDevice.ControlboxVersionInfo.FirmwareVersion.CompareTo(new Version(2, 0)) >= 0 && oDevice.ControlboxVersionInfo.FirmwareVersion.CompareTo(new Version(3, 0)) < 0)
                {
                    return (GarroVik.Communication.Base.DataTypes.EDevice.DMDinline);
                }
                else
                {
                    return (GarroVik.Communication.Base.DataTypes.EDevice.UnknownXCPOnLIN);
                }
            }
            else if (oDevice.GetType()          == typeof(UnknownDORTERIOControlUnit))
            {
                return (GarroVik.Communication.Base.DataTypes.EDevice.UnknownHandsetDevice);
            }
            else if (oDevice.GetType()          == typeof(UnknownLogicXControlbox))
            {
                return (GarroVik.Communication.Base.DataTypes.EDevice.UnknownLogicX);
            }
            else if (oDevice.GetType()          == typeof(UnknownCBXXControlbox))
            {
                return (GarroVik.Communication.Base.DataTypes.EDevice.UnknownCBXX);
            }
    
            // Reached for the base class itself and for any type not listed above.
            return (GarroVik.Communication.Base.DataTypes.EDevice.Unknown);
        }

        internal virtual void SetDeviceDisplayName(ControlBox oDevice, ref StructVersionInfo SVersionInfo)
        {
            // Virtual hook whose base version applies the shared static resolution.
            SetDeviceDisplayNameCB(oDevice, ref SVersionInfo);
        }

        public static void SetDeviceDisplayNameCB(ControlBox oDevice, ref StructVersionInfo SVersionInfo)
        {
            // Because the record is passed by ref and replaced, the caller's variable ends up
            // holding the new record. A null list, an empty list or no MFChannels match all give
            // "Unknown".
            if (oDevice.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(SVersionInfo.InternalProductType) &&
                oDevice.SupportedDeviceTypeDeviceVariantDisplayNames[SVersionInfo.InternalProductType].ContainsKey(SVersionInfo.ProductVariant))
            {
                List<SDeviceDisplay> DevDispList1 = oDevice.SupportedDeviceTypeDeviceVariantDisplayNames[SVersionInfo.InternalProductType][SVersionInfo.ProductVariant];
                if (DevDispList1 == null)
                {
                    SVersionInfo = new StructVersionInfo(SVersionInfo, "Unknown");
                }
                else if (DevDispList1.Count == 1)
                {
                    SVersionInfo = new StructVersionInfo(SVersionInfo, DevDispList1[0].DisplayName);
                }
                else
                {
                    // Tracks whether any entry matched, so the fallback below can assign "Unknown"
                    // otherwise.
                    bool bSet = false;
                    foreach (SDeviceDisplay DevDisp in DevDispList1)
                    {
                        if (DevDisp.MFChannels == SVersionInfo.MFChannels)
                        {
                            SVersionInfo = new StructVersionInfo(SVersionInfo, DevDisp.DisplayName);
                            bSet = true;
                            break;
                        }
                    }
                    if (!bSet)
                    {
                        SVersionInfo = new StructVersionInfo(SVersionInfo, "Unknown");
                    }
                }
            }
            else
            {
                // When the table has no entry for this type and variant, the record's own
                // DeviceName becomes the display name.
                SVersionInfo = new StructVersionInfo(SVersionInfo, SVersionInfo.DeviceName);
            }

            // The suffix step always runs, even after "Unknown" or the DeviceName fallback was
            // chosen.
            AddDeviceDisplayNameSuffix(oDevice, ref SVersionInfo);
        }
        #endregion

        private static void AddDeviceDisplayNameSuffix(ControlBox oDevice, ref StructVersionInfo SVersionInfo)
        {
            // Only SMART_NEO and SMART_NEO_2G records with the COMPACT_ECO variant get a suffix.
            // With SensorEnabled, a display name "Name" becomes "Name-C2.1"; otherwise it becomes
            // "Name-C2.0".
            switch (SVersionInfo.InternalProductType)
            {
                case EInternalProductType.SMART_NEO:
                case EInternalProductType.SMART_NEO_2G:
                    if (SVersionInfo.ProductVariant == EInternalProductVariant.COMPACT_ECO)
                    {
                        if (SVersionInfo.SensorEnabled)
                        {
                            SVersionInfo = new StructVersionInfo(SVersionInfo, SVersionInfo.DisplayName + "-C2.1");
                        }
                        else
                        {
                            SVersionInfo = new StructVersionInfo(SVersionInfo, SVersionInfo.DisplayName + "-C2.0");
                        }
                    }
                    break;

                default:
                    break;
            }
        }

        #endregion Generic Static Helpers
      

        #region ToString
        public override string ToString()
        {
            // The addresses print as hyphen-separated hex pairs via BitConverter.ToString, which
            // throws if either address array is null. The class, type and name come from the
            // construction-time identity.
            return string.Format("DeviceClass: {0} DeviceType: {1} DeviceName: {2} NNID: {3} SendAddress: {4} ReceiveAddress: {5}", this.GetDeviceClassEnum().ToString(), this.GetDeviceTypeEnum().ToString(), this.GetDeviceTypeName(), this.ControlboxVersionInfo.NetworkNodeIdentification.ToString(), BitConverter.ToString(this.ControlboxVersionInfo.SendAddress), BitConverter.ToString(this.ControlboxVersionInfo.ReceiveAddress));
        }
        #endregion
    }
}
