// Stands in for GstarCAD's .NET API (Gssoft.Gscad.EditorInput): an Editor whose prompts go to standard
// output and whose answers are lines of standard input: a keyword, a number, a point "x,y" or "x,y,z",
// an entity picked by a point on it, "ALL" (or a window "W x1,y1 x2,y2") for a selection, an empty line
// for Enter and "ESC" (or the end of input) for Cancel.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Geometry;

namespace Gssoft.Gscad.EditorInput
{
    public enum PromptStatus { None = 5000, Modeless = 5027, Other = 5028, OK = 5100, Keyword = -5005, Error = -5001, Cancel = -5002 }

    public class Keyword
    {
        public string GlobalName { get; }
        public string LocalName { get; }
        public string DisplayName { get; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        internal Keyword(string g, string l, string d) { GlobalName = g; LocalName = l ?? g; DisplayName = d ?? l ?? g; }
    }

    public class KeywordCollection : IEnumerable<Keyword>
    {
        private readonly List<Keyword> list = new List<Keyword>();
        public void Add(string globalName) => Add(globalName, globalName, globalName);
        public void Add(string globalName, string localName) => Add(globalName, localName, localName);
        public void Add(string globalName, string localName, string displayName) => list.Add(new Keyword(globalName, localName, displayName));
        public void Clear() => list.Clear();
        public int Count => list.Count;
        public Keyword this[int i] => list[i];
        public string Default { get; set; }
        public string GetDisplayString(bool showNoDefault) => list.Count == 0 ? "" : " [" + string.Join("/", list.Where(k => k.Visible).Select(k => k.DisplayName)) + "]";
        /// <summary>Matches an answer: the whole name, its capital letters (the CAD's short form) or a unique prefix, case ignored.</summary>
        internal string Match(string s)
        {
            var k = list.FirstOrDefault(x => x.Enabled && (string.Equals(x.LocalName, s, StringComparison.OrdinalIgnoreCase) || string.Equals(x.GlobalName, s, StringComparison.OrdinalIgnoreCase)))
                ?? list.FirstOrDefault(x => x.Enabled && new string(x.LocalName.Where(char.IsUpper).ToArray()) is var a && a.Length > 0 && string.Equals(a, s, StringComparison.OrdinalIgnoreCase));
            if (k == null && s.Length > 0)
            {
                var p = list.Where(x => x.Enabled && x.LocalName.StartsWith(s, StringComparison.OrdinalIgnoreCase)).ToList();
                if (p.Count == 1) k = p[0];
            }
            return k?.GlobalName;
        }
        public IEnumerator<Keyword> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class PromptOptions
    {
        protected PromptOptions(string message) { Message = message; }
        public string Message { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AppendKeywordsToMessage { get; set; } = true;
        public void SetMessageAndKeywords(string messageAndKeywords, string globalKeywords)
        {
            Message = messageAndKeywords;
            foreach (var k in (globalKeywords ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) Keywords.Add(k);
        }
        internal virtual string DefaultText => Keywords.Default;
        /// <summary>The message as given, with the keyword list and the default (and a colon) when there are any.</summary>
        internal string Prompt
        {
            get
            {
                var tail = (AppendKeywordsToMessage ? Keywords.GetDisplayString(false) : "") + (string.IsNullOrEmpty(DefaultText) || (Message ?? "").Contains("<" + DefaultText + ">") ? "" : " <" + DefaultText + ">");
                var m = (Message ?? "").TrimEnd();
                return tail == "" ? (m.EndsWith(":") ? m + " " : m + ": ") : m.TrimEnd(':', ' ') + tail + ": ";
            }
        }
    }

    public class PromptKeywordOptions : PromptOptions
    {
        public PromptKeywordOptions(string message) : base(message) { }
        public PromptKeywordOptions(string messageAndKeywords, string globalKeywords) : base("") { SetMessageAndKeywords(messageAndKeywords, globalKeywords); }
        public bool AllowNone { get; set; }
        public bool AllowArbitraryInput { get; set; }
    }

    public abstract class PromptNumericalOptions : PromptOptions
    {
        protected PromptNumericalOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public bool AllowNegative { get; set; } = true;
        public bool AllowZero { get; set; } = true;
        public bool AllowArbitraryInput { get; set; }
        public bool UseDefaultValue { get; set; }
    }

    public class PromptDoubleOptions : PromptNumericalOptions
    {
        public PromptDoubleOptions(string message) : base(message) { }
        private double def;
        public double DefaultValue { get => def; set { def = value; UseDefaultValue = true; } }
        internal override string DefaultText => UseDefaultValue ? def.ToString(CultureInfo.InvariantCulture) : base.DefaultText;
    }

    public class PromptIntegerOptions : PromptNumericalOptions
    {
        public PromptIntegerOptions(string message) : base(message) { }
        private int def;
        public int DefaultValue { get => def; set { def = value; UseDefaultValue = true; } }
        public int LowerLimit { get; set; } = int.MinValue;
        public int UpperLimit { get; set; } = int.MaxValue;
        internal override string DefaultText => UseDefaultValue ? def.ToString(CultureInfo.InvariantCulture) : base.DefaultText;
    }

    public class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string message) : base(message) { }
        /// <summary>
        /// This stub never reads AllowSpaces: GetString takes the whole trimmed line, spaces
        /// included, as the answer, whereas in the CAD a space ends the input like Enter unless
        /// AllowSpaces is true.
        /// </summary>
        public bool AllowSpaces { get; set; }
        public string DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        internal override string DefaultText => UseDefaultValue ? DefaultValue : null;
    }

    public class PromptPointOptions : PromptOptions
    {
        public PromptPointOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public bool UseBasePoint { get; set; }
        public Point3d BasePoint { get; set; }
        public bool AllowArbitraryInput { get; set; }
    }

    public class PromptEntityOptions : PromptOptions
    {
        public PromptEntityOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        /// <summary>
        /// This stub never reads this flag, so GetEntity picks objects on locked layers whatever
        /// its value, whereas the CAD rejects them unless it is true.
        /// </summary>
        public bool AllowObjectOnLockedLayer { get; set; }
        internal string RejectMessage = "\nThe object is not of an allowed type.";
        internal readonly List<(Type type, bool exact)> Allowed = new List<(Type, bool)>();
        public void SetRejectMessage(string message) => RejectMessage = message;
        /// <summary>
        /// Here this call works at any time and a default reject message is already set, whereas
        /// the CAD's PromptEntityOptions throws if SetRejectMessage has not been called first.
        /// </summary>
        public void AddAllowedClass(Type type, bool exactMatch) => Allowed.Add((type, exactMatch));
        public void RemoveAllowedClass(Type type) => Allowed.RemoveAll(a => a.type == type);
        internal bool Accepts(Entity e) => Allowed.Count == 0 || Allowed.Any(a => a.exact ? e.GetType() == a.type : a.type.IsInstanceOfType(e));
    }

    public class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; } = "\nSelect objects";
        /// <summary>
        /// GetSelection never reads SingleOnly, AllowDuplicates or Keywords. In the CAD, SingleOnly
        /// ends selection after the first pick, and selection keywords are offered at the prompt.
        /// </summary>
        public bool SingleOnly { get; set; }
        public bool AllowDuplicates { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
    }

    public class PromptResult
    {
        internal PromptResult(PromptStatus status, string s) { Status = status; StringResult = s ?? ""; }
        public PromptStatus Status { get; }
        public string StringResult { get; }
        public override string ToString() => "(" + Status + "," + StringResult + ")";
    }

    public class PromptDoubleResult : PromptResult
    {
        internal PromptDoubleResult(PromptStatus st, string s, double v) : base(st, s) { Value = v; }
        public double Value { get; }
    }

    public class PromptIntegerResult : PromptResult
    {
        internal PromptIntegerResult(PromptStatus st, string s, int v) : base(st, s) { Value = v; }
        public int Value { get; }
    }

    public class PromptPointResult : PromptResult
    {
        internal PromptPointResult(PromptStatus st, string s, Point3d v) : base(st, s) { Value = v; }
        public Point3d Value { get; }
    }

    public class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus st, string s, ObjectId id, Point3d p) : base(st, s) { ObjectId = id; PickedPoint = p; }
        public ObjectId ObjectId { get; }
        public Point3d PickedPoint { get; }
    }

    public class PromptSelectionResult : PromptResult
    {
        internal PromptSelectionResult(PromptStatus st, SelectionSet v) : base(st, "") { Value = v; }
        public SelectionSet Value { get; }
    }

    public class SelectedObject
    {
        internal SelectedObject(ObjectId id) { ObjectId = id; }
        public ObjectId ObjectId { get; }
    }

    public class SelectionSet : IEnumerable<SelectedObject>
    {
        private readonly List<ObjectId> ids;
        internal SelectionSet(IEnumerable<ObjectId> ids) { this.ids = ids.ToList(); }
        public int Count => ids.Count;
        public SelectedObject this[int i] => new SelectedObject(ids[i]);
        public ObjectId[] GetObjectIds() => ids.ToArray();
        public static SelectionSet FromObjectIds(ObjectId[] ids) => new SelectionSet(ids);
        public IEnumerator<SelectedObject> GetEnumerator() => ids.Select(i => new SelectedObject(i)).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>DXF-code filter: code 0 entity type names, 8 layer names, 2 block names, 62 colour; comma lists and * ? wildcards; all must match.</summary>
    public class SelectionFilter
    {
        private readonly TypedValue[] values;
        public SelectionFilter(TypedValue[] value) { values = value ?? new TypedValue[0]; }
        public TypedValue[] GetFilter() => values;
        private static bool Wild(string list, string s) => (list ?? "").Split(',').Any(p => Regex.IsMatch(s ?? "", "^" + Regex.Escape(p.Trim()).Replace("\\*", ".*").Replace("\\?", ".") + "$", RegexOptions.IgnoreCase));
        internal bool Passes(Entity e)
        {
            foreach (var v in values)
            {
                var s = Convert.ToString(v.Value, CultureInfo.InvariantCulture);
                // A code other than 0, 8, 2 or 62 falls through this switch and filters nothing.
                // That includes the -4 grouping operators such as "<OR" and "OR>", which the CAD
                // applies like every other DXF code.
                switch (v.TypeCode)
                {
                    case 0: if (!Wild(s, e.GetRXClass().DxfName)) return false; break;
                    case 8: if (!Wild(s, e.Layer)) return false; break;
                    case 2: if (!(e is BlockReference br) || !Wild(s, br.Name)) return false; break;
                    case 62: if (e.Color.Aci != Convert.ToInt32(v.Value)) return false; break;
                }
            }
            return true;
        }
    }

    public sealed class Editor
    {
        /// <summary>Largest distance (drawing units) from a picked point to the entity it picks.</summary>
        internal const double PickDistance = 1.0;
        internal Editor(Document document) { Document = document; }
        public Document Document { get; }

        public void WriteMessage(string message) => Console.Write(message);
        public void WriteMessage(string message, params object[] parameter)
        {
            if (parameter == null || parameter.Length == 0) { Console.Write(message); return; }
            try { Console.Write(string.Format(CultureInfo.CurrentCulture, message, parameter)); }
            catch (FormatException) { Console.Write(message); }
        }
        /// <summary>
        /// UpdateScreen and Regen do nothing here, whereas the CAD's Editor refreshes or
        /// regenerates the display.
        /// </summary>
        public void UpdateScreen() { }
        public void Regen() { }

        private static string Ask(string prompt)
        {
            Console.Write(prompt);
            return HostInput.ReadLine()?.Trim();
        }
        private static bool Cancelled(string s) => s == null || string.Equals(s, "ESC", StringComparison.OrdinalIgnoreCase);
        private static bool TryNum(string s, out double d) => double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d);

        public PromptResult GetKeywords(string message, params string[] globalKeywords)
        {
            var o = new PromptKeywordOptions(message); foreach (var k in globalKeywords) o.Keywords.Add(k);
            return GetKeywords(o);
        }
        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            while (true)
            {
                var s = Ask(options.Prompt);
                if (Cancelled(s)) return new PromptResult(PromptStatus.Cancel, "");
                if (s == "")
                {
                    if (!string.IsNullOrEmpty(options.Keywords.Default)) return new PromptResult(PromptStatus.OK, options.Keywords.Default);
                    if (options.AllowNone) return new PromptResult(PromptStatus.None, "");
                    continue;
                }
                var k = options.Keywords.Match(s);
                if (k != null) return new PromptResult(PromptStatus.OK, k);
                if (options.AllowArbitraryInput) return new PromptResult(PromptStatus.OK, s);
                Console.Write("\nInvalid option keyword.");
            }
        }

        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));
        public PromptResult GetString(PromptStringOptions options)
        {
            var s = Ask(options.Prompt);
            if (Cancelled(s)) return new PromptResult(PromptStatus.Cancel, "");
            if (s == "" && options.UseDefaultValue) s = options.DefaultValue;
            return new PromptResult(PromptStatus.OK, s);
        }

        /// <summary>Shared loop of GetDouble / GetInteger: Enter gives the default or None (when allowed), a keyword gives Keyword.</summary>
        private PromptDoubleResult Number(PromptNumericalOptions o, bool integer, Func<double, string> check, double def)
        {
            while (true)
            {
                var s = Ask(o.Prompt);
                if (Cancelled(s)) return new PromptDoubleResult(PromptStatus.Cancel, "", 0);
                if (s == "")
                {
                    if (o.UseDefaultValue) return new PromptDoubleResult(PromptStatus.OK, "", def);
                    if (o.AllowNone) return new PromptDoubleResult(PromptStatus.None, "", 0);
                    continue;
                }
                if (!TryNum(s, out var d) || (integer && d != Math.Floor(d)))
                {
                    var k = o.Keywords.Match(s);
                    if (k != null) return new PromptDoubleResult(PromptStatus.Keyword, k, 0);
                    Console.Write(integer ? "\nRequires an integer value." : "\nRequires numeric distance or two points."); continue;
                }
                var err = !o.AllowNegative && d < 0 ? "\nValue must be positive." : !o.AllowZero && d == 0 ? "\nValue must be nonzero." : check(d);
                if (err != null) { Console.Write(err); continue; }
                return new PromptDoubleResult(PromptStatus.OK, "", d);
            }
        }

        public PromptDoubleResult GetDouble(string message) => GetDouble(new PromptDoubleOptions(message));
        public PromptDoubleResult GetDouble(PromptDoubleOptions options) => Number(options, false, d => null, options.DefaultValue);

        public PromptIntegerResult GetInteger(string message) => GetInteger(new PromptIntegerOptions(message));
        public PromptIntegerResult GetInteger(PromptIntegerOptions options)
        {
            var r = Number(options, true, d => d < options.LowerLimit || d > options.UpperLimit ? "\nValue must be between " + options.LowerLimit + " and " + options.UpperLimit + "." : null, options.DefaultValue);
            return new PromptIntegerResult(r.Status, r.StringResult, (int)r.Value);
        }

        private static bool TryPoint(string s, out Point3d p)
        {
            p = default;
            var parts = s.Split(',');
            if (parts.Length < 2 || parts.Length > 3) return false;
            var v = new double[3];
            for (int i = 0; i < parts.Length; i++) if (!TryNum(parts[i].Trim(), out v[i])) return false;
            p = new Point3d(v[0], v[1], v[2]);
            return true;
        }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));
        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                var s = Ask(options.Prompt);
                if (Cancelled(s)) return new PromptPointResult(PromptStatus.Cancel, "", default);
                if (s == "") { if (options.AllowNone) return new PromptPointResult(PromptStatus.None, "", default); continue; }
                if (TryPoint(s, out var p)) return new PromptPointResult(PromptStatus.OK, "", p);
                var k = options.Keywords.Match(s);
                if (k != null) return new PromptPointResult(PromptStatus.Keyword, k, default);
                Console.Write("\nPoint or option keyword required.");
            }
        }

        private IEnumerable<Entity> Pickable(Database db) =>
            db.ModelSpace.Entities.Where(e => !(db.Get<LayerTable>(db.LayerTableId).Has(e.Layer) && db.Get<LayerTableRecord>(db.Get<LayerTable>(db.LayerTableId)[e.Layer]).IsFrozen));

        /// <summary>The nearest entity within PickDistance of the point (XY), among those accepted.</summary>
        private static Entity Nearest(IEnumerable<Entity> ents, Point3d p, Func<Entity, bool> accept)
        {
            Entity best = null; double bd = double.MaxValue;
            foreach (var e in ents)
            {
                double d; try { d = e.PickDistance(p); } catch (InvalidOperationException) { continue; }
                if (d <= PickDistance && d < bd && accept(e)) { best = e; bd = d; }
            }
            return best;
        }

        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));
        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            var db = Document.Database;
            while (true)
            {
                var s = Ask(options.Prompt);
                if (Cancelled(s)) return new PromptEntityResult(PromptStatus.Cancel, "", ObjectId.Null, default);
                if (s == "") { if (options.AllowNone) return new PromptEntityResult(PromptStatus.None, "", ObjectId.Null, default); continue; }
                if (!TryPoint(s, out var p))
                {
                    var k = options.Keywords.Match(s);
                    if (k != null) return new PromptEntityResult(PromptStatus.Keyword, k, ObjectId.Null, default);
                    Console.Write("\nPick an object by a point on it (x,y)."); continue;
                }
                var any = Nearest(Pickable(db), p, e => true);
                if (any == null) { Console.Write("\nNothing found at that point."); continue; }
                var ok = Nearest(Pickable(db), p, options.Accepts);
                if (ok == null) { Console.Write(options.RejectMessage); continue; }
                return new PromptEntityResult(PromptStatus.OK, "", ok.ObjectId, p);
            }
        }

        private static PromptSelectionResult Result(IEnumerable<Entity> found)
        {
            var ids = found.Select(e => e.ObjectId).ToList();
            return ids.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }

        public PromptSelectionResult SelectAll() => SelectAll(null);
        public PromptSelectionResult SelectAll(SelectionFilter filter)
            => Result(Document.Database.ModelSpace.Entities.Where(e => filter == null || filter.Passes(e)));

        public PromptSelectionResult GetSelection() => GetSelection(null, null);
        public PromptSelectionResult GetSelection(SelectionFilter filter) => GetSelection(null, filter);
        public PromptSelectionResult GetSelection(PromptSelectionOptions options) => GetSelection(options, null);

        /// <summary>One line: ALL, a window "W x1,y1 x2,y2" (wholly inside), a crossing "C x1,y1 x2,y2", or picked points "x,y x,y ...".</summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            var db = Document.Database;
            var cand = Pickable(db).Where(e => filter == null || filter.Passes(e)).ToList();
            // The whole selection comes from one line of input, whereas the CAD keeps prompting so
            // more objects can be added until Enter ends the selection.
            while (true)
            {
                var s = Ask((options?.MessageForAdding ?? "\nSelect objects") + ": ");
                if (Cancelled(s)) return new PromptSelectionResult(PromptStatus.Cancel, null);
                if (s == "") return new PromptSelectionResult(PromptStatus.Error, null);
                if (string.Equals(s, "ALL", StringComparison.OrdinalIgnoreCase)) return Result(cand);
                var parts = s.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                bool win = parts[0].Equals("W", StringComparison.OrdinalIgnoreCase), cross = parts[0].Equals("C", StringComparison.OrdinalIgnoreCase);
                if ((win || cross) && parts.Length == 3 && TryPoint(parts[1], out var a) && TryPoint(parts[2], out var b))
                {
                    double x0 = Math.Min(a.X, b.X), x1 = Math.Max(a.X, b.X), y0 = Math.Min(a.Y, b.Y), y1 = Math.Max(a.Y, b.Y);
                    return Result(cand.Where(e =>
                    {
                        Extents3d x; try { x = e.GeometricExtents; } catch (InvalidOperationException) { return false; }
                        return win ? x.MinPoint.X >= x0 && x.MaxPoint.X <= x1 && x.MinPoint.Y >= y0 && x.MaxPoint.Y <= y1
                                   : x.MaxPoint.X >= x0 && x.MinPoint.X <= x1 && x.MaxPoint.Y >= y0 && x.MinPoint.Y <= y1;
                    }));
                }
                var picked = new List<Entity>();
                bool bad = false;
                foreach (var t in parts)
                {
                    if (!TryPoint(t, out var p)) { bad = true; break; }
                    var e = Nearest(cand, p, x => true);
                    if (e != null && !picked.Contains(e)) picked.Add(e);
                }
                if (bad) { Console.Write("\nExpects ALL, W x1,y1 x2,y2, C x1,y1 x2,y2 or points x,y."); continue; }
                return Result(picked);
            }
        }
    }
}
