namespace GarroVik.Communication.Base.DataTypes
{
    #region Using

    using System.ComponentModel;

    #endregion Using

    /// <summary>
    /// Usful struct to hold advanced informations from a packet
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SPacketInfo
    {
        #region Fields

        /// <summary>
        /// The date time string
        /// </summary>
        public string DateTimeString;

        /// <summary>
        /// Device class
        /// </summary>
        public EDeviceClasses DeviceClass;

        /// <summary>
        /// Error code
        /// </summary>
        private System.Enum ErrorCodeInternal;

        /// <summary>
        /// Description from error
        /// </summary>
        public string ErrorDescription;

        /// <summary>
        /// Error packet as byte array
        /// </summary>
        public byte[] ErrorCodeDataPacket;

        /// <summary>
        /// Packet type
        /// </summary>
        public EPacketType PacketType;

        #endregion Fields

        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="SPacketInfo" /> struct.
        /// </summary>
        public SPacketInfo(EDeviceClasses deviceClass)
        {
            // Fills every field with an empty or neutral value so the struct never carries null
            // arrays or a null error code from this path.
            this.DeviceClass = deviceClass;
            this.PacketType = EPacketType.UNKNOWN;
            // EDummy.EMPTY stands in for "no error" because the error code is typed as System.Enum
            // and may hold any enum type.
            this.ErrorCodeInternal = EDummy.EMPTY;
            this.ErrorCodeDataPacket = new byte[0];
            this.ErrorDescription = "";
            this.RawDataPacket = new byte[0];
            // The timestamp is captured at construction in local time and current culture, so its
            // text format depends on the machine's settings.
            this.DateTimeString = System.DateTime.Now.ToString();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SPacketInfo" /> struct.
        /// </summary>
        public SPacketInfo(EDeviceClasses DeviceClass, EPacketType PacketType, System.Enum ErrorCode, byte[] ErrorCodeDataPacket)
        {
            this.DeviceClass = DeviceClass;
            this.PacketType = PacketType;
            this.ErrorCodeInternal = ErrorCode;
            // The caller's array is stored by reference, and a null argument is kept as null.
            this.ErrorCodeDataPacket = ErrorCodeDataPacket;
            this.ErrorDescription = "";
            this.RawDataPacket = new byte[0];
            this.DateTimeString = System.DateTime.Now.ToString();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SPacketInfo" /> struct.
        /// </summary>
        public SPacketInfo(EDeviceClasses DeviceClass, EPacketType PacketType, System.Enum ErrorCode, byte[] ErrorCodeDataPacket, byte[] RawDataPacket)
        {
            this.DeviceClass = DeviceClass;
            this.PacketType = PacketType;
            this.ErrorCodeInternal = ErrorCode;
            this.ErrorCodeDataPacket = ErrorCodeDataPacket;
            this.RawDataPacket = RawDataPacket;
            this.ErrorDescription = "";
            this.DateTimeString = System.DateTime.Now.ToString();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SPacketInfo" /> struct.
        /// </summary>
        public SPacketInfo(EDeviceClasses DeviceClass, EPacketType PacketType, System.Enum ErrorCode, string ErrorDescription)
        {
            this.DeviceClass = DeviceClass;
            this.PacketType = PacketType;
            this.ErrorCodeInternal = ErrorCode;
            this.ErrorDescription = ErrorDescription;
            this.ErrorCodeDataPacket = new byte[0];
            this.RawDataPacket = new byte[0];
            this.DateTimeString = System.DateTime.Now.ToString();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SPacketInfo" /> struct.
        /// </summary>
        public SPacketInfo(EDeviceClasses DeviceClass, EPacketType PacketType, System.Enum ErrorCode, string ErrorDescription, byte[] RawDataPacket)
        {
            this.DeviceClass = DeviceClass;
            this.PacketType = PacketType;
            this.ErrorCodeInternal = ErrorCode;
            this.ErrorDescription = ErrorDescription;
            this.RawDataPacket = RawDataPacket;
            this.ErrorCodeDataPacket = new byte[0];
            this.DateTimeString = System.DateTime.Now.ToString();
        }

        #endregion Constructors and Destructors

        #region Enums and Properties

        /// <summary>
        /// Error code
        /// </summary>
        public System.Enum ErrorCode
        {
            get
            {
                // A default-constructed struct has a null error code; the getter maps it to
                // EDummy.EMPTY so callers can call ToString without a null check.
                return this.ErrorCodeInternal == null ? EDummy.EMPTY : this.ErrorCodeInternal;
            }
            set
            {
                this.ErrorCodeInternal = value;
            }
        }

        /// <summary>
        /// Return true, if packet is an error packet
        /// </summary>
        public bool IsErrorPacket
        {
            get
            {
                return this.PacketType == EPacketType.ERROR_MESSAGE;
            }
        }

        public enum EDummy : byte
        {
            EMPTY = 0x00,
        }

        #endregion Enums and Properties

        #region Public Methods and Operators

        /// <summary>
        /// Gibt das Array der in der sPacketType-Struktur enthaltenen Datenpaket als Hex-Formatierter String zurück
        /// </summary>
        public override string ToString()
        {
            try
            {
                // A null RawDataPacket, which a default struct or a null constructor argument
                // leaves behind, is shown as empty data, so the packet type and error code still
                // appear in the text.
                return "ErrorPacket: " + this.PacketType.ToString() + ": " + this.ErrorCode.ToString() + " Data: " + System.BitConverter.ToString(this.RawDataPacket ?? new byte[0]);
            }
            catch (System.Exception)
            {
                return "";
            }
        }

        #endregion Public Methods and Operators

        #region Variables

        /// <summary>
        /// Restdatenpaket aus einer SPS-Kommunikation was vor der aufrufenden
        /// Anwendung versteckt ist wird hier eingetragen falls gewünscht
        /// </summary>
        public byte[] RawDataPacket;

        #endregion Variables
    }
}
