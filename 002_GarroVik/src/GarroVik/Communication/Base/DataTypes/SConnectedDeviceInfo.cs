/*
 * Describes a device found on a connection and gives such entries a total order for sorting and
 * matching. The nested SDeviceInfo holds the connection, device and bootloader types plus
 * component versions. Its compareInternal walks these keys in a fixed order, and two flags decide
 * whether config or factory and adaptive versions break ties. The outer Compare reuses that walk
 * with config versions included, then breaks ties by device ID, device object identity and display
 * text. The constructors fill the info either from explicit arguments or from a control box's or
 * bootloader's version info, and set unset versions to 0.0.0.0.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.CB;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.Communication.Base.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SConnectedDeviceInfo : IComparable, System.Collections.IComparer
    {
        /// <summary>
        /// Holds the ordering keys. Both comparers read this field when an operand is a boxed
        /// SConnectedDeviceInfo rather than a bare SDeviceInfo.
        /// </summary>
        public SDeviceInfo DeviceInfo;
        public Boolean Connection;
        public Boolean InvalidBranding;
        /// <summary>
        /// May be null. When it is, Compare skips its identity step and ToFullString leaves out the
        /// device section.
        /// </summary>
        public IDevice ConnectedDevice;
        public String DisplayNameAndVersion;
        /// <summary>
        /// Checked only after every DeviceInfo key ties, ignoring case under the invariant culture.
        /// The constructors default it to an empty string.
        /// </summary>
        public String DeviceID;

        /// <summary>
        /// Holds the type and version keys. It can be compared either on its own or wrapped in an
        /// SConnectedDeviceInfo, since compareInternal unwraps the outer struct.
        /// </summary>
        public struct SDeviceInfo : IComparable, System.Collections.IComparer
        {
            public EDeviceConnectionType ConnectionType;
            public EDevice DeviceType;
            public EBootloader BootloaderType;
            public System.Version DeviceVersion;
            public System.Version ConfigVersion;
            public System.Version FactoryParameterVersion;
            public System.Version AdaptiveParameterVersion;
            public System.Version BluetoothFirmwareVersion;
            public System.Version WIFIFirmwareVersion;
            public SDeviceInfo(Boolean bInit)
            {
                this.ConnectionType = EDeviceConnectionType.NONE;
                this.DeviceType = EDevice.None;
                this.BootloaderType = EBootloader.None;
                this.DeviceVersion = new Version(0, 0, 0, 0);
                this.ConfigVersion = new Version(0, 0, 0, 0);
                this.FactoryParameterVersion = new Version(0, 0, 0, 0);
                this.AdaptiveParameterVersion = new Version(0, 0, 0, 0);
                this.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
                this.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
            } 
            /// <summary>
            /// Compares this entry with obj on the types and device version, then on factory and
            /// adaptive parameter versions, while skipping the config version.
            /// </summary>
            public int CompareToVersion(Object obj)
            {
                return compareInternal(this, obj, false, true);
            }
            /// <summary>
            /// Uses the same key set as CompareToVersion but for two arbitrary operands. Fields of
            /// the instance it is called on are not read.
            /// </summary>
            public int CompareAdaptiveFactoryVersion(Object x, Object y)
            {
                return compareInternal(x, y, false, true);
            }
            /// <summary>
            /// Lets the caller choose which version levels break a tie on the device version. With
            /// both flags set, the order is device, config, factory, then adaptive version.
            /// </summary>
            public int CompareTo(Object obj, Boolean bCompareConfigVersion, Boolean bCompareFactoryAdaptiveVersion)
            {
                return compareInternal(this, obj, bCompareConfigVersion, bCompareFactoryAdaptiveVersion);
            }
            public int CompareAdaptiveFactoryVersion(Object x, Object y, Boolean bCompareConfigVersion, Boolean bCompareFactoryAdaptiveVersion)
            {
                return compareInternal(x, y, bCompareConfigVersion, bCompareFactoryAdaptiveVersion);
            }
            /// <summary>
            /// This is the default ordering used for sorting. Through Compare it includes the
            /// config version and leaves out factory and adaptive versions.
            /// </summary>
            public int CompareTo(Object obj)
            {
                return this.Compare(this, obj);
            }
            public int Compare(Object x, Object y)
            {
                return compareInternal(x, y, true, false);
            }
            /// <summary>
            /// Returns the first non-zero result from connection type, device type, bootloader
            /// type, the mixed-entry rule, device version, and then the optional config, factory
            /// and adaptive versions. It returns 0 only if every checked key ties.
            /// </summary>
            private int compareInternal(Object x, Object y, Boolean bCompareConfigVersion, Boolean bCompareFactoryAdaptiveVersion)
            {
                int iComparisonResult = 0;

                // Any exception, from a cast, a null operand or a null version on the left, makes
                // the result -1.
                try
                {

                    SDeviceInfo oLeftObj;
                    // This is an exact type check, so only a boxed SConnectedDeviceInfo is
                    // unwrapped. Anything else is cast to SDeviceInfo, and a null or foreign
                    // operand throws into the catch.
                    if (x.GetType() == typeof(SConnectedDeviceInfo))
                    {
                        oLeftObj = ((SConnectedDeviceInfo)x).DeviceInfo;
                    }
                    else
                    {
                        oLeftObj = (SDeviceInfo)x;
                    }
                    SDeviceInfo oRightObj;
                    if (y.GetType() == typeof(SConnectedDeviceInfo))
                    {
                        oRightObj = ((SConnectedDeviceInfo)y).DeviceInfo;
                    }
                    else
                    {
                        oRightObj = (SDeviceInfo)y;
                    }
                    // Enum keys compare by their underlying integers. For example, if the left
                    // connection type is 1 and the right one is 3, the result is -1 and no later
                    // key is looked at.
                    if (oLeftObj.ConnectionType != oRightObj.ConnectionType)
                    {
                        if ((int)oLeftObj.ConnectionType < (int)oRightObj.ConnectionType)
                        {
                            iComparisonResult = -1;
                        }
                        else
                        {
                            iComparisonResult = 1;
                        }
                    }
                    if (iComparisonResult == 0)
                    {
                        if (oLeftObj.DeviceType != oRightObj.DeviceType)
                        {
                            if ((int)oLeftObj.DeviceType < (int)oRightObj.DeviceType)
                            {
                                iComparisonResult = -1;
                            }
                            else
                            {
                                iComparisonResult = 1;
                            }
                        }
                    }
                    if (iComparisonResult == 0)
                    {
                        if (oLeftObj.BootloaderType != oRightObj.BootloaderType)
                        {
                            if ((int)oLeftObj.BootloaderType < (int)oRightObj.BootloaderType)
                            {
                                iComparisonResult = -1;
                            }
                            else
                            {
                                iComparisonResult = 1;
                            }
                        }
                    }
                    // On Mix Connection
                    if (iComparisonResult == 0)
                    {
                        // Earlier steps left the device and bootloader types equal, so this branch
                        // is taken only when both sides have a device type and a bootloader type
                        // above None. In that case the left bootloader check yields -1.
                        if (((int)oLeftObj.DeviceType > (int)EDevice.None && (int)oRightObj.BootloaderType > (int)EBootloader.None)
                                || ((int)oRightObj.DeviceType > (int)EDevice.None && (int)oLeftObj.BootloaderType > (int)EBootloader.None))
                        {
                            if ((int)oLeftObj.BootloaderType > (int)EBootloader.None)
                            {
                                iComparisonResult = -1;
                            }
                            else
                            {
                                iComparisonResult = 1;
                            }
                        }
                    }

                    if (iComparisonResult == 0)
                    {
                        // If either device version is null, the version stage is skipped entirely
                        // and the result stays 0.
                        if ((oLeftObj.DeviceVersion != null) && (oRightObj.DeviceVersion != null))
                        {
                            iComparisonResult = oLeftObj.DeviceVersion.CompareTo(oRightObj.DeviceVersion);
                            if (bCompareConfigVersion)
                            {
                                if (iComparisonResult == 0)
                                {
                                    // A null right-hand version makes the left side greater,
                                    // because Version.CompareTo(null) returns 1. A null left-hand
                                    // version throws, and the catch returns -1.
                                    iComparisonResult = oLeftObj.ConfigVersion.CompareTo(oRightObj.ConfigVersion);
                                }
                            }
                            if (bCompareFactoryAdaptiveVersion)
                            {
                                if (iComparisonResult == 0)
                                {
                                    // The adaptive version is consulted only when the factory
                                    // versions tie.
                                    iComparisonResult = oLeftObj.FactoryParameterVersion.CompareTo(oRightObj.FactoryParameterVersion);
                                    if (iComparisonResult == 0)
                                    {
                                        iComparisonResult = oLeftObj.AdaptiveParameterVersion.CompareTo(oRightObj.AdaptiveParameterVersion);
                                    }
                                }
                            }
                        }
                    }

                }
                catch (Exception)
                {
                    iComparisonResult = -1;
                }

                return iComparisonResult;
            }
        }

        /// <summary>
        /// Creates an entry with no connection type, device or versions. DeviceID and the display
        /// text are empty strings.
        /// </summary>
        public SConnectedDeviceInfo(Boolean bConnection)
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = null;
            this.DeviceID = "";
            this.DisplayNameAndVersion = "";
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = EDeviceConnectionType.NONE;
            this.DeviceInfo.DeviceType = EDevice.None;
            this.DeviceInfo.BootloaderType = EBootloader.None;
            this.DeviceInfo.DeviceVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.ConfigVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.FactoryParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.AdaptiveParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
        }

        /// <summary>
        /// Records only the connection type and optional ID. The device reference stays null, so
        /// the identity step of Compare is skipped for this entry.
        /// </summary>
        public SConnectedDeviceInfo(Boolean bConnection, EDeviceConnectionType oCBTypeEnum, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = null;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = "";
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = EDevice.None;
            this.DeviceInfo.BootloaderType = EBootloader.None;
            this.DeviceInfo.DeviceVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.ConfigVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.FactoryParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.AdaptiveParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
        }

        public SConnectedDeviceInfo(bool bConnection, IDevice oConnectedDevice, EDeviceConnectionType oCBTypeEnum, String sDisplayNameAndVersion, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = sDisplayNameAndVersion;
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = EDevice.None;
            this.DeviceInfo.BootloaderType = EBootloader.None;
            this.DeviceInfo.DeviceVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.ConfigVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.FactoryParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.AdaptiveParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
        }

        /// <summary>
        /// Takes the given info as is, so a default SDeviceInfo keeps null versions.
        /// compareInternal then skips the version stage, and ToFullString prints those versions as
        /// empty.
        /// </summary>
        public SConnectedDeviceInfo(bool bConnection, IDevice oConnectedDevice, SDeviceInfo oDeviceInfo, String sDisplayNameAndVersion, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = sDisplayNameAndVersion;
            this.DeviceInfo = oDeviceInfo;
        }
        /// <summary>
        /// ConfigVersion receives the same value as the device version, so a comparison with config
        /// versions included gives the same result as the device version step.
        /// </summary>
        public SConnectedDeviceInfo(bool bConnection, EDeviceConnectionType oCBTypeEnum, IDevice oConnectedDevice, EDevice oDeviceType, System.Version oDeviceVersion, String sDisplayNameAndVersion, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = sDisplayNameAndVersion;
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = oDeviceType;
            this.DeviceInfo.BootloaderType = EBootloader.None;
            this.DeviceInfo.DeviceVersion = oDeviceVersion;
            this.DeviceInfo.ConfigVersion = oDeviceVersion;
            this.DeviceInfo.FactoryParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.AdaptiveParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
        }

        /// <summary>
        /// Reads the type and all six versions from the control box's version info, so
        /// oConnectedDevice must not be null. The display text comes from the caller.
        /// </summary>
        public SConnectedDeviceInfo(bool bConnection, EDeviceConnectionType oCBTypeEnum, IControlBox oConnectedDevice, String sDisplayNameAndVersion, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = sDisplayNameAndVersion;
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = oConnectedDevice.DeviceType;
            this.DeviceInfo.BootloaderType = EBootloader.None;
            this.DeviceInfo.DeviceVersion = oConnectedDevice.ControlboxVersionInfo.FirmwareVersion;
            this.DeviceInfo.ConfigVersion = oConnectedDevice.ControlboxVersionInfo.ConfigVersion;
            this.DeviceInfo.FactoryParameterVersion = oConnectedDevice.ControlboxVersionInfo.FactoryConfigVersion; 
            this.DeviceInfo.AdaptiveParameterVersion = oConnectedDevice.ControlboxVersionInfo.AdaptiveConfigVersion;
            this.DeviceInfo.BluetoothFirmwareVersion = oConnectedDevice.ControlboxVersionInfo.BLEFirmwareVersion;
            this.DeviceInfo.WIFIFirmwareVersion = oConnectedDevice.ControlboxVersionInfo.WIFIFirmwareVersion;
        }

        public SConnectedDeviceInfo(bool bConnection, EDeviceConnectionType oCBTypeEnum, IControlBox oConnectedDevice, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = oConnectedDevice.ControlboxVersionInfo.DisplayName + " " + oConnectedDevice.ControlboxVersionInfo.FirmwareVersion.ToString();
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = oConnectedDevice.DeviceType;
            this.DeviceInfo.BootloaderType = EBootloader.None;
            this.DeviceInfo.DeviceVersion = oConnectedDevice.ControlboxVersionInfo.FirmwareVersion;
            this.DeviceInfo.ConfigVersion = oConnectedDevice.ControlboxVersionInfo.ConfigVersion;
            this.DeviceInfo.FactoryParameterVersion = oConnectedDevice.ControlboxVersionInfo.FactoryConfigVersion;
            this.DeviceInfo.AdaptiveParameterVersion = oConnectedDevice.ControlboxVersionInfo.AdaptiveConfigVersion;
            this.DeviceInfo.BluetoothFirmwareVersion = oConnectedDevice.ControlboxVersionInfo.BLEFirmwareVersion;
            this.DeviceInfo.WIFIFirmwareVersion = oConnectedDevice.ControlboxVersionInfo.WIFIFirmwareVersion;
        }

        /// <summary>
        /// Like the overload at 264, but with a separate config version.
        /// </summary>
        public SConnectedDeviceInfo(bool bConnection, EDeviceConnectionType oCBTypeEnum, IDevice oConnectedDevice, EDevice oDeviceType, System.Version oDeviceVersion, System.Version oConfigVersion, String sDisplayNameAndVersion, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = sDisplayNameAndVersion;
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = oDeviceType;
            this.DeviceInfo.BootloaderType = EBootloader.None;
            this.DeviceInfo.DeviceVersion = oDeviceVersion;
            this.DeviceInfo.ConfigVersion = oConfigVersion;
            this.DeviceInfo.FactoryParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.AdaptiveParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
        }
        /// <summary>
        /// Sets all four compared versions explicitly. The Bluetooth and WiFi versions stay at
        /// 0.0.0.0.
        /// </summary>
        public SConnectedDeviceInfo(bool bConnection, EDeviceConnectionType oCBTypeEnum, IDevice oConnectedDevice, EDevice oDeviceType, System.Version oDeviceVersion, System.Version oConfigVersion, System.Version oFactoryVersion, System.Version oAdaptiveVersion, String sDisplayNameAndVersion, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = sDisplayNameAndVersion;
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = oDeviceType;
            this.DeviceInfo.BootloaderType = EBootloader.None; 
            this.DeviceInfo.DeviceVersion = oDeviceVersion;
            this.DeviceInfo.ConfigVersion = oConfigVersion;
            this.DeviceInfo.FactoryParameterVersion = oFactoryVersion;
            this.DeviceInfo.AdaptiveParameterVersion = oAdaptiveVersion;
            this.DeviceInfo.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
        }

        public SConnectedDeviceInfo(bool bConnection, EDeviceConnectionType oCBTypeEnum, IBootloader oConnectedDevice, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = "Bootloader " + oConnectedDevice.BootloaderVersionInfo.SWVersion.ToString(3);
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = EDevice.None;
            this.DeviceInfo.BootloaderType = oConnectedDevice.BootloaderVersionInfo.BootloaderType;
            this.DeviceInfo.DeviceVersion = oConnectedDevice.BootloaderVersionInfo.SWVersion;
            this.DeviceInfo.ConfigVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.FactoryParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.AdaptiveParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
        }

        /// <summary>
        /// Same as the overload above, except that the caller supplies the display text.
        /// </summary>
        public SConnectedDeviceInfo(bool bConnection, EDeviceConnectionType oCBTypeEnum, IBootloader oConnectedDevice, String sDisplayNameAndVersion, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = sDisplayNameAndVersion;
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = EDevice.None;
            this.DeviceInfo.BootloaderType = oConnectedDevice.BootloaderVersionInfo.BootloaderType; 
            this.DeviceInfo.DeviceVersion = oConnectedDevice.BootloaderVersionInfo.SWVersion;
            this.DeviceInfo.ConfigVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.FactoryParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.AdaptiveParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
        }

        /// <summary>
        /// Describes a bootloader entry from explicit values. DeviceType stays None, so the
        /// mixed-entry rule in compareInternal does not involve this entry unless the other side
        /// has a device type.
        /// </summary>
        public SConnectedDeviceInfo(bool bConnection, EDeviceConnectionType oCBTypeEnum, IDevice oConnectedDevice, EBootloader oBootloaderType, System.Version oBootloaderVersion, String sDisplayNameAndVersion, String sDeviceID = "")
        {
            this.Connection = bConnection;
            this.InvalidBranding = false;
            this.ConnectedDevice = oConnectedDevice;
            this.DeviceID = sDeviceID;
            this.DisplayNameAndVersion = sDisplayNameAndVersion;
            this.DeviceInfo = new SDeviceInfo(true);
            this.DeviceInfo.ConnectionType = oCBTypeEnum;
            this.DeviceInfo.DeviceType = EDevice.None;
            this.DeviceInfo.BootloaderType = oBootloaderType;
            this.DeviceInfo.DeviceVersion = oBootloaderVersion;
            this.DeviceInfo.ConfigVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.FactoryParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.AdaptiveParameterVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.BluetoothFirmwareVersion = new Version(0, 0, 0, 0);
            this.DeviceInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
        }

        /// <summary>
        /// Orders this entry against obj through the full chain in Compare.
        /// </summary>
        public int CompareTo(Object obj)
        {
            return this.Compare(this, obj);
        }

        /// <summary>
        /// Orders by the DeviceInfo keys with config versions included, then by device ID, by
        /// device object identity, and last by display text.
        /// </summary>
        public int Compare(Object x, Object y)
        {
            // Only x and y reach compareInternal here. This instance's own DeviceInfo plays no
            // part.
            int iComparisonResult = this.DeviceInfo.Compare(x, y);

            if (iComparisonResult == 0)
            {
                // Reached only on a tie. From this point both operands must be boxed
                // SConnectedDeviceInfo values.
                SConnectedDeviceInfo oLeftObj = (SConnectedDeviceInfo)x;
                SConnectedDeviceInfo oRightObj = (SConnectedDeviceInfo)y;

                // For example, "ab12" and "AB12" compare as equal here, and the next step decides.
                iComparisonResult = String.Compare(oLeftObj.DeviceID, oRightObj.DeviceID, StringComparison.InvariantCultureIgnoreCase);
                if (iComparisonResult == 0)
                {
                    // Device objects are compared by reference. Two distinct non-null objects
                    // are ordered by their identity hash code. If either is null, this step
                    // adds nothing and the display text decides.
                    if ((oLeftObj.ConnectedDevice != null) && (oRightObj.ConnectedDevice != null))
                    {
                        if (oLeftObj.ConnectedDevice == oRightObj.ConnectedDevice)
                        {
                            iComparisonResult = 0;
                        }
                        else
                        {
                            // Two distinct objects with the same identity hash code still give 0
                            // here, which leaves the decision to the display text.
                            iComparisonResult = System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(oLeftObj.ConnectedDevice).CompareTo(System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(oRightObj.ConnectedDevice));
                        }
                    }
                }
                if (iComparisonResult == 0)
                {
                    // String.Compare puts a null string before any non-null one, so an entry with
                    // null display text sorts first at this step.
                    iComparisonResult = String.Compare(oLeftObj.DisplayNameAndVersion, oRightObj.DisplayNameAndVersion , StringComparison.InvariantCultureIgnoreCase);
                }
            }
            return iComparisonResult;
        }

        /// <summary>
        /// Returns an empty string. ToFullString gives the multi-line readable form.
        /// </summary>
        public override string ToString()
        {
            return "";
        }

        /// <summary>
        /// Builds one "label, tabs, value" line per field. The tab counts line the values up in a
        /// column.
        /// </summary>
        public string ToFullString()
        {
            System.Text.StringBuilder oSb = new System.Text.StringBuilder();
            // DeviceID and DisplayNameAndVersion must be non-null, because ToString is called on
            // them directly. Every constructor sets both, but default(SConnectedDeviceInfo) leaves
            // them null.
            oSb.AppendLine("DeviceID:" + new String('\t', 2) + this.DeviceID.ToString());
            oSb.AppendLine("Device:" + new String('\t', 3) + this.DisplayNameAndVersion.ToString());
            oSb.AppendLine("DeviceType:" + new String('\t', 2) + this.DeviceInfo.DeviceType.ToString());
            // The ?. operator turns a null version into empty text instead of an exception.
            oSb.AppendLine("DeviceVersion:" + new String('\t', 2) + this.DeviceInfo.DeviceVersion?.ToString());
            oSb.AppendLine("ConfigVersion:" + new String('\t', 2) + this.DeviceInfo.ConfigVersion?.ToString());
            oSb.AppendLine("FactoryParamterVersion:" + new String('\t', 1) + this.DeviceInfo.FactoryParameterVersion?.ToString());
            oSb.AppendLine("AdaptiveParameterVersion:" + new String('\t', 1) + this.DeviceInfo.AdaptiveParameterVersion?.ToString());
            oSb.AppendLine("BluetoothVersion:" + new String('\t', 2) + this.DeviceInfo.BluetoothFirmwareVersion?.ToString());
            oSb.AppendLine("WifiVersion:" + new String('\t', 2) + this.DeviceInfo.WIFIFirmwareVersion?.ToString());
            // Appends the device's own text below a line of 80 dashes, but only when a device
            // reference is held.
            if (this.ConnectedDevice != null)
            {
                oSb.AppendLine(new String('-', 80));
                oSb.AppendLine(this.ConnectedDevice.ToString());
            }
            return oSb.ToString();
        }
    }
}
