namespace GarroVik.Communication.Base.DataTypes
{
    #region Using

    using System.ComponentModel;

    #endregion Using

    /// <summary>
    /// Structure to hold information about the network node
    /// These Information should be get from Device
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SNetworkNodeIdentification
    {
        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="SNetworkNodeIdentification"/> class.
        /// </summary>
        /// <param name="other">The other.</param>
        public SNetworkNodeIdentification(SNetworkNodeIdentification other)
            : this()
        {
            // Assigning to this copies every auto-property value; UniqueIDRawData remains a shared
            // array reference, not a copy.
            this = other;
        }

        #endregion Constructors and Destructors

        #region Public Methods and Operators

        /// <summary>
        /// Converts to string
        /// </summary>
        /// <returns>
        /// Returns the network number as string
        /// </returns>
        public override string ToString()
        {
            return this.NetworkNumber.ToString();
        }

        /// <summary>
        /// Gets or sets the valid bits in Unique ID
        /// </summary>
        public int ValidBitsInUniqueID { get; set; }

        /// <summary>
        /// Gibt die Geräte-Netzwerknummer des Netzwerkteilnehmers an
        /// </summary>
        public uint NetworkNumber { get; set; }

        /// <summary>
        /// Type of network number generation
        /// </summary>
        public ENetworkNumberTypes NetworkSerialType { get; set; }

        /// <summary>
        /// UniqueID of sender for current telegram, was before also stored in NetworkNumber.
        /// </summary>
        public uint UniqueIDHash { get; set; }

        /// <summary>
        /// Global identification of the sender. Used as replacement for the obsolete NetworkNumber. Must be 32/64 bits for L3 and 24 bits for L2.
        /// </summary>
        public ulong UniqueID { get; set; }

        /// <summary>
        /// Gets a value indicating whether [unique id duplicates are possible].
        /// </summary>
        /// <value>
        /// <c>true</c> if [unique id duplicates possible] is a possibility; otherwise, <c>false</c>.
        /// </value>
        public bool UniqueIDDuplicatesPossible
        {
            get
            {
                // UniqueID is a ulong, so any width above 64 bits cannot be held in full and two
                // nodes may end up with the same value.
                return this.ValidBitsInUniqueID > 64;
            }
        }

        /// <summary>
        /// Raw data of the uniqueID
        /// </summary>
        public byte[] UniqueIDRawData { get; set; }

        #endregion Public Methods and Operators
    }
}
