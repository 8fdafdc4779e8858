// Stand-in for GeoAPI 1.7's GeometryServiceProvider (not served): hands on to NetTopologySuite 2's
// NtsGeometryServices, which took its place.
using NetTopologySuite;

namespace GeoAPI
{
    public static class GeometryServiceProvider
    {
        public static NtsGeometryServices Instance
        {
            get => NtsGeometryServices.Instance;
            set => NtsGeometryServices.Instance = value;
        }
    }
}
