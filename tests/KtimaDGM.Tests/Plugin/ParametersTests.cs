using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using ExcelObdevik;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Geometry;
using KtimaDGM.Classes;
using KtimaDGM.Geometries;
using KtimaDGM.UI;
using NetTopologySuite.Features;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO;
using OfficeOpenXml;
using Xunit;
using EsriShapefile = NetTopologySuite.IO.Esri.Shapefile;
using Application = Gssoft.Gscad.ApplicationServices.Application;
using Label = System.Windows.Forms.Label;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>The parameters screen frmParameters and what it feeds: labeler, Excel tables, forest shapefiles.</summary>
    public class ParametersTests
    {
        // The culture every command sets first (CheckLicenseAndUpdate): el-GR with "." as decimal separator.
        static void PluginCulture()
        {
            Thread.CurrentThread.CurrentCulture = new CultureInfo("el-GR", false);
            Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = ".";
            Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = ",";
        }

        static string TempPath(string name)
        {
            string folder = Path.Combine(Path.GetTempPath(), "ktm-params-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return Path.Combine(folder, name);
        }

        static Obdevik Parcel(string wkt, Obdevik.ObdevikTypeEnum type, string code) =>
            new Obdevik { Poly = new WKTReader().Read(wkt), ObdevikType = type, Codes = new List<string> { code } };

        // A closed square polyline, and a label text inside it when a code is given.
        static void Square(string layer, double x, double y, string code = null)
        {
            Active.CreateLayer(layer);
            var pl = new Polyline { Layer = layer, Closed = true };
            foreach (var p in new[] { (x, y), (x, y + 10), (x + 10, y + 10), (x + 10, y) })
                pl.AddVertexAt(pl.NumberOfVertices, new Point2d(p.Item1, p.Item2), 0, 0, 0);
            Active.AppendEntity(pl);
            if (code != null)
                Active.AppendEntity(new DBText { Layer = layer, TextString = code, Position = new Point3d(x + 5, y + 5, 0), Height = 1 });
        }

        static T Find<T>(Form f, string name) where T : Control => (T)f.Controls.Find(name, true)[0];

        [Fact]
        public void ParametersPreselectLabelledParcelsAndReturnScaledSizes()
        {
            PluginCulture();
            Application.DocumentManager.Add("");
            Square("PST_KAEK", 0, 0, "050681203001");
            Square("PST_KAEK", 10, 0, "050681203002");
            Square("PST_KAEK", 20, 0);
            Square("DGM_PROP_FINAL", 0, 0, "050681203001");
            Square("DGM_PROP_FINAL", 10, 0);
            Square("DGM_PROP_FINAL", 20, 0, "050681203002");

            using (var f = new frmParameters(Commands.GetKthmClasses(), 0.001))
            {
                Assert.Equal(new[] { "050681203001", "050681203002" }, f.ReturnSelectedPst.Select(x => x.Code).OrderBy(x => x));
                Assert.Equal(new[] { "050681203001", "050681203002" }, f.ReturnSelectedDgm.Select(x => x.Code).OrderBy(x => x));

                // the "..." button's list: a tick per parcel; what is unticked leaves the selection
                using (var select = new frmSelectPolys(f.ReturnSelectedPst))
                {
                    var box = Find<CheckedListBox>(select, "lstPolys");
                    Assert.Equal(2, box.CheckedItems.Count);
                    box.SetItemChecked(box.Items.IndexOf("050681203002"), false);
                    Assert.Equal(new[] { true, false }, select.ReturnObdevikList.OrderBy(x => x.Code).Select(x => x.ToBeCreated));
                }
                Assert.Equal(new[] { "050681203001" }, f.ReturnSelectedPst.Select(x => x.Code));

                Find<TextBox>(f, "txtScaleInt").Text = "200";
                Assert.Equal(0.6, f.ReturnTbTxtHeight, 9);
                Assert.Equal(1.8, f.ReturnRowHeight, 9);
                Assert.Equal(6.0, f.ReturnCoordsColumn1Width, 9);
                Assert.Equal(12.0, f.ReturnAreaColumn1Width, 9);
                Assert.Equal(40.0, f.ReturnTableMaxHeight, 9);

                // the AREA_A/AREA_D tables take their distance columns from the "AREAS" ticks
                Find<RadioButton>(f, "radioBtnGeometrikiMetavoli").Checked = true;
                Find<CheckBox>(f, "chkDistAREAS").Checked = true;
                Find<CheckBox>(f, "chkDistAREASCAD").Checked = true;
                Assert.Equal(8.0, f.GetCoordsDistWidth(Obdevik.ObdevikTypeEnum.AREA_D), 9);
                Assert.True(f.GetCoordsDist(Obdevik.ObdevikTypeEnum.AREA_A));
            }
        }

        // OK waits for every size and the forest tolerance to be a number, whichever box the user changed last.
        [Fact]
        public void OkStaysOffWhileASizeOrTheForestToleranceIsNoNumber()
        {
            PluginCulture();
            Application.DocumentManager.Add("");
            Square("PST_KAEK", 0, 0, "050681203001");
            Square("DGM_PROP_FINAL", 0, 0, "050681203001");

            using (var f = new frmParameters(Commands.GetKthmClasses(), 0.001))
            {
                var ok = Find<Button>(f, "yesButton");
                Find<RadioButton>(f, "radioBtnGeometrikiMetavoli").Checked = true;
                Find<CheckBox>(f, "chkCreateDgm").Checked = true;
                Assert.True(ok.Enabled);

                Find<TextBox>(f, "txtAreasCol1Width").Text = "";
                Find<CheckBox>(f, "chkCreatePst").Checked = true;
                Assert.False(ok.Enabled);
                Find<TextBox>(f, "txtAreasCol1Width").Text = "0.060";

                Find<TextBox>(f, "txtDimHeight").Text = "";
                Assert.False(ok.Enabled);
                Find<TextBox>(f, "txtDimHeight").Text = "0.002";

                Find<TextBox>(f, "txtDasikaTolerance").Text = "";
                Assert.False(ok.Enabled);
            }
        }

        [Fact]
        public void LabelerNamesSharedVerticesOnceWithOneNumberingPerPrefix()
        {
            var a = Parcel("POLYGON ((0 0, 0 10, 10 10, 10 0, 0 0))", Obdevik.ObdevikTypeEnum.PST_KAEK, "A");
            var b = Parcel("POLYGON ((10 0, 10 10, 20 10, 20 0, 10 0))", Obdevik.ObdevikTypeEnum.PST_KAEK, "B");
            var c = Parcel("POLYGON ((30 0, 30 10, 40 10, 40 0, 30 0))", Obdevik.ObdevikTypeEnum.BLD, "C");
            var types = new SortedDictionary<Obdevik.ObdevikTypeEnum, ObdevikLabeler.PointNameType>
            {
                [Obdevik.ObdevikTypeEnum.PST_KAEK] = new ObdevikLabeler.PointNameType { Type = ObdevikLabeler.PointNameTypeEnum.Number, Prefix = "Π" },
                [Obdevik.ObdevikTypeEnum.BLD] = new ObdevikLabeler.PointNameType { Type = ObdevikLabeler.PointNameTypeEnum.Alpha, Prefix = "" },
            };
            var points = new List<KtimaDGM.Geometries.Point>();

            var named = ObdevikLabeler.GetObdevikWithNamedPoints(0.001, new List<Obdevik> { a, b, c }, types, DirectionEnum.CW, 1.0, 0.5, points);

            Assert.Equal("Π1, Π2, Π3, Π4, Π1", named[0].NamedVertices);
            Assert.Equal(new[] { "Π1", "Π2", "Π3", "Π4", "Π5", "Π6" }, points.Where(x => x.X <= 20).Select(x => x.Label.Text).OrderBy(x => x));
            Assert.Equal("Α, Β, Γ, Δ, Α", named[2].NamedVertices);
            var shared = named[1].ListOfNamedPoints.Where(p => p.X == 10).Select(p => p.Label.Text).Distinct().OrderBy(x => x);
            Assert.Equal(named[0].ListOfNamedPoints.Where(p => p.X == 10).Select(p => p.Label.Text).Distinct().OrderBy(x => x), shared);
            Assert.Equal("Π1,...,Π4, Π1", named[0].ZippedNamedVertices(((Polygon)named[0].Poly).Shell, 0.001));
            Assert.All(named[0].ListOfNamedPoints, p => Assert.Equal(PointLayerEnum.σημείο_PST_KAEK, p.PointLayer));
        }

        [Fact]
        public void PointComparerTakesPointsWithinItsToleranceAsOne()
        {
            var points = new[] { new KtimaDGM.Geometries.Point { X = 1, Y = 1 }, new KtimaDGM.Geometries.Point { X = 1.0004, Y = 1 }, new KtimaDGM.Geometries.Point { X = 2, Y = 1 } };

            Assert.Equal(new[] { 1.0, 2 }, points.Distinct(new PointEqualityComparer(0.001)).Select(x => x.X));
        }

        [Fact]
        public void ExcelCreatorWritesTheTableNumbersAsNumbers()
        {
            PluginCulture();
            var table = new Table();
            table.SetSize(4, 3);
            string[,] cells =
            {
                { "ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΑΡΧΙΚΟΥ ΓΕΩΤΕΜΑΧΙΟΥ", "", "" },
                { "Α/Α", "Χ", "Υ" },
                { "Π1", "476000.125", "4204000.5" },
                { "Ε = 123.45 τ.μ.", "", "" },
            };
            for (int r = 0; r < 4; r++)
                for (int c = 0; c < 3; c++)
                    table.Cells[r, c].TextString = cells[r, c];
            var collector = new ExcelObdevikDataCollector();
            collector.CollectDataFromTable(table);
            string file = TempPath("obdevik.xlsx");

            new ExcelObdevikCreator(file, collector, 3).Create();

            using (var package = new ExcelPackage(new FileInfo(file)))
            {
                var sheet = package.Workbook.Worksheets["Sheet_1"];
                Assert.Equal(476000.125, sheet.Cells[3, 2].Value);
                Assert.Equal(4204000.5, sheet.Cells[3, 3].Value);
                Assert.Equal("0.000", sheet.Cells[3, 2].Style.Numberformat.Format);
                Assert.Equal("Π1", sheet.Cells[3, 1].Value);
                Assert.True(sheet.Cells[1, 1].Merge);
                Assert.True(sheet.Cells[4, 1].Merge);
            }
        }

        // A forest map: the left half of the square 0..10 non-forest (ΑΑ), the right half forest (the given category).
        static string ForestShapefile(string column, string category)
        {
            string shp = TempPath("dasika.shp");
            var reader = new WKTReader();
            var features = new[]
            {
                new Feature(reader.Read("POLYGON ((-5 -5, -5 15, 5 15, 5 -5, -5 -5))"), new AttributesTable { { column, "ΑΑ" } }),
                new Feature(reader.Read("POLYGON ((5 -5, 5 15, 15 15, 15 -5, 5 -5))"), new AttributesTable { { column, category } }),
            };
            EsriShapefile.WriteAllFeatures(features, shp, null, Encoding.GetEncoding("windows-1253"));
            return shp;
        }

        [Fact]
        public void ForestShapefileIsTestedAndSplitsTheParcelsIntoForestParts()
        {
            Application.DocumentManager.Add("");
            string forest = ForestShapefile("KATHGORDX", "ΔΔ");

            Assert.True(Dasika.ShpTest(forest, out string ok, "windows-1253"), ok);
            string unknown = ForestShapefile("KATHGORDX", "ΔΓ");
            Assert.False(Dasika.ShpTest(unknown, out string badValue, "windows-1253"));
            Assert.Contains("δασικού χαρακτηρισμού", badValue);
            Assert.False(Dasika.ShpTest(ForestShapefile("KATHGOR", "ΔΔ"), out string noColumn, "windows-1253"));
            Assert.Contains("KATHGORDX", noColumn);

            var topo = new List<Obdevik> { Parcel("POLYGON ((0 0, 0 10, 10 10, 10 0, 0 0))", Obdevik.ObdevikTypeEnum.TOPO_PROP, "ΙΔ1") };
            var parts = Dasika.DasikaList(0.001, "", "windows-1253", forest, "windows-1253", topo, 0.01).Cast<Dasika.DasikoObdevik>()
                .OrderBy(x => x.Poly.Centroid.X).ToList();
            Assert.Equal(new[] { "ΙΔ1-1", "ΙΔ1-2" }, parts.Select(x => x.Code).OrderBy(x => x));
            Assert.Equal(new bool?[] { false, true }, parts.Select(x => x.IsDasiko));
            Assert.All(parts, x => Assert.Equal(50, x.Area, 6));

            // a category the map doesn't know leaves its half unclassified, not forest
            parts = Dasika.DasikaList(0.001, "", "windows-1253", unknown, "windows-1253", topo, 0.01).Cast<Dasika.DasikoObdevik>()
                .OrderBy(x => x.Poly.Centroid.X).ToList();
            Assert.Equal(new bool?[] { false, null }, parts.Select(x => x.IsDasiko));
        }

        [Fact]
        public void ValidatedForestMapKeepsTheProvisionalPartsItDoesNotCover()
        {
            Application.DocumentManager.Add("");
            string provisional = ForestShapefile("KATHGORDX", "ΔΔ");
            var topo = new List<Obdevik> { Parcel("POLYGON ((0 0, 0 10, 10 10, 10 0, 0 0))", Obdevik.ObdevikTypeEnum.TOPO_PROP, "ΙΔ1") };
            List<Dasika.DasikoObdevik> Parts(string validatedWkt)
            {
                string validated = TempPath("kyrosh.shp");
                EsriShapefile.WriteAllFeatures(new[] { new Feature(new WKTReader().Read(validatedWkt), new AttributesTable { { "KATHGORDX", "ΔΔ" } }) },
                    validated, null, Encoding.GetEncoding("windows-1253"));
                return Dasika.DasikaList(0.001, validated, "windows-1253", provisional, "windows-1253", topo, 0.01).Cast<Dasika.DasikoObdevik>().ToList();
            }

            var parts = Parts("POLYGON ((-5 -5, -5 15, 2 15, 2 -5, -5 -5))");
            Assert.Equal(100, parts.Sum(x => x.Area), 6);
            Assert.Equal(20, parts.Where(x => x.Isxys == Dasika.IsxysEnum.Oristiki).Sum(x => x.Area), 6);
            Assert.Contains(parts, x => x.IsDasiko == true && x.Isxys == Dasika.IsxysEnum.Prosorini && Math.Abs(x.Area - 50) < 1e-6);

            // a validated map away from the parcel: the provisional parts stay whole
            parts = Parts("POLYGON ((100 100, 100 110, 110 110, 110 100, 100 100))");
            Assert.Equal(new[] { 50.0, 50 }, parts.Select(x => Math.Round(x.Area, 6)));
            Assert.All(parts, x => Assert.Equal(Dasika.IsxysEnum.Prosorini, x.Isxys));
        }
    }
}
