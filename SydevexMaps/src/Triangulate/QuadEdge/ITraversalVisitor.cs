namespace Sydevex.Maps.Triangulate.QuadEdge
{
    using NetTopologySuite.Triangulate.QuadEdge;

    /// <summary>
    /// A visitor which supports gathering statistics about, searching, or
    /// logging information about a triangle
    /// </summary>
    /// <seealso cref="QuadEdgeSubdivision.VisitTriangles" />
    public interface ITraversalVisitor
    {
        /// <summary>
        /// Visits a triangle in a triangulation.
        /// </summary>
        /// <param name="currTri">Current triangle</param>
        /// <param name="edgeIndex">Index of the edge of the current triangle to the neighbour triangle</param>
        /// <param name="neighbTri">Neighbour triangle</param>
        /// <returns><c>true</c> if the traversal should continue, <c>false</c> if the traversal should stop.</returns>
        bool Visit(QuadEdgeTriangle currTri, int edgeIndex, QuadEdgeTriangle neighbTri);
    }

}
