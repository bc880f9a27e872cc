using GarroVik.Labor.ParameterLabeling;

namespace GarroVik.Communication.LIN.ParameterImage
{
    /// <summary>
    /// Gets / sets/ executes the EEP parameter file for the factory area
    /// </summary>
    [global::System.ComponentModel.EditorBrowsable(
        global::System.ComponentModel.EditorBrowsableState.Always)]
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        /// <summary>
        /// The _factory standard version.
        /// </summary>
        public const string C_FACTORY_STANDARD_VERSION = "1.5.0";

        /// <summary>
        /// The _factory _ image _ size.
        /// </summary>
        private const int C_FACTORY_IMAGE_SIZE = 256; // Size in Bytes

        /// <summary>
        /// Contains the header data for an Master Factory Template files;
        /// contains e.g. ApplicationID and VersionID
        /// </summary>
        private SEEPROMImageParsedElements oMFTHeader;
    }
}
