namespace GarroVik.Communication.Base.DataTypes
{
    #region Using

    using System.ComponentModel;

    #endregion Using

    /// <summary>
    /// Attribut with parameters
    /// telegram ignored byte set -------0xFD
    /// register not set used byte set --0xFF
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    [System.AttributeUsage(System.AttributeTargets.Field)]
    public class IDDefaultIgnoreAttribute : System.Attribute
    {
        #region Fields

        /// <summary>
        /// Beinhaltet Device Classen welche ignoriert werden sollen
        /// </summary>
        private EDeviceClasses devcieClassIgnoreFlag;

        #endregion Fields

        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="IDDefaultIgnoreAttribute" /> class.
        /// </summary>
        public IDDefaultIgnoreAttribute()
        {
            this.devcieClassIgnoreFlag = EDeviceClasses.None;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IDDefaultIgnoreAttribute"/> class.
        /// </summary>
        /// <param name="ignoredDevicesClasses">Is this packet ignoring on ignored classes</param>
        public IDDefaultIgnoreAttribute(EDeviceClasses ignoredDevicesClasses)
        {
            this.devcieClassIgnoreFlag = ignoredDevicesClasses;
        }

        #endregion Constructors and Destructors

        #region Public Properties

        /// <summary>
        /// Gibt die zu ignorierende Device Klassen zurück
        /// </summary>
        public EDeviceClasses IgnoredDevicesClasses
        {
            get
            {
                return this.devcieClassIgnoreFlag;
            }
        }

        #endregion Public Properties

        #region Public Methods and Operators

        /// <summary>
        /// Returns if DeviceClass is ignored
        /// </summary>
        /// <param name="deviceClass">Device class to check to settings</param>
        /// <returns>Returns true if DevieClass is flaged</returns>
        public bool IsIgnored(EDeviceClasses deviceClass)
        {
            // None means an empty flag set, and it is treated as "ignore for every class".
            // Otherwise every bit of the given class must be among the flags; for example, with
            // flags A|B, class A is ignored but A|C is not.
            return this.IgnoredDevicesClasses == EDeviceClasses.None || (this.IgnoredDevicesClasses & deviceClass) == deviceClass;
        }

        #endregion Public Methods and Operators
    }
}
