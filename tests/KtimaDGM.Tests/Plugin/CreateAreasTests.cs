using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using KtimaDGM.Classes;
using KtimaDGM.UI;
using NetTopologySuite.Geometries;
using Xunit;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>KTM_CreateAreas behind the licence check: the panel marks our parcels, computes and draws the parts.</summary>
    public class CreateAreasTests
    {
        static Obdevik Parcel(string code, double x0, double x1, bool ours = false) => new Obdevik
        {
            Codes = new List<string> { code },
            IsOurs = ours,
            Poly = new Polygon(new LinearRing(new[] { new Coordinate(x0, 0), new Coordinate(x1, 0),
                new Coordinate(x1, 10), new Coordinate(x0, 10), new Coordinate(x0, 0) }))
        };

        // What the panel drew: (layer, text or polyline area) in drawing order.
        static List<(string Layer, string Text, double Area)> Drawn(Database db)
        {
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(((BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead))[BlockTableRecord.ModelSpace], OpenMode.ForRead);
                var result = ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<Entity>()
                    .Where(e => e.Layer.StartsWith("AREA_"))
                    .Select(e => (e.Layer, (e as DBText)?.TextString, e is Polyline p ? p.Area : 0)).ToList();
                tr.Commit();
                return result;
            }
        }

        static List<(string Layer, string Text, double Area)> RunPanel(List<Obdevik> pst, List<Obdevik> final, string checkedArea = "TypeA")
        {
            Database db = Application.DocumentManager.Add("").Database;
            frmAreasPanel.checkedArea = checkedArea;
            using (var panel = new frmAreasPanel(pst, final, 0.001))
                panel.CreateAreas(1.0);
            return Drawn(db);
        }

        // Our parcel 1 (0-10) ends at 12 in DGM_PROP_FINAL: the strip 10-12 of parcel 2 is added to it.
        [Fact]
        public void OurBoundaryMovedIntoTheNeighbourGivesOneAreaDPart()
        {
            var drawn = RunPanel(new List<Obdevik> { Parcel("1", 0, 10, true), Parcel("2", 10, 20) },
                new List<Obdevik> { Parcel("1", 0, 12, true), Parcel("2", 12, 20) });

            Assert.Equal(new[] { ("AREA_D", (string)null), ("AREA_D-labels", "ΤΜΗΜΑ Δ1") }, drawn.Select(x => (x.Layer, x.Text)));
            Assert.Equal(20, drawn[0].Area, 6);
        }

        [Fact]
        public void OurBoundaryMovedBackGivesOneAreaAPart()
        {
            var drawn = RunPanel(new List<Obdevik> { Parcel("1", 0, 10, true), Parcel("2", 10, 20) },
                new List<Obdevik> { Parcel("1", 0, 7, true), Parcel("2", 7, 20) });

            Assert.Equal(new[] { ("AREA_A", (string)null), ("AREA_A-labels", "ΤΜΗΜΑ Α1") }, drawn.Select(x => (x.Layer, x.Text)));
            Assert.Equal(30, drawn[0].Area, 6);
        }

        // Both parcels are ours: the moved strip between them is of the kind checked in the panel.
        [Fact]
        public void APartBetweenTwoOfOurParcelsTakesTheCheckedKind()
        {
            var drawn = RunPanel(new List<Obdevik> { Parcel("1", 0, 10, true), Parcel("2", 10, 20, true) },
                new List<Obdevik> { Parcel("1", 0, 12, true), Parcel("2", 12, 20, true) }, "TypeD");

            Assert.Equal(new[] { "AREA_D", "AREA_D-labels" }, drawn.Select(x => x.Layer));
        }

        // Our parcels 2 and 4 lose three strips and gain one; read back as the diagram's layers, the command's sort
        // (geotemsLstWithAreas) puts them in the order of their numbers, each number on the part computed for it.
        [Fact]
        public void TheDrawnPartsComeBackInTheOrderOfTheirNumbers()
        {
            RunPanel(new List<Obdevik> { Parcel("1", 0, 10), Parcel("2", 10, 20, true), Parcel("3", 20, 30), Parcel("4", 30, 40, true), Parcel("5", 40, 50) },
                new List<Obdevik> { Parcel("1", 0, 12), Parcel("2", 12, 17, true), Parcel("3", 17, 34), Parcel("4", 34, 48, true), Parcel("5", 48, 50) });
            var commands = new Commands();
            typeof(Commands).GetField("dwgtype", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(commands, new DwgType(TopoTypeEnum.dgmDiorthosi, Commands.GetKthmClasses()));

            var sorted = (List<Obdevik>)typeof(Commands).GetMethod("geotemsLstWithAreas", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(commands, new object[] { new List<Obdevik>(), null, TopoTypeEnum.dgmDiorthosi });

            Assert.Equal(new[] { ("ΤΜΗΜΑ Α1", 20d), ("ΤΜΗΜΑ Α2", 30d), ("ΤΜΗΜΑ Α3", 40d), ("ΤΜΗΜΑ Δ1", 80d) },
                sorted.Select(x => (x.Code, System.Math.Round(x.Area, 6))));
        }
    }
}
