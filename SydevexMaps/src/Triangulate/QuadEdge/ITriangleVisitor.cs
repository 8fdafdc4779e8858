/*
 * Declares a callback that takes an array of NetTopologySuite quad-edges.
 */
namespace Sydevex.Maps.Triangulate.QuadEdge
{
    using QuadEdge = NetTopologySuite.Triangulate.QuadEdge.QuadEdge;

    public interface ITriangleVisitor
    {
        void Visit(QuadEdge[] triEdges);
    }
}
