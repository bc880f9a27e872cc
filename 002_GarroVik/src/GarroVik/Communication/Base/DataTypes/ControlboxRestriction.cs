using System;
using GarroVik.Communication.Base.CB;


namespace GarroVik.Communication.Base.DataTypes {
    /// <summary>
    /// Describes which controlbox type or class is allowed and within which firmware version
    /// window.
    /// </summary>
    public class ControlboxRestriction {
        #region Parameter
        /// <summary>
        /// Indicator, if the restriction should be regarded or not.
        /// Default: False
        /// </summary>
        public bool Enabled { get; set; } = false;
        /// <summary>
        /// Controlbox type / device class
        /// </summary>
        public EDevice ControlboxTypeOrDeviceClassType { get; set; } = EDevice.UnknownXCP;
        /// <summary>
        /// Minimum Controlbox firmware version, which is allowed. 0.0.0 or null, if not important.
        /// Default: 0.0.0
        /// </summary>
        public Version MinVersion { get; set; } = new Version(0, 0, 0);
        /// <summary>
        /// Maximum Controlbox firmware version, which is allowed. 0.0.0 or null, if not important.
        /// Default: 0.0.0
        /// </summary>
        public Version MaxVersion { get; set; } = new Version(0, 0, 0);
        /// <summary>
        /// Controlbox firmware versions are compared with different wildness.
        /// 1: Only compare Major Version Infomration
        /// 2: Compare Major and Minor Version Infomration
        /// 3: Compare Major, Minor and Build Version Infomration
        /// Default: 2
        /// </summary>
        public int LevelOfVersionCheck { get; set; } = 2;
        /// <summary>
        /// Controlbox firmware versions are compared with different wildness.
        /// MajorVersion: Only compare Major Version Infomration
        /// MinorVersion: Compare Major and Minor Version Infomration
        /// BuildVersion: Compare Major, Minor and Build Version Infomration
        /// Default: MinorVersion
        /// </summary>
        public EnumLevelOfVersionCheck LevelOfVersionCheckEnum {
            // The cast does not check the range; values outside 1 to 3 come back as undefined enum
            // values.
            get => (EnumLevelOfVersionCheck)LevelOfVersionCheck;
            set => LevelOfVersionCheck = (int)value;
        }
        #endregion Parameters

        #region Constructors
        public ControlboxRestriction()
            : this(enabled: false, EDevice.UnknownXCP, new Version(0, 0, 0), new Version(0, 0, 0), iLevelOfVersionCheck: (int)EnumLevelOfVersionCheck.Minor) { }
        public ControlboxRestriction(bool enabled, EDevice oControlboxTypeOrDeviceClassType, Version oMinVersion, Version oMaxVersion, int iLevelOfVersionCheck) {
            Enabled = enabled;
            ControlboxTypeOrDeviceClassType = oControlboxTypeOrDeviceClassType;
            MinVersion = oMinVersion;
            MaxVersion = oMaxVersion;
            LevelOfVersionCheck = iLevelOfVersionCheck;
        }
        public ControlboxRestriction(EDevice oControlboxTypeOrDeviceClassType, Version oMinVersion, Version oMaxVersion, int iLevelOfVersionCheck)
            : this(enabled: true, oControlboxTypeOrDeviceClassType, oMinVersion, oMaxVersion, iLevelOfVersionCheck) { }
        public ControlboxRestriction(EDevice oControlboxTypeOrDeviceClassType, Version oMinVersion, Version oMaxVersion)
            : this(enabled: true, oControlboxTypeOrDeviceClassType, oMinVersion, oMaxVersion, iLevelOfVersionCheck: (int)EnumLevelOfVersionCheck.Minor) { }
        #endregion Constructors

        #region public methods
        public enum EnumLevelOfVersionCheck : int {
            /// <summary>
            /// Only compare Major Version Infomration
            /// </summary>
            Major = 1,
            /// <summary>
            /// Compare Major and Minor Version Infomration
            /// </summary>
            Minor = 2,
            /// <summary>
            /// Compare Major, Minor and Build Version Infomration
            /// </summary>
            Build = 3
        }
        /// <summary>
        /// Cuts a version down to the configured depth so that deeper parts do not affect the
        /// comparison.
        /// </summary>
        private Version GetVersionRed(Version oVersion) {
            // Out-of-range levels are clamped in the stored property itself, so this read also
            // changes LevelOfVersionCheck.
            if (LevelOfVersionCheck <= 0) {
                LevelOfVersionCheck = 1;
            }
            if (LevelOfVersionCheck > 3) {
                LevelOfVersionCheck = 3;
            }
            switch (LevelOfVersionCheck) {
                case 1: // Compare Major
                    // The string form gives Major.0, for example 4.7.2 becomes 4.0.
                    return new Version(oVersion.Major + ".0");
                case 2: // Compare Major.Minor
                    return new Version(oVersion.Major, oVersion.Minor);
                case 3: // Compare Major.Minor.Build
                    // A version built from only major and minor has Build at -1, which is replaced
                    // by 0 so that 4.7 compares equal to 4.7.0.
                    if (oVersion.Build > -1) {
                        return new Version(oVersion.Major, oVersion.Minor, oVersion.Build);
                    }
                    return new Version(oVersion.Major, oVersion.Minor, 0);
                default:
                    return new Version(oVersion.Major + ".0");
            }
        }
        /// <summary>
        /// Check firmware restrictions
        /// </summary>
        /// <param name="oControlbox">Controlbox, which shall be checked.</param>
        public bool CheckRestrictions(ControlBox oControlbox) {
            return
                CheckRestrictions(oControlbox.GetDeviceTypeEnum(), oControlbox.GetDeviceClassEnum(), oControlbox.ControlboxVersionInfo.FirmwareVersion);
        }
        /// <summary>
        /// Check firmware restrictions
        /// </summary>
        /// <param name="oControlbox">Controlbox, which shall be checked.</param>
        /// <param name="oFirmwareVersion">Firmware Version of the Controlbox. Use this parameter, if the limits shall be checked on specific version.</param>
        public bool CheckRestrictions(ControlBox oControlbox, Version oFirmwareVersion) {
            return
                CheckRestrictions(oControlbox.GetDeviceTypeEnum(), oControlbox.GetDeviceClassEnum(), oFirmwareVersion);
        }

        /// <summary>
        /// Check firmware restrictions
        /// </summary>
        /// <param name="oControlboxType">Controlbox type or device class of the controlbox (EDevice values), which shall be checked.</param>
        /// <param name="oDeviceClassType">Class type of the controlbox, which shall be checked.</param>
        /// <param name="oFirmwareVersion">Firmware Version of the Controlbox. Use this parameter, if the limits shall be checked on specific version.</param>
        public bool CheckRestrictions(EDevice oControlboxType, EDeviceClasses oDeviceClassType, Version oFirmwareVersion) {
            // Decides the type match first; the version window is only checked for a matching or
            // unrestricted type.
            bool bRetVal = true;

            // None or Unknown as the configured type means no type limit.
            if ((this.ControlboxTypeOrDeviceClassType == EDevice.None) || (this.ControlboxTypeOrDeviceClassType == EDevice.Unknown)) {
                bRetVal = true; // No components. Every controlbox is allowed
            } else if ((this.ControlboxTypeOrDeviceClassType == oControlboxType) || ((int)this.ControlboxTypeOrDeviceClassType == (int)oDeviceClassType)) {
                bRetVal = true; // Controlbox or Class found
            } else {
                bRetVal = false;    // none of the above
            }
            if (bRetVal) {
                // Specific Minimum and/or max Version!
                if ((this.MinVersion?.CompareTo(new Version(0, 0, 0)) != 0) || (this.MaxVersion?.CompareTo(new Version(0, 0, 0)) != 0)) {
                    // Both sides are reduced to the same depth, so with level 2 a firmware 3.4.9
                    // passes a maximum of 3.4.0.
                    bRetVal = ((this.MinVersion != null && this.MinVersion.CompareTo(new Version(0, 0, 0)) != 0) ? (GetVersionRed(oFirmwareVersion).CompareTo(GetVersionRed(this.MinVersion)) >= 0) : true) && ((this.MaxVersion != null && this.MaxVersion.CompareTo(new Version(0, 0, 0)) != 0) ? (GetVersionRed(oFirmwareVersion).CompareTo(GetVersionRed(this.MaxVersion)) <= 0) : true);
                }
            }
            return bRetVal;
        }
        #endregion Public Methods
    }
}
