/*
 * Turns the layer classes of one diagram into parcel lists and checks that diagram's rules. The
 * constructor routes each KthmClass to the list that matches its joined layer names through
 * LoadGeotems. For polygon layers it forms faces from the cleaned lines, attaches the label codes
 * found inside each face, and records faults about invalid rings, unlabelled faces and duplicated
 * codes. Check runs later and reads that faults list. It adds tests for required layers, for how
 * DGM_PROP_FINAL covers PST_KAEK, and for where LINE_XM lines lie. Every problem becomes an Error
 * whose marks are built as drawing entities by KthmClass.GetEntity.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GeoAPI.Geometries;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.EditorInput;
using KtimaDGM.Classes;
using NetTopologySuite.Operation.Union;
using Sydevex.Maps.Topology;

namespace KtimaDGM
{
    /// <summary>
    /// A diagram of one type: its layer classes, the parcels (Obdevik) read from them and the check of its rules.
    /// </summary>
    public class DwgType
    {
        public TopoTypeEnum Type { get; }

        public List<KthmClass> Classes { get; }

        /// <summary>The layer class of PST_KAEK.</summary>
        public KthmClass pst;

        /// <summary>
        /// There is one list per recognised layer group, and LoadGeotems fills them. A class whose
        /// joined layer names match no case in its switch stays in no list.
        /// </summary>
        public List<Obdevik> GeotemsPst = new List<Obdevik>();
        public List<Obdevik> GeotemsFinal = new List<Obdevik>();
        public List<Obdevik> GeotemsLineXm = new List<Obdevik>();
        public List<Obdevik> GeotemsLineXmVst = new List<Obdevik>();
        public List<Obdevik> GeotemsTopoProp = new List<Obdevik>();
        public List<Obdevik> GeotemsTopoPropNew = new List<Obdevik>();
        public List<Obdevik> GeotemsBld = new List<Obdevik>();
        public List<Obdevik> GeotemsVst = new List<Obdevik>();
        public List<Obdevik> GeotemsVstFinal = new List<Obdevik>();
        public List<Obdevik> GeotemsEas = new List<Obdevik>();
        public List<Obdevik> GeotemsEasFinal = new List<Obdevik>();
        public List<Obdevik> GeotemsAreaA = new List<Obdevik>();
        public List<Obdevik> GeotemsAreaD = new List<Obdevik>();

        public DwgType(TopoTypeEnum type, List<KthmClass> classes)
        {
            Type = type;
            Classes = classes;
            // The PST_KAEK class is the one whose only layer is PST_KAEK. It stays null when no
            // class matches, and a class that has PST_KAEK together with other layers does not
            // count.
            pst = classes.FirstOrDefault(x => x.Layers.Count == 1 && x.Layers[0] == "PST_KAEK");
            foreach (var kthmClass in classes)
                LoadGeotems(kthmClass);
        }

        /// <summary>
        /// This code goes to a face with no label. The duplicate-code check skips it, and so does
        /// the PST_KAEK union in Check.
        /// </summary>
        private const string Hole = "ΤΡΥΠΑ";

        /// <summary>Faults of the layers' polygons found while loading them: message and what to mark.</summary>
        private readonly List<(string Message, List<IGeometry> Marks)> faults = new List<(string, List<IGeometry>)>();

        /// <summary>
        /// The parcels of a layer class: the faces its lines form, each with the codes of the label texts inside it;
        /// a face with no label is a hole ("ΤΡΥΠΑ"), a fault where the layer's parcels need a code.
        /// </summary>
        private void LoadGeotems(KthmClass kthmClass)
        {
            // The switch compares the full comma-joined list, so order matters. AREA_A is
            // recognised only when the layers are exactly AREA_A followed by AREA_A-labels.
            string layers = string.Join(",", kthmClass.Layers);
            Obdevik.ObdevikTypeEnum type;
            List<Obdevik> geotems;
            switch (layers)
            {
                case "PST_KAEK": type = Obdevik.ObdevikTypeEnum.PST_KAEK; geotems = GeotemsPst; break;
                case "DGM_PROP_FINAL": type = Obdevik.ObdevikTypeEnum.DGM_PROP_FINAL; geotems = GeotemsFinal; break;
                case "TOPO_PROP": type = Obdevik.ObdevikTypeEnum.TOPO_PROP; geotems = GeotemsTopoProp; break;
                case "TOPO_PROP_NEW": type = Obdevik.ObdevikTypeEnum.TOPO_PROP_NEW; geotems = GeotemsTopoPropNew; break;
                case "BLD": type = Obdevik.ObdevikTypeEnum.BLD; geotems = GeotemsBld; break;
                case "VST": type = Obdevik.ObdevikTypeEnum.VST; geotems = GeotemsVst; break;
                case "VST_FINAL": type = Obdevik.ObdevikTypeEnum.VST_FINAL; geotems = GeotemsVstFinal; break;
                case "EAS": type = Obdevik.ObdevikTypeEnum.EAS; geotems = GeotemsEas; break;
                case "EAS_FINAL": type = Obdevik.ObdevikTypeEnum.EAS_FINAL; geotems = GeotemsEasFinal; break;
                case "AREA_A,AREA_A-labels": type = Obdevik.ObdevikTypeEnum.AREA_A; geotems = GeotemsAreaA; break;
                case "AREA_D,AREA_D-labels": type = Obdevik.ObdevikTypeEnum.AREA_D; geotems = GeotemsAreaD; break;
                case "LINE_XM": type = Obdevik.ObdevikTypeEnum.LINE_XM; geotems = GeotemsLineXm; break;
                case "LINE_XM_VST": type = Obdevik.ObdevikTypeEnum.LINE_XM_VST; geotems = GeotemsLineXmVst; break;
                default: return;
            }
            // Line layers keep their geometries as they are, with no faces, codes or fault checks.
            // NotUnder later compares them against polygon boundaries.
            if (type == Obdevik.ObdevikTypeEnum.LINE_XM || type == Obdevik.ObdevikTypeEnum.LINE_XM_VST)
            {
                geotems.AddRange(kthmClass.Geometries.Select(x => new Obdevik { ObdevikType = type, Poly = x }));
                return;
            }

            // Messages name only the first layer, so faults of the AREA_A class report "AREA_A".
            string layer = kthmClass.Layers[0];
            double toler = Properties.Settings.Default.ToleranceValueLib;
            // The same library tolerance serves both cleanup tolerances. The faces come only from
            // the class's shape geometries, while the text points are handed over as points.
            var topology = new PolygonTopology(CleanupOperations.CleanUp(kthmClass.Geometries, toler, toler),
                kthmClass.TxtGeometries.Cast<IPoint>().ToList());
            // the property's polygons may carry no code (Obdevik.GetTableTitle)
            bool needsCode = type != Obdevik.ObdevikTypeEnum.TOPO_PROP && type != Obdevik.ObdevikTypeEnum.TOPO_PROP_NEW;
            var missing = new List<IGeometry>();
            foreach (var face in topology.ValidPolygons)
            {
                var codes = kthmClass.TxtGeometries.Where(x => face.Contains(x)).Select(ReadText).ToList();
                if (codes.Count == 0 && needsCode)
                {
                    codes.Add(Hole);
                    // The hole marker is added so the face still enters the list. The face itself
                    // is kept separately, to be marked.
                    missing.Add(face);
                }
                geotems.Add(new Obdevik { ObdevikType = type, Poly = face, Codes = codes });
            }

            // Invalid rings and invalid polygons share one fault. Either kind makes it appear.
            var invalid = topology.InvalidRings.Concat(topology.InvalidPolygons).ToList();
            if (invalid.Any())
                faults.Add(($"\n{layer}: Υπάρχουν μη έγκυροι δακτύλιοι", invalid));
            if (missing.Any())
                faults.Add(($"\n{layer}: Υπάρχει πολύγωνο χωρίς κωδικό", missing));
            // This also catches TOPO_PROP faces, since their codes are collected the same way even
            // though a missing code is allowed there.
            var several = geotems.Where(x => x.Codes.Count > 1).Select(x => x.Poly).ToList();
            if (several.Any())
                faults.Add(($"\n{layer}: Υπάρχει πολύγωνο με περισσότερους από έναν κωδικούς", several));
            // Distinct keeps a face that repeats one label from counting against itself. For
            // example, code "12" inside faces A and B forms a group of two, and both faces are
            // marked.
            foreach (var same in geotems.SelectMany(x => x.Codes.Distinct().Select(c => (Code: c, x.Poly)))
                .Where(x => x.Code != Hole).GroupBy(x => x.Code).Where(x => x.Count() > 1))
                faults.Add(($"\n{layer}: Ο κωδικός {same.Key} υπάρχει σε περισσότερα από ένα πολύγωνα", same.Select(x => x.Poly).ToList()));
        }

        /// <summary>
        /// Checks the diagram's rules for its type at a tolerance; returns the errors found.
        /// </summary>
        public List<Error> Check(bool isAtKtima, double toler)
        {
            var errors = new List<Error>();
            // corrections and forest diagrams lie inside the cadastre; a topographic diagram or one for a deed may not
            bool atKtima = isAtKtima || Type == TopoTypeEnum.dgmDiorthosi || Type == TopoTypeEnum.dgmDASika;
            // These are the required layers by type. A Topo diagram needs TOPO_PROP and never
            // DGM_PROP_FINAL. Every other type needs DGM_PROP_FINAL, and a correction also needs
            // both AREA_A and AREA_D.
            var required = new List<string>();
            if (Type == TopoTypeEnum.Topo) required.Add("TOPO_PROP");
            if (atKtima) required.Add("PST_KAEK");
            if (Type != TopoTypeEnum.Topo) required.Add("DGM_PROP_FINAL");
            if (Type == TopoTypeEnum.dgmDiorthosi) required.AddRange(new[] { "AREA_A", "AREA_D" });
            if (Type == TopoTypeEnum.dgmDASika) required.Add("KORYFES");
            // This checks the live drawing rather than the loaded lists, so an empty class counts
            // as missing while a layer that holds only entities of other kinds counts as present.
            foreach (var layer in required.Where(x => !OnDrawing(x)))
                errors.Add(new Error($"\n{layer} : Δεν υπάρχει στο διάγραμμα"));
            // A forest diagram may have either AREA layer alone, but not neither.
            if (Type == TopoTypeEnum.dgmDASika && !OnDrawing("AREA_A") && !OnDrawing("AREA_D"))
                errors.Add(new Error("\nΤο διάγραμμα θα πρέπει να περιέχει τουλάχιστον ένα εκ των AREA_A και AREA_D"));

            // Faults found while loading are reported only here, so a DwgType shows nothing about
            // them until Check is called.
            errors.AddRange(faults.Select(x => new Error(x.Message, Marks(x.Marks))));

            if (atKtima && GeotemsPst.Any() && GeotemsFinal.Any())
            {
                // This takes the union of the PST_KAEK faces whose Code is not the hole marker.
                // Unlabelled faces therefore never count as area that DGM_PROP_FINAL must cover.
                var parcels = UnaryUnionOp.Union(GeotemsPst.Where(x => x.Code != Hole).Select(x => x.Poly).ToList());
                // When the union yields null, an empty polygon takes its place, so the difference
                // below keeps all of PST_KAEK.
                var final = UnaryUnionOp.Union(GeotemsFinal.Select(x => x.Poly).ToList()) ?? Active.LowGeometryFactory.CreatePolygon();
                // DGM_PROP_FINAL is widened by the tolerance before it is subtracted, and slivers
                // are dropped by an area threshold. For example, with toler 0.01 only leftover
                // parts larger than 0.0001 are reported.
                var uncovered = Parts(parcels?.Difference(final.Buffer(toler))).Where(x => x.Area > toler * toler).ToList();
                if (uncovered.Any())
                    errors.Add(new Error("\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής " +
                        toler.ToString("0.##########", CultureInfo.InvariantCulture) + ")", Marks(uncovered)));
            }
            // LINE_XM must lie on the DGM_PROP_FINAL boundaries, and LINE_XM_VST on the VST_FINAL
            // boundaries.
            errors.AddRange(NotUnder(GeotemsLineXm, GeotemsFinal, "LINE_XM", "DGM_PROP_FINAL", toler));
            errors.AddRange(NotUnder(GeotemsLineXmVst, GeotemsVstFinal, "LINE_XM_VST", "VST_FINAL", toler));
            return errors;
        }

        /// <summary>The parts of the lines that no boundary of the polygons lies under, within the tolerance.</summary>
        private static IEnumerable<Error> NotUnder(List<Obdevik> lines, List<Obdevik> polygons, string linesLayer, string layer, double toler)
        {
            if (!lines.Any()) yield break;
            // The polygon boundaries are merged and widened by the tolerance. With no polygons the
            // union can be null, and then each line counts as bare along its whole length.
            var boundaries = UnaryUnionOp.Union(polygons.Select(x => x.Poly.Boundary).ToList())?.Buffer(toler);
            // Whatever part of a line falls outside the widened boundaries is bare. Pieces no
            // longer than the tolerance are ignored, and a single Error marks all the rest.
            var bare = lines.SelectMany(x => Parts(boundaries == null ? x.Poly : x.Poly.Difference(boundaries)))
                .Where(x => x.Length > toler).ToList();
            if (bare.Any())
                yield return new Error($"\nΥπάρχει οντότητα στο Layer {linesLayer}, αλλά δεν υπάρχει στο Layer {layer}", Marks(bare));
        }

        /// <summary>
        /// A null geometry gives no parts. Otherwise each component is returned, and a single
        /// geometry is its own only part.
        /// </summary>
        private static IEnumerable<IGeometry> Parts(IGeometry geometry) =>
            geometry == null ? Enumerable.Empty<IGeometry>() : Enumerable.Range(0, geometry.NumGeometries).Select(geometry.GetGeometryN);

        /// <summary>
        /// Each geometry becomes drawing entities through KthmClass.GetEntity, which uses a
        /// polygon's exterior ring and skips kinds it does not handle.
        /// </summary>
        private static List<Entity> Marks(IEnumerable<IGeometry> geometries) => geometries.SelectMany(KthmClass.GetEntity).ToList();

        /// <summary>
        /// The comparison is true when at least one entity of any kind lies on the layer.
        /// </summary>
        private static bool OnDrawing(string layer) => Active.Editor.SelectAll(new SelectionFilter(
            new[] { new TypedValue((int)DxfCode.LayerName, layer) })).Status == PromptStatus.OK;

        /// <summary>
        /// The text behind a text geometry (its UserData is the text's ObjectId).
        /// </summary>
        public static string ReadText(IGeometry text)
        {
            // This expects UserData to hold the ObjectId that KthmClass.CheckTopo stores on each
            // text geometry. The transaction only reads, and is committed before the text is
            // returned.
            var objectId = (ObjectId)text.UserData;
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                string result = null;
                var dbObject = tr.GetObject(objectId, OpenMode.ForRead);
                // A DBText gives its TextString and an MText its Contents, which can include
                // formatting codes. Any other object gives null.
                if (dbObject is DBText dbText)
                    result = dbText.TextString;
                else if (dbObject is MText mText)
                    result = mText.Contents;
                tr.Commit();
                return result;
            }
        }
    }
}
