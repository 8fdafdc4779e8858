/*
 * Lists the three angle units: radians, grads and degrees.
 */
namespace Sydevex.Maps
{
    public enum AngleUnits
    {
        Radians,
        Grads,
        Degrees,
    }

}
