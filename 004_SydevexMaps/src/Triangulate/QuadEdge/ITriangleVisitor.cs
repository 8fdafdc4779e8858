namespace Sydevex.Maps.Triangulate.QuadEdge
{
    public interface ITriangleVisitor
    {
        void Visit(QuadEdge[] triEdges);
    }
}
