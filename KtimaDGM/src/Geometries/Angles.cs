using Sydevex.Maps.Transforms;

namespace KtimaDGM.Geometries
{
    #region enums

    /// <summary>
    /// Represent two possible Direction values, Clockwise (CW) ad counter clockwise (CCW)
    /// </summary>
    public enum DirectionEnum { CW, CCW }
    public enum AngleUnits { Radians, Grads, Degrees }


    #endregion
}
