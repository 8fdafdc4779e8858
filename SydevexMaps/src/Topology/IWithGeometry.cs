/*
 * Lets an implementing type hand out its geometry as a GeoAPI IGeometry.
 */
using GeoAPI.Geometries;

namespace Sydevex.Maps.Topology
{
    public interface IWithGeometry
    {
        IGeometry GetGeometry();
    }
}
