/*
 * Signedness of a parameter; 0 means not specified, not signed.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public enum ESigned
{
    NOT_SPECIFIED = 0,
    SIGNED,
    UNSIGNED,
}
