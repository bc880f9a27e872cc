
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
    }
}
