/*
 * Lists three naming kinds: Alpha and alpha, which differ only in case, and Number.
 */
namespace Sydevex.Maps.PointNames
{
    public enum PointNameTypeEnum
    {
        Alpha,
        alpha,
        Number,
    }
}
