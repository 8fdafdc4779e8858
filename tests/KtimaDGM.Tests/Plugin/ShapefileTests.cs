/*
 * Round-trips drawing entities through shapefiles and GeoJSON with the plugin's own export row
 * builder and the ShapefileUtil readers, then checks the geometry, layer and centroid text of what
 * comes back. Each test instance makes its own temporary folder and adds a new document in the
 * constructor, and Dispose deletes the folder with everything written into it. Export appends the
 * entities, converts each one to a geometry through a single DwgToGeom, builds one row per entity
 * and writes the table. The read tests then pass options built by Options to ReadFromShapefile or
 * ReadFeatures, and compare shapes as normalized polygons so that ring direction and start vertex
 * do not count.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.EditorInput;
using Gssoft.Gscad.Geometry;
using SharpMap.Data;
using SharpMap.Data.Providers;
using Sydevex.Maps.Dwg;
using Sydevex.Maps.Extensions;
using Xunit;
using static KtimaDGM.ShapefileUtil;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>KTM_CreateShapefile, KTM_ReadFromShapefile and KTM_ReadFromJson behind the licence check.</summary>
    public class ShapefileTests : IDisposable
    {
        /// <summary>
        /// A GUID in the name gives each test instance a folder that no other test writes into.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "shp18-" + Guid.NewGuid().ToString("N"));

        public ShapefileTests()
        {
            Directory.CreateDirectory(dir);
            // Adds a new document before any entity is appended through Active.
            Application.DocumentManager.Add("");
        }

        /// <summary>
        /// The recursive flag removes the .shp and its sidecar files; a plain delete would refuse a
        /// folder that is not empty.
        /// </summary>
        public void Dispose() { Directory.Delete(dir, true); }

        /// <summary>
        /// Builds a closed four-vertex square with its lower-left corner at (x, y), running
        /// counter-clockwise. A bulge stored at vertex 1 arcs only the side from (x+size, y) to
        /// (x+size, y+size), so Square(10, 0, 10, 0.4) has corners (10,0), (20,0), (20,10) and
        /// (10,10), with its right side arced.
        /// </summary>
        static Polyline Square(double x, double y, double size, double bulge = 0)
        {
            var pl = new Polyline();
            pl.AddVertexAt(0, new Point2d(x, y), 0, 0, 0);
            pl.AddVertexAt(1, new Point2d(x + size, y), bulge, 0, 0);
            pl.AddVertexAt(2, new Point2d(x + size, y + size), 0, 0, 0);
            pl.AddVertexAt(3, new Point2d(x, y + size), 0, 0, 0);
            // Closing adds the side from the last vertex back to the first without a fifth vertex.
            pl.Closed = true;
            return pl;
        }

        // What KTM_CreateShapefile does with the selected entities, then the file it writes.
        string Export(string name, params Entity[] entities)
        {
            Active.AppendEntities(entities);
            var toGeom = new DwgToGeom();
            var dt = new FeatureDataTable();
            foreach (var e in entities)
                dt.AddRow(Commands.NewShapeFileRow(dt, toGeom, toGeom.GetGeometry(e)));
            string path = Path.Combine(dir, name + ".shp");
            // The file's shape type follows the table's geometries; the points test checks that
            // DBPoints are written as ShapeType.Point.
            dt.WriteShapeFile(path);
            return path;
        }

        /// <summary>
        /// Wraps a geometry's coordinates as a polygon shell so that Normalized can reorder it. The
        /// coordinates must close, with the first equal to the last, or LinearRing rejects them.
        /// </summary>
        static NetTopologySuite.Geometries.Geometry Polygon(NetTopologySuite.Geometries.Geometry ring)
            => new NetTopologySuite.Geometries.Polygon(new NetTopologySuite.Geometries.LinearRing(ring.Coordinates));

        /// <summary>
        /// Fills only the settings the tests vary, and fixes text height at 2. A null layer leaves
        /// DwgLayer unset; the GeoJSON test pairs that with ShpLayer.
        /// </summary>
        static ReadOptions Options(string layer, CentroidTypeEnum centroid, string field = null, string centroidLayer = null)
        {
            var options = new ReadOptions();
            options.LayerToChoose.DwgLayer = layer;
            options.CentroidOption.CentroidType = centroid;
            options.CentroidOption.CentroidTextField = field;
            options.CentroidOption.Layer = centroidLayer;
            options.CentroidOption.TextHeight = 2;
            return options;
        }

        [Fact]
        public void PolylinesExportedAndReadBackKeepTheirGeometriesOnTheChosenLayerWithCentroidTexts()
        {
            // the second has an arc side: its points have no Z, which OGR must not get as NaN
            var squares = new[] { Square(0, 0, 10), Square(10, 0, 10, 0.4) };
            // The geometries are taken before export, so the comparison is against what the
            // converter made of the original polylines, arced side included.
            var exported = squares.Select(x => Active.LowConverter.GetGeometry(x)).ToList();
            string path = Export("pl", squares);
            // a .cpg names the codepage, and none is given
            File.WriteAllText(Path.ChangeExtension(path, ".cpg"), "1253");

            // Polylines go on READ, and their centroid texts take their string from the FID field
            // and go on LABELS.
            var read = ReadFromShapefile(path, Options("READ", CentroidTypeEnum.Text, "FID", "LABELS"), PromptStatus.None, false, false);

            var polylines = read.OfType<Polyline>().ToList();
            Assert.Equal(2, polylines.Count);
            Assert.All(polylines, x => Assert.Equal("READ", x.Layer));
            // a shapefile turns rings clockwise
            for (int i = 0; i < 2; i++)
                Assert.True(Polygon(exported[i]).Normalized().EqualsExact(Polygon(Active.LowConverter.GetGeometry(polylines[i])).Normalized(), 1e-6));
            var texts = read.OfType<DBText>().ToList();
            // FID numbers rows from 0 in written order, so the plain square is labelled "0" and
            // the arced one "1".
            Assert.Equal(new[] { "0", "1" }, texts.Select(x => x.TextString));
            Assert.All(texts, x => Assert.Equal("LABELS", x.Layer));
            // The arced square's label must land inside its own polygon.
            Assert.True(Polygon(exported[1]).Contains(new NetTopologySuite.Geometries.Point(texts[1].Position.X, texts[1].Position.Y)));
        }

        [Fact]
        public void PointsExportAsPointsAndReadBackOnTheChosenLayer()
        {
            string path = Export("p", new DBPoint(new Point3d(1, 2, 0)), new DBPoint(new Point3d(3, 4, 0)));

            // The shape type is read from the written file itself, not from the table.
            Assert.Equal(ShapeType.Point, new ShapeFile(path).ShapeType);
            var read = ReadFromShapefile(path, Options("KORYFES", CentroidTypeEnum.Point), PromptStatus.None, false, false);
            // Cast<DBPoint> also proves nothing but points came back, since any other entity would
            // throw InvalidCastException.
            Assert.Equal(new[] { new Point3d(1, 2, 0), new Point3d(3, 4, 0) }, read.Cast<DBPoint>().Select(x => x.Position));
            Assert.All(read, x => Assert.Equal("KORYFES", x.Layer));
        }

        [Fact]
        public void ACropPolygonKeepsOnlyTheFeaturesItMeetsCutToIt()
        {
            string path = Export("crop", Square(0, 0, 10), Square(20, 0, 10));
            // The crop covers x 5 to 15 and y -5 to 15. That takes the right half of the first
            // square, 5 by 10 = 50, and misses the second square at x 20 to 30.
            var crop = (NetTopologySuite.Geometries.Polygon)new NetTopologySuite.IO.WKTReader().Read("POLYGON((5 -5,15 -5,15 15,5 15,5 -5))");

            var read = ReadFromShapefile(path, Options("0", CentroidTypeEnum.None), PromptStatus.OK, true, false, crop);

            // Single shows that the second square is dropped entirely.
            var polyline = Assert.IsType<Polyline>(Assert.Single(read));
            Assert.Equal(50, polyline.Area, 6);

            // a crop that meets the second square only at its corner cuts it to a point, which has no centroid mark
            crop = (NetTopologySuite.Geometries.Polygon)new NetTopologySuite.IO.WKTReader().Read("POLYGON((5 5,15 5,20 10,15 15,5 15,5 5))");
            // The first square is cut to x 5..10, y 5..10, area 25, while the second meets this
            // crop only at (20,10).
            read = ReadFromShapefile(path, Options("0", CentroidTypeEnum.None), PromptStatus.OK, true, false, crop);
            // The corner point yields no entity when the centroid type is None, so only one
            // polyline remains.
            Assert.Equal(25, Assert.IsType<Polyline>(Assert.Single(read)).Area, 6);
        }

        [Fact]
        public void AGeoJsonFileOfTwoPolygonsAndAPointReadsIntoTheDrawing()
        {
            string path = Path.Combine(dir, "two.geojson");
            // The features' property sets differ: only A has a date, and the point has no polygon.
            File.WriteAllText(path, @"{""type"":""FeatureCollection"",""features"":[
{""type"":""Feature"",""properties"":{""name"":""A"",""kind"":""PARCEL"",""date"":""2019-05-14T00:00:00""},""geometry"":{""type"":""Polygon"",""coordinates"":[[[0,0],[10,0],[10,10],[0,10],[0,0]]]}},
{""type"":""Feature"",""properties"":{""name"":""B"",""kind"":""PARCEL""},""geometry"":{""type"":""Polygon"",""coordinates"":[[[10,0],[20,0],[20,10],[10,10],[10,0]]]}},
{""type"":""Feature"",""properties"":{""name"":""P1"",""kind"":""VERTEX""},""geometry"":{""type"":""Point"",""coordinates"":[5,15]}}]}");
            var options = Options(null, CentroidTypeEnum.Text, "name", "LABELS");
            // ShpLayer names the property "kind", whose value becomes each entity's layer: PARCEL
            // for the polygons and VERTEX for the point.
            options.LayerToChoose.ShpLayer = "kind";

            // The read entities are appended here and their ids reopened below, to check what the
            // drawing actually holds.
            var ids = Active.AppendEntities(ReadFeatures(ReadJsonFeatures(path), options, PromptStatus.None, false, false, null));

            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                var drawn = ids.Select(x => (Entity)tr.GetObject(x, OpenMode.ForRead)).ToList();
                // Each parcel is a 10 by 10 square, so each has area 100.
                Assert.Equal(new[] { 100.0, 100.0 }, drawn.OfType<Polyline>().Where(x => x.Layer == "PARCEL").Select(x => x.Area));
                // With text centroids every feature gets a label from "name", the point included;
                // sorting makes the check independent of read order.
                Assert.Equal(new[] { "A", "B", "P1" }, drawn.OfType<DBText>().Select(x => x.TextString).OrderBy(x => x));
                // The point's label lies at the point itself, (5,15), on its feature layer VERTEX
                // rather than on LABELS.
                Assert.Equal(new Point3d(5, 15, 0), drawn.OfType<DBText>().Single(x => x.Layer == "VERTEX").Position);
            }
        }
    }
}
