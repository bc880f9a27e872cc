namespace GarroVik.Communication.LIN.ParameterImage
{
    /// <summary>
    /// The value is a single bit, so only 0 and 1 are valid.
    /// </summary>
    public enum EParameterClassification
    {
        // HW Spec: TFPARAM (bit 19)
        PARAMETER = 0,
        FW_PARAMETER = 1
    }
}
