using GeoAPI.Geometries;

namespace Sydevex.Maps.Triangulate
{
    public interface ConstraintVertexFactory
    {
        ConstraintVertex CreateVertex(Coordinate p, Segment constraintSeg);
    }
}
