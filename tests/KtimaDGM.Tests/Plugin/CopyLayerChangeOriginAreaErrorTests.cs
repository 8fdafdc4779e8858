/*
 * Tests HelpingTools.CopyPolylineToNewLayer, Commands.PolylineWithNewOrigin and the static
 * Commands.AreaError formula. The first two tests add their own document and build their polylines
 * with Square. The copy test reads both layers back in one transaction, while the origin test
 * checks only the returned polylines.
 */
using System.Linq;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.Colors;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Geometry;
using KtimaDGM.Classes;
using Xunit;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>The KTM_Copy... commands, KTM_ChangeOrigin and KTM_CalcAreaError behind the licence check.</summary>
    public class CopyLayerChangeOriginAreaErrorTests
    {
        /// <summary>
        /// Corners run counterclockwise from (0,0); the origin test's expected orders depend on
        /// this.
        /// </summary>
        static Polyline Square()
        {
            var pl = new Polyline();
            var corners = new[] { new Point2d(0, 0), new Point2d(10, 0), new Point2d(10, 10), new Point2d(0, 10) };
            for (int i = 0; i < corners.Length; i++)
                pl.AddVertexAt(i, corners[i], 0, 0, 0);
            pl.Closed = true;
            return pl;
        }

        static Point2d[] Vertices(Polyline pl) =>
            Enumerable.Range(0, pl.NumberOfVertices).Select(i => pl.GetPoint2dAt(i)).ToArray();

        /// <summary>
        /// Only the polyline is copied: the text stays on TOPO_PROP, and the new layer takes ACI
        /// colour 4 from the third argument.
        /// </summary>
        [Fact]
        public void ACopyKeepsTheSourceAndPutsEqualPolylinesOnTheNewLayerWithItsColour()
        {
            Database db = Application.DocumentManager.Add("").Database;
            Active.CreateLayer("TOPO_PROP");
            Active.AppendEntities(new Entity[] { Square(), new DBText { TextString = "1", Position = new Point3d(5, 5, 0) } }, "TOPO_PROP");

            new HelpingTools().CopyPolylineToNewLayer("TOPO_PROP", "DGM_PROP_FINAL", 4);

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                var source = HelpingTools.GetEntities("TOPO_PROP").Select(id => (Polyline)tr.GetObject(id, OpenMode.ForRead)).Single();
                var copy = HelpingTools.GetEntities("DGM_PROP_FINAL").Select(id => (Polyline)tr.GetObject(id, OpenMode.ForRead)).Single();
                Assert.Equal(Vertices(source), Vertices(copy));
                Assert.True(copy.Closed);
                Assert.Empty(HelpingTools.GetTxtEntities("DGM_PROP_FINAL"));
                var layer = (LayerTableRecord)tr.GetObject(((LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForRead))["DGM_PROP_FINAL"], OpenMode.ForRead);
                Assert.Equal(Color.FromColorIndex(ColorMethod.ByAci, 4), layer.Color);
                tr.Commit();
            }
        }

        /// <summary>
        /// The picked point (10,10) is the third corner. Clockwise the vertices run
        /// (10,10),(10,0),(0,0),(0,10), and counterclockwise the other way. The mixed-case mode
        /// strings must both be honoured.
        /// </summary>
        [Fact]
        public void ChangeOriginStartsAtThePickedVertexClockwiseAndCounterClockwise()
        {
            Application.DocumentManager.Add("");
            var commands = new Commands();

            var cw = (Polyline)commands.PolylineWithNewOrigin(Square(), new Point3d(10, 10, 0), "cW");
            var ccw = (Polyline)commands.PolylineWithNewOrigin(Square(), new Point3d(10, 10, 0), "Ccw");

            // Take(4) compares only the four corners, so a repeated closing vertex does not fail
            // it.
            Assert.Equal(new[] { new Point2d(10, 10), new Point2d(10, 0), new Point2d(0, 0), new Point2d(0, 10) }, Vertices(cw).Take(4));
            Assert.Equal(new[] { new Point2d(10, 10), new Point2d(0, 10), new Point2d(0, 0), new Point2d(10, 0) }, Vertices(ccw).Take(4));
            // GeomToDwg keeps the ring's closing vertex on the closed polyline.
            Assert.True(cw.Closed && ccw.Closed);
        }

        // A 100 m x 100 m parcel: 201 m² at 1:1000 (0.5 m a side), 816 m² at 1:5000 (2 m a side).
        [Fact]
        public void TheAreaToleranceOfAHundredMetreSquareAtOneToOneThousandAndOneToFiveThousand()
        {
            // 10000 and 400 are the square's area and perimeter, and 1000 and 5000 are the scale
            // denominators. The last argument compares the results to six decimals.
            Assert.Equal(201, Commands.AreaError(10000, 400, 1000), 6);
            Assert.Equal(816, Commands.AreaError(10000, 400, 5000), 6);
        }
    }
}
