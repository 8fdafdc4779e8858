using GeoAPI.Geometries;

namespace Sydevex.Maps.Triangulate
{
    public interface IConstraintSplitPointFinder
    {
        Coordinate FindSplitPoint(Segment seg, Coordinate encroachPt);
    }
}
