using System.Collections.Generic;
using System.Linq;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Geometry;
using KtimaDGM.Classes;
using NetTopologySuite.Geometries;
using Xunit;
using Polyline = Gssoft.Gscad.DatabaseServices.Polyline;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>KTM_CreateDgmPropFinalFromLineXm and KTM_CreateVstFinal behind the licence check.</summary>
    public class CreateDgmPropFinalVstFinalTests
    {
        // A closed polyline over (x0,0)-(x1,10) with its code at an inside point, on the layer.
        static void Parcel(string layer, double x0, double x1, string code)
        {
            Active.CreateLayer(layer);
            var pl = new Polyline();
            var corners = new[] { new Point2d(x0, 0), new Point2d(x1, 0), new Point2d(x1, 10), new Point2d(x0, 10) };
            for (int i = 0; i < corners.Length; i++)
                pl.AddVertexAt(i, corners[i], 0, 0, 0);
            pl.Closed = true;
            Active.AppendEntities(new Entity[] { pl, new DBText { TextString = code, Height = 0.8, Position = new Point3d(x0 + 1, 1, 0) } }, layer);
        }

        static void Line(string layer, double x)
        {
            Active.CreateLayer(layer);
            var pl = new Polyline();
            pl.AddVertexAt(0, new Point2d(x, -2), 0, 0, 0);
            pl.AddVertexAt(1, new Point2d(x, 12), 0, 0, 0);
            Active.AppendEntities(new[] { pl }, layer);
        }

        // The drawing's parcels as DwgType gives them to the commands.
        static DwgType Dwg() => new DwgType(TopoTypeEnum.Topo, Commands.GetKthmClasses());

        // The faces drawn on a layer (area, code) in order of their left edge.
        static List<(double Area, string Code)> Drawn(string layer)
        {
            var polys = HelpingTools.ReadLineGeometry(layer).Select(x => new Polygon(new LinearRing(x.Coordinates))).ToList();
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                var texts = HelpingTools.GetTxtEntities(layer).Select(id => (DBText)tr.GetObject(id, OpenMode.ForRead)).ToList();
                Assert.Equal(polys.Count, texts.Count);
                Assert.All(texts, t => Assert.Equal(0.8, t.Height));
                tr.Commit();
                return polys.OrderBy(p => p.EnvelopeInternal.MinX).Select(p => (System.Math.Round(p.Area, 6),
                    texts.Single(t => p.Contains(new NetTopologySuite.Geometries.Point(t.Position.X, t.Position.Y))).TextString)).ToList();
            }
        }

        [Fact]
        public void ALineXmAcrossAPstParcelGivesTwoFinalParcelsWithItsKaekAndItsArea()
        {
            Application.DocumentManager.Add("");
            Parcel("PST_KAEK", 0, 20, "050011111111");
            Parcel("DGM_PROP_FINAL", 0, 5, "OLD");
            Line("LINE_XM", 8);
            var dwg = Dwg();

            new HelpingTools().ComputeDgmPropFinalFromLineXm(dwg.GeotemsPst, dwg.GeotemsLineXm);

            Assert.Equal(new[] { (80d, "050011111111"), (120d, "050011111111") }, Drawn("DGM_PROP_FINAL"));
        }

        // With no DGM_PROP_FINAL the PST_KAEK parcels are cut; only a parcel a line divides gives VST_FINAL.
        [Fact]
        public void ALineXmVstAcrossAPstParcelWithoutFinalGivesItsPieces()
        {
            Application.DocumentManager.Add("");
            Parcel("PST_KAEK", 0, 10, "A");
            Parcel("PST_KAEK", 10, 20, "B");
            Line("LINE_XM_VST", 4);
            var dwg = Dwg();

            new HelpingTools().ComputeVstFinal(dwg.GeotemsPst, dwg.GeotemsFinal, dwg.GeotemsLineXmVst);

            Assert.Equal(new[] { (40d, "A"), (60d, "A") }, Drawn("VST_FINAL"));
        }

        // DGM_PROP_FINAL gives the parcel where it lies, PST_KAEK where it does not.
        [Fact]
        public void VstFinalTakesTheFinalParcelWhereThereIsOneAndThePstElsewhere()
        {
            Application.DocumentManager.Add("");
            Parcel("PST_KAEK", 0, 10, "A");
            Parcel("PST_KAEK", 10, 20, "B");
            Parcel("DGM_PROP_FINAL", 0, 10, "A1");
            Line("LINE_XM_VST", 4);
            Line("LINE_XM_VST", 15);
            var dwg = Dwg();

            new HelpingTools().ComputeVstFinal(dwg.GeotemsPst, dwg.GeotemsFinal, dwg.GeotemsLineXmVst);

            Assert.Equal(new[] { (40d, "A1"), (60d, "A1"), (50d, "B"), (50d, "B") }, Drawn("VST_FINAL"));
        }
    }
}
