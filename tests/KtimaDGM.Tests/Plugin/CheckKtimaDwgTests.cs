/*
 * Builds small drawings entity by entity in a new document and runs the checks behind
 * KTM_CheckKtimaDwg on them. GetKthmClasses and CheckErrorPhase1 cover per-layer rules, and
 * DwgType.Check covers the relations between layers at a given tolerance. CheckErrors covers the
 * Manual and Automatic tolerance modes, and frmMessages covers marking and checking again.
 * CleanDiagram gives a drawing with no errors; each test adds one flaw and asserts the Greek
 * messages and the marked entities. The entity helpers append through Active, so they are called
 * only after CleanDiagram has added a document.
 */
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using ListBox = System.Windows.Forms.ListBox;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Geometry;
using KtimaDGM.Classes;
using KtimaDGM.UI;
using Xunit;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>KTM_CheckKtimaDwg behind the licence check: the layer classes, DwgType.Check and the list of errors.</summary>
    public class CheckKtimaDwgTests
    {
        /// <summary>
        /// Two twelve-digit codes that differ only in their last digit. Kaek1 is also the final
        /// parcel's code.
        /// </summary>
        const string Kaek1 = "050681203001", Kaek2 = "050681203002";

        static ObjectId Square(string layer, double x, double y, double size, bool closed = true)
        {
            var pl = new Polyline { Layer = layer, Closed = closed };
            // Corners run counter-clockwise from (x,y). With closed false, the result is an open
            // four-vertex polyline.
            var corners = new[] { (x, y), (x + size, y), (x + size, y + size), (x, y + size) };
            for (int i = 0; i < corners.Length; i++)
                pl.AddVertexAt(i, new Point2d(corners[i].Item1, corners[i].Item2), 0, 0, 0);
            return Active.AppendEntity(pl);
        }

        static ObjectId Text(string layer, double x, double y, string text) =>
            Active.AppendEntity(new DBText { Layer = layer, Position = new Point3d(x, y, 0), TextString = text, Height = 1 });

        static void Line(string layer, double x1, double y1, double x2, double y2)
        {
            // An open two-vertex polyline, used for the LINE_XM segments.
            var pl = new Polyline { Layer = layer };
            pl.AddVertexAt(0, new Point2d(x1, y1), 0, 0, 0);
            pl.AddVertexAt(1, new Point2d(x2, y2), 0, 0, 0);
            Active.AppendEntity(pl);
        }

        // The property, two cadastre parcels with their KAEK and the final parcel over the first one.
        static void CleanDiagram(double finalInset = 0)
        {
            Application.DocumentManager.Add("");
            Square("TOPO_PROP", 0, 0, 10);
            Square("PST_KAEK", 0, 0, 10);
            Square("PST_KAEK", 10, 0, 10);
            Text("PST_KAEK", 5, 5, Kaek1);
            Text("PST_KAEK", 15, 5, Kaek2);
            // The final square spans both 10x10 parcels, shrunk by finalInset on every side. An
            // inset of 0.0005 gives a 19.999 square at (0.0005,0.0005): the gap is smaller than
            // 0.001 but larger than 0.0001.
            Square("DGM_PROP_FINAL", finalInset, finalInset, 20 - 2 * finalInset);
            Text("DGM_PROP_FINAL", 6, 6, Kaek1);
        }

        static List<string> Messages(TopoTypeEnum type, bool isAtKtima, double toler) =>
            new DwgType(type, Commands.GetKthmClasses()).Check(isAtKtima, toler).Select(x => x.Message).ToList();

        [Fact]
        public void ACleanTopographicDiagramGivesNoErrorAndItsParcelsCarryTheirKaek()
        {
            CleanDiagram();
            var dwg = new DwgType(TopoTypeEnum.Topo, Commands.GetKthmClasses());

            Assert.Empty(dwg.Check(false, 0.001));
            Assert.Equal(new[] { Kaek1, Kaek2 }, dwg.GeotemsPst.Select(x => x.Code).OrderBy(x => x));
            Assert.Equal(new[] { Kaek1 }, dwg.GeotemsFinal.Select(x => x.Code));
        }

        [Fact]
        public void AParcelWithoutLabelIsAHoleAndADuplicateKaekIsReportedWithTheParcelsToMark()
        {
            CleanDiagram();
            // Two parcels are added above the clean ones. The first gets no text and becomes a
            // hole; the second gets Kaek1 again and makes a duplicate.
            Square("PST_KAEK", 0, 10, 10);
            Square("PST_KAEK", 10, 10, 10);
            Text("PST_KAEK", 15, 15, Kaek1);
            var dwg = new DwgType(TopoTypeEnum.Topo, Commands.GetKthmClasses());

            var errors = dwg.Check(false, 0.001);

            Assert.Equal(new[] { "\nPST_KAEK: Υπάρχει πολύγωνο χωρίς κωδικό",
                "\nPST_KAEK: Ο κωδικός " + Kaek1 + " υπάρχει σε περισσότερα από ένα πολύγωνα" }, errors.Select(x => x.Message));
            Assert.Single(errors[0].MarkEntities);
            // The hole marks its one polygon. The duplicate marks both polygons that carry Kaek1.
            Assert.Equal(2, errors[1].MarkEntities.Count);
            // The unlabelled parcel, which contains (5,15), is given the code ΤΡΥΠΑ.
            Assert.Equal("ΤΡΥΠΑ", dwg.GeotemsPst.Single(x => x.Poly.Contains(x.Poly.Factory.CreatePoint(new NetTopologySuite.Geometries.Coordinate(5, 15)))).Code);
        }

        [Fact]
        public void AnOpenPolylineOnAClosedOnlyLayerFailsTheFirstPhaseAndIsMarked()
        {
            CleanDiagram();
            Square("TOPO_PROP", 30, 0, 10, closed: false);

            var classes = Commands.GetKthmClasses();

            // Phase 1 returns the number of failing classes. Only TOPO_PROP fails, and its open
            // square is copied to MarksforTOPO_PROP.
            Assert.Equal(1, Commands.CheckErrorPhase1(classes));
            Assert.False(classes.Single(x => string.Join(",", x.Layers) == "TOPO_PROP").IsOk);
            Assert.Single(HelpingTools.GetEntities("MarksforTOPO_PROP"));
        }

        // The layer classes' own checks: on DASIKA (other entities allowed) the part of a line inside a polygon is
        // marked and an old-style 2D polyline is taken; a KAEK text repeated at its place fails PST_KAEK.
        [Fact]
        public void ALineCrossingAPolygonIsMarkedAnOldPolylineTakenAndATextRepeatedInPlaceFailsItsClass()
        {
            CleanDiagram();
            // A second Kaek1 text sits at exactly the same place as the first one.
            Text("PST_KAEK", 5, 5, Kaek1);
            Square("DASIKA", 30, 0, 10);
            // The line runs from x=25 to x=45 and crosses the square from x=30 to x=40, so the
            // marked part is 10 long.
            Active.AppendEntity(new Line(new Point3d(25, 5, 0), new Point3d(45, 5, 0)) { Layer = "DASIKA" });
            var corners = new Point3dCollection { new Point3d(50, 0, 0), new Point3d(60, 0, 0), new Point3d(60, 10, 0) };
            // A closed three-point Polyline2d must be read like a Polyline, not counted as a
            // failure.
            Active.AppendEntity(new Polyline2d(Poly2dType.SimplePoly, corners, 0, true, 0, 0, null) { Layer = "DASIKA" });

            var classes = Commands.GetKthmClasses();

            Assert.Equal(2, Commands.CheckErrorPhase1(classes));
            Assert.Equal(new[] { "DASIKA", "PST_KAEK" }, classes.Where(x => !x.IsOk).Select(x => string.Join(",", x.Layers)).OrderBy(x => x));
            Assert.Equal(10, HelpingTools.ReadLineGeometry("MarksforDASIKA").Single().Length, 6);
        }

        [Fact]
        public void DgmPropFinalMustCoverPstKaekWithinTheToleranceWhereTheDiagramIsInsideTheCadastre()
        {
            CleanDiagram(finalInset: 0.0005);
            const string uncovered = "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.0001)";

            // With a gap of 0.0005, coverage passes at 0.001 and fails at 0.0001 when isAtKtima is
            // true. With isAtKtima false, no coverage message appears.
            Assert.Empty(Messages(TopoTypeEnum.dgmPraksi, true, 0.001));
            Assert.Equal(new[] { uncovered }, Messages(TopoTypeEnum.dgmPraksi, true, 0.0001));
            Assert.Empty(Messages(TopoTypeEnum.dgmPraksi, false, 0.0001));
        }

        [Fact]
        public void EachTypeNeedsItsLayersAndLineXmMustLieOnDgmPropFinal()
        {
            CleanDiagram();
            // The LINE_XM segment at x=20 lies on the final polygon's right edge. The one at x=5
            // crosses its inside, and it is the 10-long polyline that gets marked.
            Line("LINE_XM", 20, 0, 20, 20);
            Line("LINE_XM", 5, 0, 5, 10);

            var diorthosi = new DwgType(TopoTypeEnum.dgmDiorthosi, Commands.GetKthmClasses()).Check(false, 0.001);

            // dgmDiorthosi requires both AREA_A and AREA_D. dgmDASika requires KORYFES and at
            // least one of AREA_A or AREA_D.
            Assert.Equal(new[] { "\nAREA_A : Δεν υπάρχει στο διάγραμμα", "\nAREA_D : Δεν υπάρχει στο διάγραμμα",
                "\nΥπάρχει οντότητα στο Layer LINE_XM, αλλά δεν υπάρχει στο Layer DGM_PROP_FINAL" }, diorthosi.Select(x => x.Message));
            Assert.Equal(10, ((Polyline)diorthosi[2].MarkEntities.Single()).Length, 2);
            Assert.Equal(new[] { "\nKORYFES : Δεν υπάρχει στο διάγραμμα",
                "\nΤο διάγραμμα θα πρέπει να περιέχει τουλάχιστον ένα εκ των AREA_A και AREA_D" },
                Messages(TopoTypeEnum.dgmDASika, false, 0.001).Take(2));
        }

        // Commands.CheckErrorPhase2's merging: Automatic checks at 0.001, 0.0001 and 0.00001 and keeps each message once;
        // KTM_CreateDgmPropFinalFromLineXm's exclusions drop the three tolerances' coverage messages.
        [Fact]
        public void AutomaticToleranceMergesTheThreeChecksWithoutRepeatsAndExcludedMessagesAreDropped()
        {
            // With the 0.0005 gap, coverage fails at 0.0001 and 0.00001 but not at 0.001. The
            // unlabelled parcel's hole message comes from all three checks yet is expected only
            // once.
            CleanDiagram(finalInset: 0.0005);
            Square("PST_KAEK", 0, 10, 10);
            var dwg = new DwgType(TopoTypeEnum.dgmPraksi, Commands.GetKthmClasses());
            var excluded = new List<string> {
                "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.001)",
                "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.0001)",
                "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.00001)" };

            Assert.Equal(new[] { "\nPST_KAEK: Υπάρχει πολύγωνο χωρίς κωδικό", excluded[1], excluded[2] },
                Commands.CheckErrors(dwg, true, "Automatic", 0.001, null).Select(x => x.Message));
            // Passing the three coverage messages as exclusions leaves only the hole.
            Assert.Equal(new[] { "\nPST_KAEK: Υπάρχει πολύγωνο χωρίς κωδικό" },
                Commands.CheckErrors(dwg, true, "Automatic", 0.001, excluded).Select(x => x.Message));
        }

        [Fact]
        public void TheListMarksASelectedErrorOnceAndChecksTheMendedDrawingAgain()
        {
            CleanDiagram();
            Square("PST_KAEK", 0, 10, 10);
            var classes = Commands.GetKthmClasses();
            var errors = Commands.CheckErrors(new DwgType(TopoTypeEnum.Topo, classes), false, "Manual", 0.001, null);
            using (var form = new frmMessages(errors, classes, TopoTypeEnum.Topo, false, "Manual", null))
            {
                // The private list is read by reflection. Its items are the messages without their
                // leading newline.
                var list = (ListBox)typeof(frmMessages).GetField("lstMessages", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                Assert.Equal(new object[] { "PST_KAEK: Υπάρχει πολύγωνο χωρίς κωδικό" }, list.Items.Cast<object>());

                // Selecting, clearing and selecting again must mark the error only once, so the
                // Marks layer holds a single entity.
                list.SelectedIndex = 0;
                list.SelectedIndex = -1;
                list.SelectedIndex = 0;
                Assert.True(errors[0].IsMarked);
                Assert.Single(HelpingTools.GetEntities("Marks"));

                // Labelling the hole mends the drawing, so CheckAgain finds no errors and empties
                // the list.
                Text("PST_KAEK", 5, 15, "050681203003");
                form.CheckAgain();
                Assert.Empty(list.Items);
            }
        }
    }
}
