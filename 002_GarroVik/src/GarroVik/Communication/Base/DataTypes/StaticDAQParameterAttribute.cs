namespace GarroVik.Communication.Base.DataTypes
{
    #region Using

    using System.ComponentModel;

    #endregion Using

    /// <summary>
    /// Static Daq Parameter Attribute
    /// Size and version
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    [System.AttributeUsage(System.AttributeTargets.Field, AllowMultiple = true)]
    public class StaticDAQParameterAttribute : System.Attribute
    {
        #region Fields

        /// <summary>
        /// Size of the parameter byte array
        /// </summary>
        private int iSize;

        /// <summary>
        /// Parameter names for every position inside the parameter string
        /// </summary>
        private string[] aMultiParameter;

        /// <summary>
        /// First version of the DAQ Parameter
        /// </summary>
        private System.Version vDAQFirstVersion = new System.Version(0, 0);

        /// <summary>
        /// Last version of the DAQ Parameter
        /// </summary>
        private System.Version vDAQLastVersion = new System.Version(int.MaxValue, int.MaxValue);

        #endregion Fields

        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="StaticDAQParameterAttribute"/> class.
        /// </summary>
        /// <param name="iSize"></param>
        /// <param name="sDAQFirstVersion"></param>
        public StaticDAQParameterAttribute(int iSize, string sDAQFirstVersion)
        {
            // The Version constructor throws on null or badly formatted strings, and because this
            // runs during attribute construction the error surfaces when the attributes are read
            // by reflection.
            this.iSize = iSize;
            this.vDAQFirstVersion = new System.Version(sDAQFirstVersion);
            // With no last version given, the upper bound stays at int.MaxValue.int.MaxValue, so
            // the range is open-ended.
            this.aMultiParameter = null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StaticDAQParameterAttribute"/> class.
        /// </summary>
        /// <param name="iSize"></param>
        /// <param name="sDAQFirstVersion"></param>
        /// <param name="sDAQLastVersion"></param>
        public StaticDAQParameterAttribute(int iSize, string sDAQFirstVersion, string sDAQLastVersion)
        {
            this.iSize = iSize;
            this.vDAQFirstVersion = new System.Version(sDAQFirstVersion);
            this.vDAQLastVersion = new System.Version(sDAQLastVersion);
            this.aMultiParameter = null;
        }

        /// <summary>
        /// Field is not the real size, it represents an area of parameters with given common size
        /// </summary>
        /// <param name="iSize"></param>
        /// <param name="aMultiParameter"></param>
        /// <param name="sDAQFirstVersion"></param>
        public StaticDAQParameterAttribute(int iSize, string[] aMultiParameter, string sDAQFirstVersion)
        {
            this.iSize = iSize;
            this.vDAQFirstVersion = new System.Version(sDAQFirstVersion);
            this.aMultiParameter = aMultiParameter;
        }

        /// <summary>
        /// Field is not the real size, it represents an area of parameters with given common size
        /// </summary>
        /// <param name="iSize"></param>
        /// <param name="aMultiParameter"></param>
        /// <param name="sDAQFirstVersion"></param>
        /// <param name="sDAQLastVersion"></param>
        public StaticDAQParameterAttribute(int iSize, string[] aMultiParameter, string sDAQFirstVersion, string sDAQLastVersion)
        {
            this.iSize = iSize;
            this.vDAQFirstVersion = new System.Version(sDAQFirstVersion);
            this.vDAQLastVersion = new System.Version(sDAQLastVersion);
            this.aMultiParameter = aMultiParameter;
        }
        #endregion Constructors and Destructors

        #region Properties

        /// <summary>
        /// Size of the parameter byte array
        /// </summary>
        public int Size { get { return this.iSize; } }

        /// <summary>
        /// Contains for every position inside the parameter string the parameter name
        /// Only used for fields with generic names like "Property_1_ConfigMode", "Property_2_ConfigMode", "Property_3_ConfigMode"...
        /// </summary>
        public string[] MultiParameter { get { return this.aMultiParameter; } }

        /// <summary>
        /// First version of this parameter
        /// </summary>
        public System.Version DAQFirstVersion { get { return this.vDAQFirstVersion; } }

        /// <summary>
        /// Last version of this parameter
        /// </summary>
        public System.Version DAQLastVersion { get { return this.vDAQLastVersion; } }

        #endregion Properties

        #region Public Methods and Operators

        /// <summary>
        /// Checks whether the given version lies between the first and the last version of this parameter
        /// </summary>
        /// <param name="vToCompare"></param>
        /// <returns></returns>
        public bool CorrectInformation(System.Version vToCompare)
        {
            // Both bounds are inclusive. Version comparison treats unset build and revision parts
            // as lower than zero, so "1.2" compares below "1.2.0". A null version compares greater
            // than any version and fails the upper bound.
            return vToCompare.CompareTo(this.vDAQFirstVersion) >= 0 && vToCompare.CompareTo(this.vDAQLastVersion) <= 0;
        }

        #endregion Public Methods and Operators
    }
}
