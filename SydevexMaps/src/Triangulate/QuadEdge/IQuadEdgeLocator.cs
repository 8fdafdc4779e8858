using GeoAPI.Geometries;
using NetTopologySuite.Algorithm;
using NetTopologySuite.Utilities;


namespace Sydevex.Maps.Triangulate.QuadEdge
{
    using NetTopologySuite.Triangulate.QuadEdge;
    using QuadEdge = NetTopologySuite.Triangulate.QuadEdge.QuadEdge;

    /// <summary>
    ///  An interface for classes which support locating a quadedge in a subdivision which 
    /// contains a coordinate.
    /// </summary>
    public interface IQuadEdgeLocator
    {
        /// <summary>
        /// Locates an edge of a triangle containing the location of a specified <see cref="Vertex"/>.
        /// </summary>
        QuadEdge Locate(Vertex v);
    }
}
