using System.Collections.Generic;
using System.Linq;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Geometry;
using KtimaDGM.Classes;
using NetTopologySuite.Geometries;
using Xunit;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>KTM_GetBoundary and KTM_GetBoundaryFromPstDgm behind the licence check: the drawing's lines and Polygonizer.</summary>
    public class GetBoundaryTests
    {
        // A 3 x 2 grid of 10 x 10 faces over (0,0)-(30,20), drawn with single lines on the layer.
        static Database GridOfLines(string layer)
        {
            Database db = Application.DocumentManager.Add("").Database;
            Active.CreateLayer(layer);
            var lines = new List<Entity>();
            for (int y = 0; y <= 20; y += 10)
                lines.Add(new Line(new Point3d(0, y, 0), new Point3d(30, y, 0)));
            for (int x = 0; x <= 30; x += 10)
                lines.Add(new Line(new Point3d(x, 0, 0), new Point3d(x, 20, 0)));
            Active.AppendEntities(lines, layer);
            return db;
        }

        static List<Geometry> Polygons(Database db, List<LineString> lines, params Coordinate[] picks) =>
            Polygonizer.GetPolygons(picks.ToList(),
                new Envelope(db.Extmin.X, db.Extmax.X, db.Extmin.Y, db.Extmax.Y), lines);

        [Fact]
        public void PointsInsideTwoFacesGiveThoseTwoClosedPolygons()
        {
            Database db = GridOfLines("0");

            var polys = Polygons(db, HelpingTools.LinesFromDatabase(), new Coordinate(5, 5), new Coordinate(25, 15));

            Assert.Equal(2, polys.Count);
            Assert.All(polys, p => Assert.Equal(100, p.Area, 6));
            Assert.Equal(new Envelope(0, 10, 0, 10), polys[0].EnvelopeInternal);
            Assert.Equal(new Envelope(20, 30, 10, 20), polys[1].EnvelopeInternal);
        }

        [Fact]
        public void APointOutsideEveryFaceFindsNothingUpToTheDrawingExtents()
        {
            Database db = GridOfLines("0");

            Assert.Empty(Polygons(db, HelpingTools.LinesFromDatabase(), new Coordinate(200, 150)));
        }

        // A line on another layer splits the DGM_PROP_FINAL face; the PstDgm variant does not see it.
        [Fact]
        public void ThePstDgmVariantIgnoresLinesOnOtherLayers()
        {
            Database db = Application.DocumentManager.Add("").Database;
            Active.CreateLayer("DGM_PROP_FINAL");
            Active.CreateLayer("PST_KAEK");
            var outline = new Polyline();
            var corners = new[] { new Point2d(0, 0), new Point2d(20, 0), new Point2d(20, 10), new Point2d(0, 10) };
            for (int i = 0; i < corners.Length; i++)
                outline.AddVertexAt(i, corners[i], 0, 0, 0);
            outline.Closed = true;
            Active.AppendEntities(new[] { outline }, "DGM_PROP_FINAL");
            Active.AppendEntities(new[] { new Line(new Point3d(20, 0, 0), new Point3d(30, 5, 0)),
                new Line(new Point3d(30, 5, 0), new Point3d(20, 10, 0)) }, "PST_KAEK");
            Active.AppendEntities(new[] { new Line(new Point3d(10, 0, 0), new Point3d(10, 10, 0)) }, "0");

            var pstDgm = Polygons(db, HelpingTools.DgmPstLinesFromDatabase(), new Coordinate(5, 5), new Coordinate(22, 5));
            var all = Polygons(db, HelpingTools.LinesFromDatabase(), new Coordinate(5, 5));

            Assert.Equal(new[] { 200d, 50d }, pstDgm.Select(p => System.Math.Round(p.Area, 6)));
            Assert.Equal(100, all.Single().Area, 6);
        }
    }
}
