// Stand-in for the OSR part of the GDAL C# bindings (OSGeo.OSR, not served): SpatialReference as a type only;
// its one caller (ShapefileWriter, through DataSource.CreateLayer) passes null.
namespace OSGeo.OSR
{
    public class SpatialReference
    {
    }
}
