/*
 * Declares a factory parameter class with its standard version string, a fixed image size and a
 * parsed header field that starts as null.
 */
using System.ComponentModel;

namespace GarroVik.Communication.LIN.ParameterImage
{
    /// <summary>
    /// LIN Master Sonderparameter Image
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        public const string C_FACTORY_STANDARD_VERSION = "1.5.0";
        /// <summary>
        /// 0x100 equals 256.
        /// </summary>
        private const int C_FACTORY_IMAGE_SIZE = 0x100;
        private SEEPROMImageParsedElements oMFTHeader = null;
    }
}
