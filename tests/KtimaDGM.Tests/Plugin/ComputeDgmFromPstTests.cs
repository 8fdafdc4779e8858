using System.Collections.Generic;
using System.Linq;
using CheckBox = System.Windows.Forms.CheckBox;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Geometry;
using KtimaDGM.Classes;
using KtimaDGM.UI;
using NetTopologySuite.Geometries;
using Xunit;
using Polyline = Gssoft.Gscad.DatabaseServices.Polyline;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>KTM_ComputeDgmFromPst behind the licence check and the dialog: the final parcels from the cadastre's parcels.</summary>
    public class ComputeDgmFromPstTests
    {
        static Polyline Rect(double x0, double y0, double x1, double y1)
        {
            var pl = new Polyline();
            var corners = new[] { new Point2d(x0, y0), new Point2d(x1, y0), new Point2d(x1, y1), new Point2d(x0, y1) };
            for (int i = 0; i < corners.Length; i++)
                pl.AddVertexAt(i, corners[i], 0, 0, 0);
            pl.Closed = true;
            return pl;
        }

        static Geometry Box(double x0, double y0, double x1, double y1) => new GeometryFactory().ToGeometry(new Envelope(x0, x1, y0, y1));

        // PST_KAEK: A (0,0)-(10,10), B (10,0)-(20,10), C (20,0)-(30,10) labelled at their centres; the final parcels on
        // DGM_PROP_FINAL. The DwgType reads each layer's parcels with the labels inside them.
        static DwgType Diagram(params Polyline[] finals)
        {
            Application.DocumentManager.Add("");
            Active.CreateLayer("PST_KAEK");
            Active.CreateLayer("DGM_PROP_FINAL");
            foreach (var (code, x) in new[] { ("A", 0), ("B", 10), ("C", 20) })
                Active.AppendEntities(new Entity[] { Rect(x, 0, x + 10, 10),
                    new DBText { TextString = code, Position = new Point3d(x + 5, 5, 0), Height = 1 } }, "PST_KAEK");
            Active.AppendEntities(finals, "DGM_PROP_FINAL");
            return new DwgType(TopoTypeEnum.dgmDiorthosi, Commands.GetKthmClasses());
        }

        static void Draw(DwgType dwgtype, bool delete)
        {
            var form = new frmComputeDgm();
            ((CheckBox)form.Controls["chkDelete"]).Checked = delete;
            new Commands().DrawDgmFromPst(dwgtype, form, new HelpingTools());
        }

        static void AssertParcels(string layer, params Geometry[] expected)
        {
            var drawn = HelpingTools.ReadLineGeometry(layer).Select(l => new Polygon(new LinearRing(l.Coordinates))).ToList();
            Assert.Equal(expected.Length, drawn.Count);
            Assert.All(expected, e => Assert.Contains(drawn, d => d.EqualsTopologically(e)));
        }

        static Dictionary<string, Point3d> Labels(string layer)
        {
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                var texts = HelpingTools.GetTxtEntities(layer).Select(id => (DBText)tr.GetObject(id, OpenMode.ForRead))
                    .ToDictionary(t => t.TextString, t => t.Position);
                tr.Commit();
                return texts;
            }
        }

        // The final parcel is A corrected, taking a strip of B: A is covered, B keeps (14,0)-(20,10), C is untouched.
        [Fact]
        public void APartlyTakenParcelLeavesItsRemainderOnDgmPropFinalWithItsKaek()
        {
            var dwgtype = Diagram(Rect(0, 0, 14, 10));

            var (modified, toExamine) = new HelpingTools().ComputeDgmPropFinalFromPST(dwgtype.GeotemsPst, dwgtype.GeotemsFinal, dwgtype.pst.TxtGeometries);
            var remainderOfB = modified.Single(x => x.Code == "B");
            Assert.True(remainderOfB.Poly.EqualsTopologically(Box(14, 0, 20, 10)));
            Assert.Equal(Obdevik.ObdevikTypeEnum.DGM_PROP_FINAL, remainderOfB.ObdevikType);
            Assert.DoesNotContain(modified, x => x.Code == "A");
            Assert.Empty(toExamine);

            Draw(dwgtype, delete: false);

            AssertParcels("DGM_PROP_FINAL", Box(0, 0, 14, 10), Box(14, 0, 20, 10), Box(20, 0, 30, 10));
            // The cadastre keeps its parcels as they were, the unchanged C too, and every label.
            AssertParcels("PST_KAEK", Box(0, 0, 10, 10), Box(10, 0, 20, 10), Box(20, 0, 30, 10));
            Assert.Equal(new Point3d(15, 5, 0), Labels("PST_KAEK")["B"]);
            Assert.Equal(new[] { "A", "B", "C" }, Labels("PST_KAEK").Keys.OrderBy(x => x));
            Assert.DoesNotContain("DGM_PROP_FINAL-TO_EXAMINE", Active.ListofAllLayers());
        }

        [Fact]
        public void WithDeleteTheUnchangedParcelAndItsLabelGo()
        {
            var dwgtype = Diagram(Rect(0, 0, 14, 10));

            Draw(dwgtype, delete: true);

            AssertParcels("DGM_PROP_FINAL", Box(0, 0, 14, 10), Box(14, 0, 20, 10));
            AssertParcels("PST_KAEK", Box(0, 0, 10, 10), Box(10, 0, 20, 10));
            Assert.Equal(new[] { "A", "B" }, Labels("PST_KAEK").Keys.OrderBy(x => x));
        }

        // The final parcel crosses B from side to side: B's remainder is in two pieces.
        [Fact]
        public void ARemainderInTwoPiecesIsLeftToExamine()
        {
            var dwgtype = Diagram(Rect(13, 0, 17, 10));

            Draw(dwgtype, delete: false);

            AssertParcels("DGM_PROP_FINAL-TO_EXAMINE", Box(10, 0, 13, 10), Box(17, 0, 20, 10));
        }

        // The final parcel misses A's right side by less than the tolerance (0.001): no sliver of A is left.
        [Fact]
        public void ASliverThinnerThanTheToleranceIsNoRemainder()
        {
            var dwgtype = Diagram(Rect(0, 0, 9.9996, 10));

            var (modified, toExamine) = new HelpingTools().ComputeDgmPropFinalFromPST(dwgtype.GeotemsPst, dwgtype.GeotemsFinal, dwgtype.pst.TxtGeometries);

            Assert.Equal(new[] { "B", "C" }, modified.Select(x => x.Code));
            Assert.Empty(toExamine);
        }
    }
}
