/*
 * Creates a ConstraintVertex for a coordinate, given the constraint segment passed along with it.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using NetTopologySuite.Triangulate;

namespace Sydevex.Maps.Triangulate
{
    public interface ConstraintVertexFactory
    {
        ConstraintVertex CreateVertex(Coordinate p, Segment constraintSeg);
    }
}
