namespace GarroVik.Communication.Base.DataTypes
{
    #region Usings

    using System.ComponentModel;

    #endregion Usings

    /// <summary>
    /// Attributes for identification a field an variable lenght on deserialising structure
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    [System.AttributeUsage(System.AttributeTargets.Field)]
    public class DynamicLengthFieldsAttribute : System.Attribute
    {
        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DynamicLengthFieldsAttribute"/> class.
        /// </summary>
        /// <param name="iMinLength">Minimum Length</param>
        /// <param name="iLengthByteSize">Length in Byte</param>
        public DynamicLengthFieldsAttribute(int iMinLength, int iLengthByteSize)
        {
            // No validation: negative values or zero are stored as given and must be checked by
            // the deserialiser that reads them.
            this.MinLength = iMinLength;
            this.LengthByteSize = iLengthByteSize;
        }

        #endregion Constructors and Destructors

        #region Public Properties

        /// <summary>
        /// The minimum length of this field
        /// </summary>
        public int MinLength { get; set; }

        /// <summary>
        /// How many bytes are used to define the length of the packet
        /// </summary>
        public int LengthByteSize { get; set; }

        #endregion Public Properties
    }
}
