/*
 * Writes FeatureDataTables holding string, int, double and date columns to shapefiles with the
 * WriteShapeFile extension, then reads them back with ShapeFile to check shape type, geometry and
 * attributes. Table builds one row per WKT, with values derived from the row index. ReadBack
 * queries an envelope large enough to return every feature. Each test gets its own temporary
 * folder, deleted with its contents in Dispose.
 */
using System;
using System.IO;
using System.Linq;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO;
using SharpMap.Data;
using SharpMap.Data.Providers;
using Sydevex.Maps.Extensions;
using Xunit;

namespace KtimaDGM.Tests.SydevexMaps
{
    public class ShapefileWriterTests : IDisposable
    {
        readonly string dir = Path.Combine(Path.GetTempPath(), "shpw-" + Guid.NewGuid().ToString("N"));

        public ShapefileWriterTests() { Directory.CreateDirectory(dir); }
        public void Dispose() { Directory.Delete(dir, true); }

        /// <summary>
        /// Row i gets KAEK "05012"+i, NUMBER i+1 and AREA_MEASURED i+0.5, plus a DATE one day later
        /// per row with a time of day. Row 1 therefore holds "050121", 2 and 1.5.
        /// </summary>
        static FeatureDataTable Table(params string[] wkts)
        {
            var table = new FeatureDataTable();
            table.Columns.Add("KAEK", typeof(string));
            table.Columns.Add("NUMBER", typeof(int));
            table.Columns.Add("AREA_MEASURED", typeof(double));
            table.Columns.Add("DATE", typeof(DateTime));
            for (int i = 0; i < wkts.Length; i++)
            {
                FeatureDataRow row = table.NewRow();
                row["KAEK"] = "05012" + i;
                row["NUMBER"] = i + 1;
                row["AREA_MEASURED"] = i + 0.5;
                row["DATE"] = new DateTime(2024, 3, 1 + i, 12, 30, 15);
                row.Geometry = new WKTReader().Read(wkts[i]);
                table.AddRow(row);
            }
            return table;
        }

        static FeatureDataTable ReadBack(string path, out ShapeType type)
        {
            var shp = new ShapeFile(path);
            type = shp.ShapeType;
            var ds = new FeatureDataSet();
            // NTS takes the envelope as minX, maxX, minY, maxY; a ±1e9 box covers every test
            // coordinate, so all features land in ds.Tables[0].
            shp.ExecuteIntersectionQuery(new Envelope(-1e9, 1e9, -1e9, 1e9), ds);
            return ds.Tables[0];
        }

        [Fact]
        public void WriteShapeFile_writes_polygons_with_their_attributes()
        {
            string path = Path.Combine(dir, "parcels.shp");
            Table("POLYGON((0 0,0 10,10 10,10 0,0 0))", "POLYGON((10 0,10 10,30 10,30 0,10 0))").WriteShapeFile(path);

            var back = ReadBack(path, out ShapeType type);
            Assert.Equal(ShapeType.Polygon, type);
            // The areas come back in written order: 10 by 10 = 100, then 20 by 10 = 200.
            Assert.Equal(new[] { 100.0, 200.0 }, back.ToGeometryList().Select(g => g.Area));
            Assert.Equal("050121", back[1]["KAEK"]);
            Assert.Equal(2, Convert.ToInt32(back[1]["NUMBER"]));
            Assert.Equal(1.5, Convert.ToDouble(back[1]["AREA_MEA_0"]), 9); // long names are cut to ten characters
            // Only the day survives the round trip; the 12:30:15 time written is gone when the
            // date is read back.
            Assert.Equal(new DateTime(2024, 3, 2), back[1]["DATE"]);
        }

        [Fact]
        public void WriteShapeFile_writes_lines()
        {
            string path = Path.Combine(dir, "lines.shp");
            Table("LINESTRING(0 0,3 4)", "LINESTRING(0 0,0 2,2 2)").WriteShapeFile(path);

            var back = ReadBack(path, out ShapeType type);
            Assert.Equal(ShapeType.PolyLine, type);
            // The 3-4 diagonal has length 5, and two sides of 2 add up to 4.
            Assert.Equal(new[] { 5.0, 4.0 }, back.ToGeometryList().Select(g => g.Length));
        }
    }
}
