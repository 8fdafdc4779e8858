// Stands in for GstarCAD's .NET API (Database.DxfOut / DxfIn): writes and reads plain ASCII DXF of the
// entity kinds the drawings hold. The output is deterministic (same drawing, same bytes): invariant
// culture, handles in creation order, code page 1253 (Greek) with \U+XXXX for other characters.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Gssoft.Gscad.Colors;
using Gssoft.Gscad.Geometry;

namespace Gssoft.Gscad.DatabaseServices
{
    internal static class Dxf
    {
        public static double D(string s) => double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out var v) ? v : 0;
        public static int I(string s) => (int)Math.Round(D(s));
        public static double Deg(double rad) => rad * 180 / Math.PI;
        public static double Rad(double deg) => Geo.Norm(deg * Math.PI / 180);
    }

    internal sealed class DxfWriter
    {
        private readonly StringBuilder sb = new StringBuilder();
        private readonly int precision;
        private long next;
        /// <summary>The file's code page ($DWGCODEPAGE ANSI_1253); characters outside it are written as \U+XXXX.</summary>
        public static readonly Encoding CodePage = GetCodePage();
        private static readonly HashSet<char> Greek = new HashSet<char>(CodePage.GetString(Enumerable.Range(128, 128).Select(b => (byte)b).ToArray()).Where(c => c != '\uFFFD' && c != '?'));
        private static Encoding GetCodePage()
        {
            try { return Encoding.GetEncoding(1253, EncoderFallback.ReplacementFallback, DecoderFallback.ReplacementFallback); }
            catch (Exception) { return Encoding.ASCII; }
        }
        public DxfWriter(int precision, long firstFreeHandle) { this.precision = precision; next = firstFreeHandle; }
        public long Handles => next;
        public string NewHandle() => (next++).ToString("X");
        public void S(int code, string v)
        {
            sb.Append(code.ToString(CultureInfo.InvariantCulture).PadLeft(3)).Append("\r\n");
            foreach (var ch in (v ?? "").Replace("\r\n", " ").Replace('\n', ' ').Replace('\r', ' '))
                if (ch < 128 || Greek.Contains(ch)) sb.Append(ch); else sb.Append("\\U+").Append(((int)ch).ToString("X4"));
            sb.Append("\r\n");
        }
        public void I(int code, long v) => S(code, v.ToString(CultureInfo.InvariantCulture));
        public void D(int code, double v)
        {
            if (precision < 16) v = Math.Round(v, Math.Max(0, precision));
            if (v == 0) v = 0;
            S(code, v.ToString("R", CultureInfo.InvariantCulture));
        }
        public void P(int code, Point3d p) { D(code, p.X); D(code + 10, p.Y); D(code + 20, p.Z); }
        public void P(int code, Vector3d v) { D(code, v.X); D(code + 10, v.Y); D(code + 20, v.Z); }
        public void P2(int code, Point2d p) { D(code, p.X); D(code + 10, p.Y); }
        public void H(int code, ObjectId id) => S(code, id.IsNull ? "0" : id.Handle.ToString());
        public override string ToString() => sb.ToString();
    }

    public sealed partial class Database
    {
        public void DxfOut(string fileName, int precision, DwgVersion dwgVersion) => DxfOut(fileName, precision, dwgVersion, false);

        /// <summary>
        /// The saveThumbnailImage argument is ignored in this stub, which never writes a preview
        /// image, unlike the library, which adds a THUMBNAILIMAGE section when it is true.
        /// </summary>
        public void DxfOut(string fileName, int precision, DwgVersion dwgVersion, bool saveThumbnailImage)
        {
            var w = new DxfWriter(precision, nextHandle);
            var tables = new DxfWriter(precision, 0); var blocks = new DxfWriter(precision, 0); var ents = new DxfWriter(precision, 0); var objs = new DxfWriter(precision, 0);
            var bt = Get<BlockTable>(BlockTableId);
            var lt = Get<LayerTable>(LayerTableId);
            // tables
            void Table(string name, string handle, int count) { tables.S(0, "TABLE"); tables.S(2, name); tables.S(5, handle); tables.S(330, "0"); tables.S(100, "AcDbSymbolTable"); tables.I(70, count); }
            void Rec(string type, string handle, string owner, string sub, string name, int flags) { tables.S(0, type); tables.S(5, handle); tables.S(330, owner); tables.S(100, "AcDbSymbolTableRecord"); tables.S(100, sub); tables.S(2, name); tables.I(70, flags); }
            string ltH = w.NewHandle(); Table("LTYPE", ltH, 3);
            foreach (var n in new[] { "ByBlock", "ByLayer", "Continuous" })
            {
                Rec("LTYPE", w.NewHandle(), ltH, "AcDbLinetypeTableRecord", n, 0);
                tables.S(3, n == "Continuous" ? "Solid line" : ""); tables.I(72, 65); tables.I(73, 0); tables.D(40, 0);
            }
            tables.S(0, "ENDTAB");
            var layers = lt.Select(id => Get<LayerTableRecord>(id)).ToList();
            Table("LAYER", lt.Handle.ToString(), layers.Count);
            foreach (var l in layers)
            {
                Rec("LAYER", l.Handle.ToString(), lt.Handle.ToString(), "AcDbLayerTableRecord", l.Name, (l.IsFrozen ? 1 : 0) | (l.IsLocked ? 4 : 0));
                int aci = l.Color.ColorMethod == ColorMethod.ByAci ? l.Color.ColorIndex : 7;
                tables.I(62, l.IsOff ? -aci : aci); tables.S(6, l.Linetype); if (!l.IsPlottable) tables.I(290, 0); tables.I(370, (int)l.LineWeight);
            }
            tables.S(0, "ENDTAB");
            string stH = w.NewHandle(); Table("STYLE", stH, 1);
            Rec("STYLE", w.NewHandle(), stH, "AcDbTextStyleTableRecord", "Standard", 0);
            tables.D(40, 0); tables.D(41, 1); tables.D(50, 0); tables.I(71, 0); tables.D(42, 2.5); tables.S(3, "txt"); tables.S(4, "");
            tables.S(0, "ENDTAB");
            var btrs = bt.Select(id => Get<BlockTableRecord>(id)).ToList();
            Table("BLOCK_RECORD", bt.Handle.ToString(), btrs.Count);
            foreach (var b in btrs) Rec("BLOCK_RECORD", b.Handle.ToString(), bt.Handle.ToString(), "AcDbBlockTableRecord", b.Name, 0);
            tables.S(0, "ENDTAB");
            // blocks and entities
            foreach (var b in btrs)
            {
                blocks.S(0, "BLOCK"); blocks.S(5, w.NewHandle()); blocks.H(330, b.ObjectId); blocks.S(100, "AcDbEntity");
                if (b.ObjectId == PaperSpaceId) blocks.I(67, 1);
                blocks.S(8, "0"); blocks.S(100, "AcDbBlockBegin"); blocks.S(2, b.Name);
                blocks.I(70, (b.IsAnonymous && !b.IsLayout ? 1 : 0) | (b.HasAttributeDefinitions ? 2 : 0) | (b.IsFromExternalReference ? 4 : 0));
                blocks.P(10, b.Origin); blocks.S(3, b.Name); blocks.S(1, b.PathName);
                if (!string.IsNullOrEmpty(b.Comments)) blocks.S(4, b.Comments);
                if (!b.IsLayout) foreach (var e in b.Entities) WriteEntity(blocks, w, e, false);
                blocks.S(0, "ENDBLK"); blocks.S(5, w.NewHandle()); blocks.H(330, b.ObjectId); blocks.S(100, "AcDbEntity");
                if (b.ObjectId == PaperSpaceId) blocks.I(67, 1);
                blocks.S(8, "0"); blocks.S(100, "AcDbBlockEnd");
            }
            foreach (var e in ModelSpace.Entities) WriteEntity(ents, w, e, false);
            foreach (var e in Get<BlockTableRecord>(PaperSpaceId).Entities) WriteEntity(ents, w, e, true);
            // objects
            void Dict(DBDictionary d)
            {
                objs.S(0, "DICTIONARY"); objs.H(5, d.ObjectId); objs.H(330, d.OwnerId); objs.S(100, "AcDbDictionary"); objs.I(281, 1);
                foreach (var en in d) { objs.S(3, en.Key); objs.H(350, en.Value); }
                foreach (var en in d)
                {
                    var o = en.Value.slot.Obj;
                    if (o is DBDictionary sub) Dict(sub);
                    else if (o is Layout lo)
                    {
                        objs.S(0, "LAYOUT"); objs.H(5, lo.ObjectId); objs.H(330, d.ObjectId); objs.S(100, "AcDbPlotSettings"); objs.S(1, ""); objs.I(70, 688);
                        objs.S(100, "AcDbLayout"); objs.S(1, lo.LayoutName); objs.I(70, 1); objs.I(71, lo.TabOrder); objs.H(330, lo.BlockTableRecordId);
                    }
                    else if (o is RasterImageDef def)
                    {
                        objs.S(0, "IMAGEDEF"); objs.H(5, def.ObjectId); objs.H(330, d.ObjectId); objs.S(100, "AcDbRasterImageDef"); objs.I(90, 0);
                        // The image size in pixels (codes 10, 20) and the pixel size (11, 21) are
                        // fixed at 1 in this stub, whereas the library writes the definition's
                        // real values.
                        objs.S(1, def.SourceFileName); objs.D(10, 1); objs.D(20, 1); objs.D(11, 1); objs.D(21, 1); objs.I(280, 1); objs.I(281, 0);
                    }
                }
            }
            Dict(Get<DBDictionary>(NamedObjectsDictionaryId));
            // header last: it names the next free handle
            var head = new DxfWriter(precision, 0);
            head.S(0, "SECTION"); head.S(2, "HEADER");
            head.S(9, "$ACADVER"); head.S(1, dwgVersion == DwgVersion.AC1015 ? "AC1015" : dwgVersion == DwgVersion.AC1800 ? "AC1018" : dwgVersion == DwgVersion.AC1021 ? "AC1021" : dwgVersion == DwgVersion.AC1024 ? "AC1024" : dwgVersion == DwgVersion.AC1027 ? "AC1027" : "AC1032");
            // The header in this stub holds only these few variables and always names code page
            // ANSI_1253, whatever the drawing uses, while the library writes the drawing's full
            // header and its own code page.
            head.S(9, "$DWGCODEPAGE"); head.S(3, "ANSI_1253");
            head.S(9, "$INSBASE"); head.P(10, Point3d.Origin);
            head.S(9, "$EXTMIN"); head.P(10, Extmin);
            head.S(9, "$EXTMAX"); head.P(10, Extmax);
            head.S(9, "$CLAYER"); head.S(8, Clayer);
            head.S(9, "$HANDSEED"); head.S(5, w.Handles.ToString("X"));
            head.S(0, "ENDSEC");
            var all = new StringBuilder(head.ToString());
            void Section(string name, DxfWriter body) { var s = new DxfWriter(precision, 0); s.S(0, "SECTION"); s.S(2, name); all.Append(s).Append(body); var e = new DxfWriter(precision, 0); e.S(0, "ENDSEC"); all.Append(e); }
            Section("TABLES", tables); Section("BLOCKS", blocks); Section("ENTITIES", ents); Section("OBJECTS", objs);
            var eof = new DxfWriter(precision, 0); eof.S(0, "EOF"); all.Append(eof);
            // In this stub the whole file is encoded in code page 1253 for every DXF version
            // chosen, whereas the library writes UTF-8 files for AC1021 and later.
            File.WriteAllBytes(fileName, DxfWriter.CodePage.GetBytes(all.ToString()));
        }

        private void Common(DxfWriter o, Entity e, string type, bool paper)
        {
            o.S(0, type); o.H(5, e.ObjectId); o.H(330, e.OwnerId); o.S(100, "AcDbEntity");
            if (paper) o.I(67, 1);
            o.S(8, e.Layer);
            if (!string.Equals(e.Linetype, "ByLayer", StringComparison.OrdinalIgnoreCase)) o.S(6, e.Linetype);
            if (e.Color.Aci != 256) o.I(62, e.Color.Aci);
            if (e.LineWeight != LineWeight.ByLayer) o.I(370, (int)e.LineWeight);
            if (e.LinetypeScale != 1) o.D(48, e.LinetypeScale);
        }

        private void Text(DxfWriter o, DBText t)
        {
            o.S(100, "AcDbText"); o.P(10, t.Position); o.D(40, t.Height); o.S(1, t.TextString);
            if (t.Rotation != 0) o.D(50, Dxf.Deg(t.Rotation));
            if (t.WidthFactor != 1) o.D(41, t.WidthFactor);
            if (t.Oblique != 0) o.D(51, Dxf.Deg(t.Oblique));
            o.S(7, t.TextStyleName);
            if (t.HorizontalMode != 0) o.I(72, (int)t.HorizontalMode);
            if (!t.IsDefaultAlignment) o.P(11, t.AlignmentPoint);
        }

        private void WriteEntity(DxfWriter o, DxfWriter w, Entity e, bool paper)
        {
            string name = e.GetRXClass().DxfName;
            // This stub leaves out Table entities and any entity whose class has no DXF name,
            // while the library writes tables as ACAD_TABLE and exports the other entity kinds
            // too.
            if (name == "" || e is Table) return;
            Common(o, e, name, paper);
            switch (e)
            {
                case Line l: o.S(100, "AcDbLine"); o.P(10, l.StartPoint); o.P(11, l.EndPoint); break;
                case Arc a: o.S(100, "AcDbCircle"); o.P(10, a.Center); o.D(40, a.Radius); o.S(100, "AcDbArc"); o.D(50, Dxf.Deg(a.StartAngle)); o.D(51, Dxf.Deg(a.EndAngle)); break;
                case Circle c: o.S(100, "AcDbCircle"); o.P(10, c.Center); o.D(40, c.Radius); break;
                case DBPoint p: o.S(100, "AcDbPoint"); o.P(10, p.Position); break;
                case Polyline pl:
                    o.S(100, "AcDbPolyline"); o.I(90, pl.NumberOfVertices); o.I(70, pl.Closed ? 1 : 0);
                    double cw = pl.ConstantWidth; o.D(43, cw);
                    if (pl.Elevation != 0) o.D(38, pl.Elevation);
                    foreach (var v in pl.Vs)
                    {
                        o.P2(10, v.P);
                        if (cw == 0 && (v.W0 != 0 || v.W1 != 0)) { o.D(40, v.W0); o.D(41, v.W1); }
                        if (v.B != 0) o.D(42, v.B);
                    }
                    break;
                case Polyline2d p2:
                    o.S(100, "AcDb2dPolyline"); o.I(66, 1); o.P(10, new Point3d(0, 0, p2.Elevation));
                    o.I(70, (p2.Closed ? 1 : 0) | (p2.PolyType == Poly2dType.FitCurvePoly ? 2 : p2.PolyType != Poly2dType.SimplePoly ? 4 : 0));
                    if (p2.PolyType == Poly2dType.QuadSplinePoly || p2.PolyType == Poly2dType.CubicSplinePoly) o.I(75, p2.PolyType == Poly2dType.QuadSplinePoly ? 5 : 6);
                    foreach (var v in p2.Live)
                    {
                        Common(o, v, "VERTEX", paper); o.S(100, "AcDbVertex"); o.S(100, "AcDb2dVertex"); o.P(10, v.Position);
                        if (v.Bulge != 0) o.D(42, v.Bulge);
                        // In this stub the vertex start and end widths are not written, whereas
                        // the library writes each vertex's widths.
                        o.I(70, 0);
                    }
                    Seqend(o, w, e, paper); break;
                case Polyline3d p3:
                    o.S(100, "AcDb3dPolyline"); o.I(66, 1); o.P(10, Point3d.Origin);
                    o.I(70, 8 | (p3.Closed ? 1 : 0) | (p3.PolyType != Poly3dType.SimplePoly ? 4 : 0));
                    if (p3.PolyType != Poly3dType.SimplePoly) o.I(75, p3.PolyType == Poly3dType.QuadSplinePoly ? 5 : 6);
                    foreach (var v in p3.Live)
                    {
                        Common(o, v, "VERTEX", paper); o.S(100, "AcDbVertex"); o.S(100, "AcDb3dPolylineVertex"); o.P(10, v.Position); o.I(70, 32);
                    }
                    Seqend(o, w, e, paper); break;
                case AttributeDefinition ad:
                    Text(o, ad); o.S(100, "AcDbAttributeDefinition"); o.S(3, ad.Prompt); o.S(2, ad.Tag); o.I(70, (ad.Invisible ? 1 : 0) | (ad.Constant ? 2 : 0));
                    if (ad.VerticalMode != 0) o.I(74, (int)ad.VerticalMode);
                    break;
                case AttributeReference ar:
                    Text(o, ar); o.S(100, "AcDbAttribute"); o.S(2, ar.Tag); o.I(70, ar.Invisible ? 1 : 0);
                    if (ar.VerticalMode != 0) o.I(74, (int)ar.VerticalMode);
                    break;
                case DBText t:
                    Text(o, t); o.S(100, "AcDbText"); if (t.VerticalMode != 0) o.I(73, (int)t.VerticalMode); break;
                case MText m:
                    o.S(100, "AcDbMText"); o.P(10, m.Location); o.D(40, m.TextHeight); o.D(41, m.Width); o.I(71, (int)m.Attachment); o.I(72, 1);
                    var s = m.Contents ?? "";
                    for (; s.Length > 250; s = s.Substring(250)) o.S(3, s.Substring(0, 250));
                    o.S(1, s); o.S(7, m.TextStyleName);
                    if (m.Rotation != 0) o.D(50, Dxf.Deg(m.Rotation));
                    break;
                case BlockReference br:
                    o.S(100, "AcDbBlockReference");
                    var atts = br.Live.ToList();
                    if (atts.Count > 0) o.I(66, 1);
                    o.S(2, br.Name); o.P(10, br.Position);
                    if (br.ScaleFactors.X != 1 || br.ScaleFactors.Y != 1 || br.ScaleFactors.Z != 1) { o.D(41, br.ScaleFactors.X); o.D(42, br.ScaleFactors.Y); o.D(43, br.ScaleFactors.Z); }
                    if (br.Rotation != 0) o.D(50, Dxf.Deg(br.Rotation));
                    if (atts.Count > 0) { foreach (var a in atts) WriteEntity(o, w, a, paper); Seqend(o, w, e, paper); }
                    break;
                case Hatch h:
                    o.S(100, "AcDbHatch"); o.P(10, new Point3d(0, 0, h.Elevation)); o.P(210, h.Normal); o.S(2, h.PatternName);
                    o.I(70, h.IsSolidFill ? 1 : 0); o.I(71, h.Associative ? 1 : 0); o.I(91, h.Loops.Count);
                    foreach (var l in h.Loops)
                    {
                        // In this stub every loop is written as a polyline loop of points and
                        // bulges, and no boundary objects are listed (97 is 0), whereas the
                        // library writes edge-defined loops edge by edge and keeps associative
                        // boundary links.
                        o.I(92, (int)(l.Type | HatchLoopTypes.Polyline)); bool bul = l.Bulges.Any(b => b != 0);
                        o.I(72, bul ? 1 : 0); o.I(73, 1); o.I(93, l.Pts.Count);
                        for (int i = 0; i < l.Pts.Count; i++) { o.P2(10, l.Pts[i]); if (bul) o.D(42, l.Bulges[i]); }
                        o.I(97, 0);
                    }
                    o.I(75, 1); o.I(76, (int)h.PatternType);
                    // No pattern definition lines (78 is 0) and no seed points (98 is 0) are
                    // written in this stub, unlike the library, which writes the pattern's line
                    // data and seed points.
                    if (!h.IsSolidFill) { o.D(52, Dxf.Deg(h.PatternAngle)); o.D(41, h.PatternScale); o.I(77, 0); o.I(78, 0); }
                    o.I(98, 0);
                    break;
                case RasterImage ri:
                    double wpx = Math.Max(1, ri.ImageSize.X), hpx = Math.Max(1, ri.ImageSize.Y);
                    o.S(100, "AcDbRasterImage"); o.I(90, 0); o.P(10, ri.Origin); o.P(11, Point3d.Origin + ri.U * (1 / wpx)); o.P(12, Point3d.Origin + ri.V * (1 / hpx));
                    // In this stub the display flags, brightness, contrast and fade are fixed
                    // values rather than the image's own settings, which the library writes, and
                    // no clip boundary is written.
                    o.D(13, wpx); o.D(23, hpx); o.H(340, ri.ImageDefId); o.I(70, 1); o.I(280, 0); o.I(281, 50); o.I(282, 50); o.I(283, 0);
                    break;
                case Mline ml:
                    // In this stub the style is always STANDARD with two elements, and only the
                    // vertex points are written, with no per-vertex direction, miter or element
                    // parameters, unlike the library, which writes the mline's own style and
                    // segment data.
                    o.S(100, "AcDbMline"); o.S(2, "STANDARD"); o.I(71, ml.IsClosed ? 3 : 1); o.I(72, ml.NumberOfVertices); o.I(73, 2);
                    o.P(10, ml.NumberOfVertices > 0 ? ml.VertexAt(0) : Point3d.Origin);
                    foreach (var p in ml.Pts) o.P(11, p);
                    break;
                case RawEntity raw:
                    foreach (var kv in raw.Raw) o.S(kv.Key, kv.Value);
                    break;
            }
        }

        private static void Seqend(DxfWriter o, DxfWriter w, Entity e, bool paper)
        {
            o.S(0, "SEQEND"); o.S(5, w.NewHandle()); o.H(330, e.ObjectId); o.S(100, "AcDbEntity"); if (paper) o.I(67, 1); o.S(8, e.Layer);
        }

        // ---------------------------------------------------------------- reading
        private sealed class Pair { public int C; public string V; }

        /// <summary>Reads a DXF file into this database: layers, blocks (xrefs included), entities, image definitions.</summary>
        public void DxfIn(string fileName, string logFilename)
        {
            // The logFilename argument is ignored in this stub, whereas the library writes its
            // load messages to that file.
            var bytes = File.ReadAllBytes(fileName);
            var latin = Encoding.GetEncoding(28591).GetString(bytes);
            var enc = Encoding.UTF8;
            // Only the version and the code page are taken from the header in this stub; the other
            // header variables, such as $CLAYER or $EXTMIN, are not applied to the database as the
            // library applies them.
            string ver = Find(latin, "$ACADVER"), cp = Find(latin, "$DWGCODEPAGE");
            if (ver != null && string.CompareOrdinal(ver, "AC1021") < 0)
            {
                enc = Encoding.GetEncoding(28591);
                if (cp != null && cp.StartsWith("ANSI_", StringComparison.OrdinalIgnoreCase) && int.TryParse(cp.Substring(5), out int n))
                    try { enc = Encoding.GetEncoding(n); } catch (Exception) { }
            }
            var lines = enc.GetString(bytes).Split('\n');
            var pairs = new List<Pair>();
            for (int i = 0; i + 1 < lines.Length; i += 2)
            {
                if (!int.TryParse(lines[i].Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out int code)) throw new GscadException("eDxfReadError at line " + (i + 1));
                pairs.Add(new Pair { C = code, V = Unescape(lines[i + 1].TrimEnd('\r')) });
            }
            new DxfReader(this, pairs).Read();
            Filename = fileName; OriginalFileName = fileName;
        }

        private static string Find(string text, string var)
        {
            int i = text.IndexOf(var, StringComparison.Ordinal);
            if (i < 0) return null;
            var rest = text.Substring(i).Split('\n');
            return rest.Length > 2 ? rest[2].Trim() : null;
        }

        private static string Unescape(string s)
        {
            if (s.IndexOf("\\U+", StringComparison.OrdinalIgnoreCase) < 0) return s;
            var sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                if (i + 6 < s.Length + 0 && s[i] == '\\' && (s[i + 1] == 'U' || s[i + 1] == 'u') && s[i + 2] == '+' && i + 7 <= s.Length
                    && int.TryParse(s.Substring(i + 3, 4), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out int c))
                { sb.Append((char)c); i += 6; }
                else sb.Append(s[i]);
            }
            return sb.ToString();
        }

        private sealed class DxfReader
        {
            private readonly Database db;
            private readonly List<Pair> p;
            private int i;
            private readonly Dictionary<string, RasterImageDef> defs = new Dictionary<string, RasterImageDef>();
            private readonly List<(RasterImage img, string def)> images = new List<(RasterImage, string)>();
            private readonly Dictionary<string, List<(string name, string handle)>> dicts = new Dictionary<string, List<(string, string)>>();
            private string rootDict;
            public DxfReader(Database db, List<Pair> pairs) { this.db = db; p = pairs; }

            public void Read()
            {
                while (i < p.Count)
                {
                    if (p[i].C == 0 && p[i].V == "SECTION" && i + 1 < p.Count)
                    {
                        string name = p[i + 1].V; i += 2;
                        if (name == "TABLES") Tables();
                        else if (name == "BLOCKS") Blocks();
                        else if (name == "ENTITIES") { var ms = db.ModelSpace; var ps = db.Get<BlockTableRecord>(db.PaperSpaceId); while (!End()) Entity(e => (e.paper ? ps : ms)); }
                        else if (name == "OBJECTS") Objects();
                        else Skip();
                    }
                    else i++;
                }
                Images();
            }

            private bool End()
            {
                if (i >= p.Count) return true;
                if (p[i].C == 0 && (p[i].V == "ENDSEC" || p[i].V == "EOF")) { i++; return true; }
                return false;
            }
            private void Skip() { while (!End()) i++; }

            /// <summary>The group codes of the record at i (up to the next code 0).</summary>
            private List<Pair> Record()
            {
                var r = new List<Pair> { p[i++] };
                while (i < p.Count && p[i].C != 0) r.Add(p[i++]);
                return r;
            }

            private static string S(List<Pair> r, int c, string d = null) { foreach (var x in r.Skip(1)) if (x.C == c) return x.V; return d; }
            private static double D(List<Pair> r, int c, double d = 0) { var s = S(r, c); return s == null ? d : Dxf.D(s); }
            private static Point3d P(List<Pair> r, int c) => new Point3d(D(r, c), D(r, c + 10), D(r, c + 20));

            /// <summary>
            /// Only LAYER records are read in this stub; linetypes, text styles and other table
            /// entries are skipped, whereas the library imports all symbol tables.
            /// </summary>
            private void Tables()
            {
                var lt = db.Get<LayerTable>(db.LayerTableId);
                while (!End())
                {
                    if (p[i].C == 0 && p[i].V == "LAYER")
                    {
                        var r = Record(); var name = S(r, 2, "");
                        if (name == "" || lt.Has(name)) { if (name != "") Layer(db.Get<LayerTableRecord>(lt[name]), r); continue; }
                        var l = new LayerTableRecord { Name = name }; Layer(l, r); lt.Add(l);
                    }
                    else i++;
                }
            }

            private static void Layer(LayerTableRecord l, List<Pair> r)
            {
                int flags = (int)D(r, 70), aci = (int)D(r, 62, 7);
                l.IsFrozen = (flags & 1) != 0; l.IsLocked = (flags & 4) != 0; l.IsOff = aci < 0;
                l.Color = Color.FromColorIndex(ColorMethod.ByAci, (short)Math.Abs(aci == 0 ? 7 : aci));
                l.Linetype = S(r, 6, "Continuous"); l.LineWeight = (LineWeight)(int)D(r, 370, -3); l.IsPlottable = D(r, 290, 1) != 0;
            }

            internal BlockTableRecord Block(string name)
            {
                var bt = db.Get<BlockTable>(db.BlockTableId);
                if (string.Equals(name, "*Model_Space", StringComparison.OrdinalIgnoreCase)) return db.ModelSpace;
                if (string.Equals(name, "*Paper_Space", StringComparison.OrdinalIgnoreCase)) return db.Get<BlockTableRecord>(db.PaperSpaceId);
                if (bt.Has(name)) return db.Get<BlockTableRecord>(bt[name]);
                var b = new BlockTableRecord { Name = name }; bt.Add(b); return b;
            }

            private void Blocks()
            {
                while (!End())
                {
                    if (p[i].C == 0 && p[i].V == "BLOCK")
                    {
                        var r = Record(); var b = Block(S(r, 2, ""));
                        int flags = (int)D(r, 70);
                        b.Origin = P(r, 10); b.Comments = S(r, 4, ""); b.IsFromExternalReference = (flags & 12) != 0; b.PathName = S(r, 1, "");
                        while (i < p.Count && !(p[i].C == 0 && (p[i].V == "ENDBLK" || p[i].V == "ENDSEC"))) Entity(_ => b);
                        if (i < p.Count && p[i].V == "ENDBLK") Record();
                    }
                    else i++;
                }
            }

            /// <summary>
            /// Only dictionaries and image definitions are kept in this stub; layouts and other
            /// objects are skipped, unlike the library, which reads the whole OBJECTS section.
            /// </summary>
            private void Objects()
            {
                while (!End())
                {
                    var r = Record(); string h = S(r, 5);
                    if (r[0].V == "DICTIONARY" && h != null)
                    {
                        rootDict = rootDict ?? h;
                        var l = new List<(string, string)>(); string key = null;
                        foreach (var x in r.Skip(1)) { if (x.C == 3) key = x.V; else if ((x.C == 350 || x.C == 360) && key != null) { l.Add((key, x.V)); key = null; } }
                        dicts[h] = l;
                    }
                    else if (r[0].V == "IMAGEDEF" && h != null) defs[h] = new RasterImageDef { SourceFileName = S(r, 1, "") };
                }
            }

            private void Images()
            {
                if (defs.Count == 0) return;
                var dict = db.Get<DBDictionary>(RasterImageDef.CreateImageDictionary(db));
                var named = new Dictionary<string, string>();
                if (rootDict != null && dicts.TryGetValue(rootDict, out var root))
                    foreach (var (n, h) in root) if (n == "ACAD_IMAGE_DICT" && dicts.TryGetValue(h, out var imgs)) foreach (var (k, dh) in imgs) named[dh] = k;
                foreach (var kv in defs.OrderBy(k => Convert.ToInt64(k.Key, 16)))
                {
                    var key = named.TryGetValue(kv.Key, out var k) ? k : Path.GetFileNameWithoutExtension(kv.Value.SourceFileName);
                    if (dict.Contains(key)) key += "_" + kv.Key;
                    dict.SetAt(key, kv.Value);
                }
                foreach (var (img, def) in images) if (def != null && defs.TryGetValue(def, out var d)) img.ImageDefId = d.ObjectId;
            }

            /// <summary>Reads the entity at i (with its vertices or attributes) and appends it to the block chosen for it.</summary>
            private void Entity(Func<(Entity e, bool paper), BlockTableRecord> target)
            {
                if (p[i].C != 0) { i++; return; }
                var r = Record(); string type = r[0].V;
                Entity e = null;
                switch (type)
                {
                    case "LINE": e = new Line(P(r, 10), P(r, 11)); break;
                    case "POINT": e = new DBPoint(P(r, 10)); break;
                    case "CIRCLE": e = new Circle(P(r, 10), Vector3d.ZAxis, D(r, 40)); break;
                    case "ARC": e = new Arc(P(r, 10), D(r, 40), Dxf.Rad(D(r, 50)), Dxf.Rad(D(r, 51))); break;
                    case "TEXT": case "ATTDEF": case "ATTRIB": e = Text(r, type); break;
                    case "MTEXT":
                        var m = new MText { Location = P(r, 10), TextHeight = D(r, 40, 2.5), Width = D(r, 41), Attachment = (AttachmentPoint)Math.Max(1, (int)D(r, 71, 1)), Rotation = Dxf.Rad(D(r, 50)) };
                        m.Contents = string.Concat(r.Skip(1).Where(x => x.C == 3).Select(x => x.V)) + S(r, 1, ""); m.TextStyleName = S(r, 7, "Standard"); e = m; break;
                    case "LWPOLYLINE":
                        var pl = new Polyline { Closed = ((int)D(r, 70) & 1) != 0, Elevation = D(r, 38) }; double cw = D(r, 43);
                        foreach (var x in r.Skip(1))
                        {
                            int n = pl.Vs.Count - 1;
                            if (x.C == 10) pl.Vs.Add(new Polyline.V { P = new Point2d(Dxf.D(x.V), 0), W0 = cw, W1 = cw });
                            else if (n >= 0 && (x.C == 20 || x.C == 40 || x.C == 41 || x.C == 42))
                            {
                                var v = pl.Vs[n]; double d = Dxf.D(x.V);
                                if (x.C == 20) v.P = new Point2d(v.P.X, d); else if (x.C == 40) v.W0 = d; else if (x.C == 41) v.W1 = d; else v.B = d;
                                pl.Vs[n] = v;
                            }
                        }
                        e = pl; break;
                    case "POLYLINE": e = HeavyPolyline(r); break;
                    case "INSERT":
                        var b = Block(S(r, 2, ""));
                        var br = new BlockReference(P(r, 10), b.ObjectId) { ScaleFactors = new Scale3d(D(r, 41, 1), D(r, 42, 1), D(r, 43, 1)), Rotation = Dxf.Rad(D(r, 50)) };
                        if (D(r, 66) == 1)
                            while (i < p.Count && p[i].C == 0 && p[i].V == "ATTRIB") { var a = (AttributeReference)Text(Record(), "ATTRIB"); br.Atts.Add(a); }
                        SkipSeqend(); e = br; break;
                    case "HATCH": e = Hatch(r); break;
                    case "IMAGE":
                        var u = P(r, 11) - Point3d.Origin; var vv = P(r, 12) - Point3d.Origin; double w = D(r, 13, 1), h = D(r, 23, 1);
                        var img = new RasterImage { Origin = P(r, 10), U = u * w, V = vv * h, ImageSize = new Point2d(w, h) };
                        images.Add((img, S(r, 340))); e = img; break;
                    case "MLINE":
                        var ml = new Mline { IsClosed = ((int)D(r, 71) & 2) != 0 };
                        for (int k = 1; k + 2 < r.Count; k++) if (r[k].C == 11) ml.Pts.Add(new Point3d(Dxf.D(r[k].V), Dxf.D(r[k + 1].V), Dxf.D(r[k + 2].V)));
                        e = ml; break;
                    case "OLE2FRAME": e = Raw(new Ole2Frame(), r); break;
                    case "ACAD_PROXY_ENTITY": e = Raw(new ProxyEntity(), r); break;
                    // In this stub, entity types not named above, such as ELLIPSE, SPLINE or
                    // DIMENSION, are dropped together with any sub-records that follow them, while
                    // the library reads them into the database.
                    default:
                        if (D(r, 66) == 1) { while (i < p.Count && p[i].C == 0 && p[i].V != "SEQEND") Record(); SkipSeqend(); }
                        return;
                }
                Props(e, r);
                var owner = target((e, D(r, 67) == 1));
                owner.AppendEntity(e);
            }

            private void SkipSeqend() { if (i < p.Count && p[i].C == 0 && p[i].V == "SEQEND") Record(); }

            private void Props(Entity e, List<Pair> r)
            {
                e.Layer = S(r, 8, "0");
                var lt = db.Get<LayerTable>(db.LayerTableId);
                if (!lt.Has(e.Layer)) lt.Add(new LayerTableRecord { Name = e.Layer });
                e.Linetype = S(r, 6, "ByLayer"); e.LinetypeScale = D(r, 48, 1); e.LineWeight = (LineWeight)(int)D(r, 370, -1);
                e.Color = Color.FromAci((int)D(r, 62, 256));
            }

            private DBText Text(List<Pair> r, string type)
            {
                DBText t = type == "ATTDEF" ? new AttributeDefinition { Tag = S(r, 2, ""), Prompt = S(r, 3, ""), Constant = ((int)D(r, 70) & 2) != 0, Invisible = ((int)D(r, 70) & 1) != 0 }
                    : type == "ATTRIB" ? new AttributeReference { Tag = S(r, 2, ""), Invisible = ((int)D(r, 70) & 1) != 0 } : new DBText();
                t.Position = P(r, 10); t.Height = D(r, 40, 2.5); t.TextString = S(r, 1, ""); t.Rotation = Dxf.Rad(D(r, 50)); t.WidthFactor = D(r, 41, 1);
                t.Oblique = Dxf.Rad(D(r, 51)); t.TextStyleName = S(r, 7, "Standard"); t.HorizontalMode = (TextHorizontalMode)(int)D(r, 72);
                t.VerticalMode = (TextVerticalMode)(int)D(r, type == "TEXT" ? 73 : 74); t.AlignmentPoint = S(r, 11) != null ? P(r, 11) : t.Position;
                if (type == "ATTRIB") Props(t, r);
                return t;
            }

            private Entity HeavyPolyline(List<Pair> r)
            {
                int flags = (int)D(r, 70), curve = (int)D(r, 75);
                var verts = new List<List<Pair>>();
                while (i < p.Count && p[i].C == 0 && p[i].V == "VERTEX") verts.Add(Record());
                SkipSeqend();
                if ((flags & 8) != 0)
                {
                    var p3 = new Polyline3d { Closed = (flags & 1) != 0, PolyType = (flags & 4) == 0 ? Poly3dType.SimplePoly : curve == 5 ? Poly3dType.QuadSplinePoly : Poly3dType.CubicSplinePoly };
                    foreach (var v in verts) if (((int)D(v, 70) & 16) == 0) { var x = new PolylineVertex3d(P(v, 10)); Props(x, v); p3.Vertices.Add(x); }
                    return p3;
                }
                var p2 = new Polyline2d { Closed = (flags & 1) != 0, Elevation = D(r, 30), PolyType = (flags & 2) != 0 ? Poly2dType.FitCurvePoly : (flags & 4) == 0 ? Poly2dType.SimplePoly : curve == 5 ? Poly2dType.QuadSplinePoly : Poly2dType.CubicSplinePoly };
                foreach (var v in verts) { var x = new Vertex2d(P(v, 10), D(v, 42), D(v, 40), D(v, 41), 0); Props(x, v); p2.Vertices.Add(x); }
                return p2;
            }

            private Entity Hatch(List<Pair> r)
            {
                var h = new Hatch { Elevation = D(r, 30), PatternScale = 1 };
                int k = 1;
                string pat = "SOLID"; int ptype = 1;
                for (; k < r.Count && r[k].C != 91; k++) { if (r[k].C == 2) pat = r[k].V; if (r[k].C == 71) h.Associative = r[k].V.Trim() == "1"; }
                int loops = k < r.Count ? Dxf.I(r[k++].V) : 0;
                for (int l = 0; l < loops && k < r.Count; l++)
                {
                    while (k < r.Count && r[k].C != 92) k++;
                    if (k >= r.Count) break;
                    int flags = Dxf.I(r[k++].V);
                    var loop = new Hatch.Loop { Type = (HatchLoopTypes)flags };
                    if ((flags & 2) != 0)
                    {
                        int n = 0;
                        for (; k < r.Count && r[k].C != 93; k++) { }
                        n = k < r.Count ? Dxf.I(r[k++].V) : 0;
                        for (int v = 0; v < n && k + 1 < r.Count; v++)
                        {
                            while (k < r.Count && r[k].C != 10) k++;
                            if (k + 1 >= r.Count) break;
                            loop.Pts.Add(new Point2d(Dxf.D(r[k].V), Dxf.D(r[k + 1].V))); k += 2;
                            loop.Bulges.Add(k < r.Count && r[k].C == 42 ? Dxf.D(r[k++].V) : 0);
                        }
                    }
                    else
                    {
                        int n = k < r.Count && r[k].C == 93 ? Dxf.I(r[k++].V) : 0;
                        for (int v = 0; v < n && k < r.Count; v++)
                        {
                            while (k < r.Count && r[k].C != 72) k++;
                            if (k >= r.Count) break;
                            int et = Dxf.I(r[k++].V);
                            var g = new Dictionary<int, double>();
                            for (; k < r.Count && r[k].C != 72 && r[k].C != 97 && r[k].C != 92; k++) if (!g.ContainsKey(r[k].C)) g[r[k].C] = Dxf.D(r[k].V);
                            double Gv(int c) => g.TryGetValue(c, out var d) ? d : 0;
                            if (et == 2)
                            {
                                double sa = Gv(50) * Math.PI / 180, ea = Gv(51) * Math.PI / 180, rr = Gv(40); bool ccw = Gv(73) != 0;
                                if (!ccw) { sa = -sa; ea = -ea; }
                                loop.Pts.Add(new Point2d(Gv(10) + rr * Math.Cos(sa), Gv(20) + rr * Math.Sin(sa)));
                                double sw = Geo.Norm(ea - sa); if (sw == 0) sw = 2 * Math.PI;
                                loop.Bulges.Add((ccw ? 1 : -1) * Math.Tan(sw / 4));
                            }
                            else { loop.Pts.Add(new Point2d(Gv(10), Gv(20))); loop.Bulges.Add(0); }
                        }
                    }
                    h.Loops.Add(loop);
                }
                for (; k < r.Count; k++)
                {
                    if (r[k].C == 76) ptype = Dxf.I(r[k].V);
                    else if (r[k].C == 52) h.PatternAngle = Dxf.Rad(Dxf.D(r[k].V));
                    else if (r[k].C == 41) h.PatternScale = Dxf.D(r[k].V);
                    else if (r[k].C == 98) break;
                }
                h.SetHatchPattern((HatchPatternType)ptype, pat);
                return h;
            }

            private static Entity Raw(RawEntity e, List<Pair> r)
            {
                foreach (var x in r.Skip(1))
                    if (!(x.C == 5 || x.C == 8 || x.C == 330 || x.C == 360 || x.C == 62 || x.C == 6 || x.C == 370 || x.C == 48 || x.C == 67 || (x.C == 100 && x.V == "AcDbEntity")))
                        e.Raw.Add(new KeyValuePair<int, string>(x.C, x.V));
                return e;
            }
        }
    }
}
