namespace GarroVik.FlashTool.AppHeader
{
    using System.ComponentModel;

    /// <summary>
    /// Class implements the structure parsing for an unsupported application header.
    /// </summary>
    /// <remarks>
    /// Only the info-ID is evaluated. For detailed info see the ToString method.
    /// </remarks>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class AppInfoHeaderNotSupported : AppInfoHeaderAbstract
    {
        #region Fields

        /// <summary>
        /// Store the app info revision.
        /// </summary>
        private int intAppInfoRev = -1;

        #endregion Fields


        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="AppInfoHeaderNotSupported" /> class.
        /// </summary>
        public AppInfoHeaderNotSupported()
        {
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="AppInfoHeaderNotSupported" /> class.
        /// </summary>
        /// <param name="oFlashAppHeaderInfoParser">Parser object for the flash application header</param>
        /// <param name="oEndianess">Endianess configuration</param>
        public AppInfoHeaderNotSupported(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, Communication.Base.DataTypes.EEndian oEndianess)
            : base(ref oFlashAppHeaderInfoParser, oEndianess)
        {
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="AppInfoHeaderNotSupported" /> class.
        /// </summary>
        /// <param name="oFlashAppHeaderInfoParser">Parser object for the flash application header</param>
        /// <param name="oTargetPlatform">Target platform type information</param>
        /// <param name="oEndianess">Endianess configuration</param>
        public AppInfoHeaderNotSupported(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, FlashTool.DataTypes.ETargetPlatformType oTargetPlatform, Communication.Base.DataTypes.EEndian oEndianess)
            : base(ref oFlashAppHeaderInfoParser, oTargetPlatform, oEndianess)
        {
        }

        #endregion Constructor

        #region Properties

        /// <summary>
        /// Gets the application info header's type identifier (unknown)
        /// </summary>
        /// <value>Info ID of parsed application</value>
        public override FlashTool.DataTypes.EAPPINFO_ID AppInfoID
        {
            get
            {
                // The info ID is always UNKNOWN here, whatever revision byte was read; the actual
                // byte value is kept in AppInfoRev instead.
                return FlashTool.DataTypes.EAPPINFO_ID.UNKNOWN;
            }
        }


        /// <summary>
        /// Gets or sets the (more precise) information which app info rev. field was parsed.
        /// </summary>
        /// <value>The app info rev. field value</value>
        public int AppInfoRev
        {
            get
            {
                // Stays -1 until the parser sets it, so -1 means no revision byte has been
                // recorded.
                return this.intAppInfoRev;
            }

            set
            {
                this.intAppInfoRev = value;
            }
        }


        #endregion Properties


        #region Methods

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>A string that represents the current object.</returns>
        public override string ToString()
        {
            // For an unsupported header the text shows only the raw revision number, for example
            // "AppInfo Rev. 9", or "AppInfo Rev. -1" if none was set.
            return "AppInfo Rev. " + this.AppInfoRev.ToString();
        }

        #endregion Methods
    }
}
