/*
 * Wraps one OGR feature. The pen colour is read from the feature's style string, and its geometry
 * is converted into a 2D NetTopologySuite geometry by going through WKB. Color stays at its
 * default value when the style string is empty or does not start with PEN(.
 */
using GeoAPI.Geometries;
using OSGeo.OGR;
using SharpMap.CoordinateSystems.Transformations;
using SharpMap.Layers;
using System;
using System.Drawing;

namespace Sydevex.Maps.Dxf
{
    public class DxfEntity
    {
        public string Layer { get; set; }
        public Color Color { get; set; }
        public IGeometry Geom { get; set; }
        public DxfEntity(Feature fea)
        {
            string StyleString = fea.GetStyleString();
            var gf=new NetTopologySuite.Geometries.GeometryFactory();
            if (!string.IsNullOrEmpty(StyleString))
            {
                // Features whose field 1 is exactly AcDbEntity:AcDbText do not get a pen colour
                // here.
                if ((fea.GetFieldAsString(1) != "AcDbEntity:AcDbText"))
                {
                    if (StyleString.StartsWith("PEN(") == true)
                    {
                        // Takes seven characters from index 6. For "PEN(c:#FF0000)" that gives
                        // "#FF0000".
                        Color = ColorTranslator.FromHtml(StyleString.Substring(6, 7));
                    }
                }
            }
            var Geometry=fea.GetGeometryRef();
            if (Geometry != null)
            {
                var Convertor = Geometry.GetGeometryType();
                // Z values are dropped before export, so the WKB and the parsed geometry are 2D.
                Geometry.FlattenTo2D();
                // The buffer is sized to exactly the WKB length that the geometry reports.
                byte[] WKB = new byte[Geometry.WkbSize()];
                Geometry.ExportToWkb(WKB);

                this.Geom = SharpMap.Converters.WellKnownBinary.GeometryFromWKB.Parse(WKB, gf);
                Geometry.Dispose();
            }
        }
    }
}
