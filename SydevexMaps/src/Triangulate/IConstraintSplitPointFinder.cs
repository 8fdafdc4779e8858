/*
 * Returns the coordinate at which a constraint segment is split, given the encroaching coordinate.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using NetTopologySuite.Triangulate;

namespace Sydevex.Maps.Triangulate
{
    public interface IConstraintSplitPointFinder
    {
        Coordinate FindSplitPoint(Segment seg, Coordinate encroachPt);
    }
}
