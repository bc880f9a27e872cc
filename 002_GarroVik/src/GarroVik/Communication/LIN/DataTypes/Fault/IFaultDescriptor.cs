namespace GarroVik.Communication.LIN.DataTypes.Fault;

/// <summary>
/// One fault described twice: once for the device's own display and once for the handset. Both
/// properties are settable, so a holder can fill them after construction.
/// </summary>
public interface IFaultDescriptor
{
    /// <summary>
    /// The description as it is shown by the device user itself.
    /// </summary>
    string DescriptionDMUIC { get; set; }

    /// <summary>
    /// The description as it is shown to the handset user.
    /// </summary>
    string DescriptionDMUIB { get; set; }
}
