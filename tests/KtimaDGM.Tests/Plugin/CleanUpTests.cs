/*
 * Runs the cleanup helpers of Commands on small drawings and checks what each layer holds
 * afterwards. xUnit creates a new instance of the class for every test, so the constructor adds a
 * fresh document before each one and no entities carry over between tests. Each test draws with
 * Pline and Active.AppendEntity, then runs the helpers, then reads the layers back as
 * NetTopologySuite line strings. Two-layer cleanups return lists, and those lists are appended
 * with AppendAllDistinctsPolylinesInLst before the layers are read.
 */
using System.Collections.Generic;
using System.Linq;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.Colors;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Geometry;
using KtimaDGM.Classes;
using NetTopologySuite.Geometries;
using Xunit;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>KTM_CleanUp past the licence check: the Commands helpers it runs, on drawings in the CAD stand-in.</summary>
    public class CleanUpTests
    {
        /// <summary>
        /// Snapping tolerance for every cleanup call; the gaps of 0.003 to 0.005 drawn below all
        /// fall under it.
        /// </summary>
        const double Tol = 0.01;

        public CleanUpTests() => Application.DocumentManager.Add("");

        /// <summary>
        /// Takes x,y pairs, so 8 numbers give 4 vertices; integer division drops an odd last
        /// number. Zero bulge and widths keep every segment straight.
        /// </summary>
        static void Pline(string layer, bool closed, params double[] xy)
        {
            var pl = new Polyline { Layer = layer, Closed = closed };
            for (int i = 0; i < xy.Length / 2; i++)
                pl.AddVertexAt(i, new Point2d(xy[2 * i], xy[2 * i + 1]), 0, 0, 0);
            Active.AppendEntity(pl);
        }

        /// <summary>
        /// Cast throws if the layer holds a geometry that is not a LineString, which fails the
        /// test.
        /// </summary>
        static List<LineString> Curves(string layer) => HelpingTools.ReadLineGeometry(layer).Cast<LineString>().ToList();

        static IEnumerable<LineSegment> Segments(LineString ls) =>
            Enumerable.Range(1, ls.NumPoints - 1).Select(i => new LineSegment(ls.GetCoordinateN(i - 1), ls.GetCoordinateN(i)));

        /// <summary>
        /// The second parcel's left side misses the first parcel's right side by up to 0.004. The
        /// corner (10.004, 0.003) is within Tol of (10, 0), and (10.003, 6) is 0.003 from the first
        /// parcel's side. Both parcels must therefore share the segment (10,0)-(10.003,6), which
        /// EqualsTopologically accepts in either direction.
        /// </summary>
        [Fact]
        public void TwoParcelsWhoseSharedEdgeMissesComeOutSnappedAndNodedWithTheirTexts()
        {
            Pline("PST_KAEK", true, 0, 0, 10, 0, 10, 10, 0, 10);
            Pline("PST_KAEK", true, 10.004, 0.003, 20, 0, 20, 6, 10.003, 6);
            Active.AppendEntity(new DBText { Layer = "PST_KAEK", TextString = "050101001001", Position = new Point3d(5, 5, 0) });
            Active.AppendEntity(new DBText { Layer = "PST_KAEK", TextString = "050101001002", Position = new Point3d(15, 3, 0) });

            Commands.CleanUpBetweenTwoLayers(Tol, out var pst, "PST_KAEK", out var final, "DGM_PROP_FINAL");
            Commands.AppendAllDistinctsPolylinesInLst(pst);
            Commands.AppendAllDistinctsPolylinesInLst(final);

            var parcels = Curves("PST_KAEK");
            var shared = new LineSegment(new Coordinate(10, 0), new Coordinate(10.003, 6));
            Assert.Equal(2, parcels.Count);
            Assert.All(parcels, p => Assert.True(p.IsClosed));
            Assert.All(parcels, p => Assert.Contains(Segments(p), s => s.EqualsTopologically(shared)));
            Assert.Equal(2, HelpingTools.GetTxtEntities("PST_KAEK").Count());
            Assert.Empty(Curves("DGM_PROP_FINAL"));
        }

        /// <summary>
        /// The repeated vertex (5, 0) makes a zero-length segment, so only three distinct
        /// coordinates may remain.
        /// </summary>
        [Fact]
        public void AZeroLengthSegmentIsRemoved()
        {
            Pline("AREA_D", false, 0, 0, 5, 0, 5, 0, 5, 5);

            Commands.CleanUpBetweenTwoLayers(Tol, out var areaD, "AREA_D", out var areaA, "AREA_A");
            Commands.AppendAllDistinctsPolylinesInLst(areaD);
            Commands.AppendAllDistinctsPolylinesInLst(areaA);

            Assert.Equal(new[] { new Coordinate(0, 0), new Coordinate(5, 0), new Coordinate(5, 5) }, Curves("AREA_D").Single().Coordinates);
        }

        /// <summary>
        /// The VST line runs 0.003 to 0.004 from the square's left side. It gains nodes at (0,0)
        /// and (0,10) and keeps its own ends.
        /// </summary>
        [Fact]
        public void VstLinesAreNodedOntoTopoProp()
        {
            Pline("TOPO_PROP", true, 0, 0, 10, 0, 10, 10, 0, 10);
            Pline("VST", false, -0.003, -5, 0.004, 15);

            Commands.AppendAllDistinctsPolylinesInLst(Commands.CleanUpGivenToBaseLayer(Tol, "VST", "TOPO_PROP"));

            Assert.Equal(new[] { new Coordinate(-0.003, -5), new Coordinate(0, 0), new Coordinate(0, 10), new Coordinate(0.004, 15) },
                Curves("VST").Single().Coordinates);
            Assert.Single(Curves("TOPO_PROP"));
        }

        /// <summary>
        /// The line starts 0.005 from the BOUND_IMPL end. Afterwards it must be a polyline
        /// (AcDbPolyline) starting exactly at (10, 0). No append step follows, so the result is
        /// read straight from the drawing.
        /// </summary>
        [Fact]
        public void BoundImplAndBoundUnimplAreCleanedTogether()
        {
            Pline("BOUND_IMPL", false, 0, 0, 10, 0);
            Active.AppendEntity(new Line(new Point3d(10.004, 0.003, 0), new Point3d(10, 10, 0)) { Layer = "BOUND_UNIMPL" });

            Commands.CleanUpBoundImplUnimpl(Tol);

            Assert.Single(Curves("BOUND_IMPL"));
            var unimpl = HelpingTools.GetEntities("BOUND_UNIMPL").Single();
            Assert.Equal("AcDbPolyline", unimpl.ObjectClass.Name);
            Assert.Equal(new Coordinate(10, 0), Curves("BOUND_UNIMPL").Single().StartPoint.Coordinate);
        }

        /// <summary>
        /// The colour index, linetype and lineweight must survive the conversion.
        /// </summary>
        [Fact]
        public void LinesBecomePolylinesOnTheirLayerWithTheirProperties()
        {
            Active.AppendEntity(new Line(new Point3d(1, 2, 0), new Point3d(3, 4, 0))
            { Layer = "TOPO_PROP", Color = Color.FromColorIndex(ColorMethod.ByAci, 3), Linetype = "DASHED", LineWeight = LineWeight.LineWeight050 });

            Commands.ConvertLinesToPolylines();

            var id = HelpingTools.GetEntities("TOPO_PROP").Single();
            var pl = (Polyline)id.GetObject(OpenMode.ForRead);
            Assert.Equal(new[] { new Point2d(1, 2), new Point2d(3, 4) }, new[] { pl.GetPoint2dAt(0), pl.GetPoint2dAt(1) });
            Assert.Equal(((short)3, "DASHED", LineWeight.LineWeight050), (pl.Color.ColorIndex, pl.Linetype, pl.LineWeight));
        }
    }
}
