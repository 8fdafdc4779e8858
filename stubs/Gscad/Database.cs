// Stands in for GstarCAD's .NET API (Gssoft.Gscad.DatabaseServices): a small drawing database with
// ObjectIds, nested transactions that commit or abort (an undo snapshot per object opened for write),
// symbol tables, dictionaries and extents. DXF reading and writing are in Dxf.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using Gssoft.Gscad.Geometry;
using Gssoft.Gscad.Runtime;

namespace Gssoft.Gscad.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }
    public enum DwgVersion { AC1015 = 23, AC1800 = 25, AC1021 = 27, AC1024 = 29, AC1027 = 31, AC1032 = 33, Current = 33, Newest = 33 }
    public enum XrefStatus { NotAnXref = 0, Resolved = 1, Unloaded = 2, Unreferenced = 3, FileNotFound = 4, Unresolved = 5 }
    public enum LineWeight
    {
        ByLineWeightDefault = -3, ByBlock = -2, ByLayer = -1, LineWeight000 = 0, LineWeight005 = 5, LineWeight009 = 9,
        LineWeight013 = 13, LineWeight015 = 15, LineWeight018 = 18, LineWeight020 = 20, LineWeight025 = 25, LineWeight030 = 30,
        LineWeight035 = 35, LineWeight040 = 40, LineWeight050 = 50, LineWeight053 = 53, LineWeight060 = 60, LineWeight070 = 70,
        LineWeight080 = 80, LineWeight090 = 90, LineWeight100 = 100, LineWeight106 = 106, LineWeight120 = 120, LineWeight140 = 140,
        LineWeight158 = 158, LineWeight200 = 200, LineWeight211 = 211
    }
    public enum DxfCode { Invalid = -9999, Start = 0, Text = 1, BlockName = 2, ShapeName = 2, AttributeTag = 2, Handle = 5, LinetypeName = 6, TextStyleName = 7, LayerName = 8, Color = 62 }

    /// <summary>The error the host raises (eKeyNotFound, eWasErased, eNotApplicable ...); the code catches System.Exception.</summary>
    public sealed class GscadException : System.Exception
    {
        /// <summary>
        /// Only the status name is carried, as the message; unlike the host's exception there is no
        /// ErrorStatus value to compare.
        /// </summary>
        public GscadException(string status) : base(status) { }
    }

    internal sealed class Slot
    {
        internal long Handle;
        internal Database Db;
        internal DBObject Obj;
    }

    public struct ObjectId : IEquatable<ObjectId>
    {
        internal readonly Slot slot;
        internal ObjectId(Slot s) { slot = s; }
        public static ObjectId Null => default(ObjectId);
        public bool IsNull => slot == null;
        public bool IsValid => slot != null && slot.Obj != null;
        public bool IsErased => slot?.Obj == null || slot.Obj.IsErased;
        public Database Database => slot?.Db;
        public Handle Handle => new Handle(slot?.Handle ?? 0);
        public RXClass ObjectClass => slot?.Obj?.GetRXClass();
        public DBObject GetObject(OpenMode mode) => GetObject(mode, false);
        public DBObject GetObject(OpenMode mode, bool openErased) => GetObject(mode, openErased, false);
        /// <summary>
        /// Opens straight from the database, with or without a transaction, and ignores
        /// forceOpenOnLockedLayer, so a locked layer never blocks opening for write as it would in
        /// the host.
        /// </summary>
        public DBObject GetObject(OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            if (slot == null) throw new GscadException("eNullObjectId");
            return slot.Db.Open(this, mode, openErased);
        }
        public bool Equals(ObjectId o) => ReferenceEquals(slot, o.slot);
        public override bool Equals(object o) => o is ObjectId id && Equals(id);
        public override int GetHashCode() => slot == null ? 0 : RuntimeHelpers.GetHashCode(slot);
        public static bool operator ==(ObjectId a, ObjectId b) => a.Equals(b);
        public static bool operator !=(ObjectId a, ObjectId b) => !a.Equals(b);
        public override string ToString() => "(" + (slot?.Handle ?? 0) + ")";
    }

    public struct Handle
    {
        public long Value { get; }
        public Handle(long v) { Value = v; }
        public override string ToString() => Value.ToString("X");
    }

    public class ObjectIdCollection : List<ObjectId>
    {
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) : base(ids) { }
    }

    public class DBObjectCollection : List<DBObject>, IDisposable
    {
        public void Dispose() { }
    }

    public class DoubleCollection : List<double>
    {
        public DoubleCollection() { }
        public DoubleCollection(int capacity) : base(Math.Max(0, capacity)) { }
        public DoubleCollection(double[] values) : base(values) { }
    }

    public struct TypedValue
    {
        public short TypeCode { get; }
        public object Value { get; }
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public TypedValue(int typeCode) : this(typeCode, null) { }
        public override string ToString() => "(" + TypeCode + "," + Value + ")";
    }

    public static class HostApplicationServices
    {
        private static Database working;
        public static Database WorkingDatabase
        {
            get => working ?? ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database;
            set => working = value;
        }
    }

    [ArxName("AcDbObject")]
    public abstract class DBObject : GraphicsInterface.Drawable
    {
        internal Slot slot;
        public ObjectId ObjectId => new ObjectId(slot);
        public ObjectId Id => ObjectId;
        public ObjectId OwnerId { get; internal set; }
        public Database Database => slot?.Db;
        public bool IsErased { get; private set; }
        public bool IsNewObject => slot == null;
        /// <summary>
        /// Always true, whatever mode the object was opened in, where the host reports the actual
        /// open state.
        /// </summary>
        public bool IsWriteEnabled => true;
        public bool IsReadEnabled => true;
        public Handle Handle => new Handle(slot?.Handle ?? 0);

        public void UpgradeOpen() => Database?.NoteWrite(this);
        public void DowngradeOpen() { }
        public void Erase() => Erase(true);
        public void Erase(bool erasing)
        {
            if (slot == null) throw new GscadException("eNotInDatabase");
            Database.NoteWrite(this);
            IsErased = erasing;
        }

        /// <summary>Deep copy that is not in any database (no id, no owner).</summary>
        public virtual object Clone()
        {
            var c = (DBObject)MemberwiseClone();
            c.slot = null; c.OwnerId = ObjectId.Null; c.IsErased = false;
            c.CopyLists(true);
            return c;
        }

        /// <summary>Gives the copy its own lists (and, for a clone, own sub-objects).</summary>
        internal virtual void CopyLists(bool clone) { }

        internal DBObject Snapshot()
        {
            var c = (DBObject)MemberwiseClone();
            c.CopyLists(false);
            return c;
        }

        internal void RestoreFrom(DBObject snap)
        {
            for (var t = GetType(); t != null && t != typeof(object); t = t.BaseType)
                foreach (var f in t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                    f.SetValue(this, f.GetValue(snap));
        }

        /// <summary>Objects that belong to this one and live in the database with it (vertices, attributes).</summary>
        internal virtual IEnumerable<DBObject> SubObjects() => Enumerable.Empty<DBObject>();
    }

    public sealed class TransactionManager
    {
        private readonly Database db;
        internal readonly List<Transaction> Stack = new List<Transaction>();
        internal TransactionManager(Database db) { this.db = db; }
        public Transaction StartTransaction() { var t = new Transaction(db); Stack.Add(t); return t; }
        /// <summary>
        /// No separate open-close transaction exists: this returns an ordinary transaction on the
        /// same stack, with the same undo on abort.
        /// </summary>
        public Transaction StartOpenCloseTransaction() => StartTransaction();
        public Transaction TopTransaction => Stack.Count == 0 ? null : Stack[Stack.Count - 1];
        public int NumberOfActiveTransactions => Stack.Count;
        public DBObject GetObject(ObjectId id, OpenMode mode) => id.GetObject(mode);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => id.GetObject(mode, openErased);
    }

    public class Transaction : IDisposable
    {
        private readonly Database db;
        internal readonly Dictionary<DBObject, DBObject> Snapshots = new Dictionary<DBObject, DBObject>(ReferenceComparer.Instance);
        internal readonly List<DBObject> Added = new List<DBObject>();
        private bool ended;
        internal Transaction(Database db) { this.db = db; }
        public TransactionManager TransactionManager => db.TransactionManager;

        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => id.GetObject(mode, openErased);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer) => id.GetObject(mode, openErased);
        /// <summary>
        /// Objects are already noted when appended or set, so add true does nothing here, and add
        /// false erases an object already in a database.
        /// </summary>
        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (!add && obj.slot != null) obj.Erase();
        }

        internal void Note(DBObject o)
        {
            if (!Snapshots.ContainsKey(o) && !Added.Contains(o)) Snapshots[o] = o.Snapshot();
        }

        public void Commit()
        {
            if (ended) throw new GscadException("eInvalidTransaction");
            EndInner();
            var stack = db.TransactionManager.Stack;
            stack.Remove(this);
            ended = true;
            var parent = stack.Count == 0 ? null : stack[stack.Count - 1];
            if (parent == null) return;
            foreach (var kv in Snapshots)
                if (!parent.Snapshots.ContainsKey(kv.Key) && !parent.Added.Contains(kv.Key)) parent.Snapshots[kv.Key] = kv.Value;
            parent.Added.AddRange(Added);
        }

        public void Abort()
        {
            if (ended) return;
            EndInner();
            foreach (var kv in Snapshots) kv.Key.RestoreFrom(kv.Value);
            for (int k = Added.Count - 1; k >= 0; k--) db.Unregister(Added[k]);
            db.TransactionManager.Stack.Remove(this);
            ended = true;
        }

        private void EndInner()
        {
            var stack = db.TransactionManager.Stack;
            int i = stack.IndexOf(this);
            for (int k = stack.Count - 1; k > i && i >= 0; k--) stack[k].Abort();
        }

        public void Dispose() { if (!ended) Abort(); }

        private sealed class ReferenceComparer : IEqualityComparer<DBObject>
        {
            public static readonly ReferenceComparer Instance = new ReferenceComparer();
            public bool Equals(DBObject a, DBObject b) => ReferenceEquals(a, b);
            public int GetHashCode(DBObject o) => RuntimeHelpers.GetHashCode(o);
        }
    }

    public sealed partial class Database : IDisposable
    {
        private long nextHandle = 1;
        internal readonly List<Slot> Slots = new List<Slot>();
        public TransactionManager TransactionManager { get; }
        public ObjectId BlockTableId { get; private set; }
        public ObjectId LayerTableId { get; private set; }
        public ObjectId NamedObjectsDictionaryId { get; private set; }
        public ObjectId LayoutDictionaryId { get; private set; }
        public ObjectId CurrentSpaceId => ModelSpaceId;
        internal ObjectId ModelSpaceId, PaperSpaceId;
        public string Filename { get; internal set; } = "";
        public string OriginalFileName { get; internal set; } = "";
        public string Clayer { get; set; } = "0";

        public Database() : this(true, false) { }

        /// <summary>
        /// Both arguments are ignored: every database, even one made for reading a file, starts
        /// with layer 0, model and paper space and the Model and Layout1 layouts, and has no
        /// linetype, text style or other tables.
        /// </summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            NamedObjectsDictionaryId = Register(new DBDictionary(), ObjectId.Null);
            BlockTableId = Register(new BlockTable(), ObjectId.Null);
            LayerTableId = Register(new LayerTable(), ObjectId.Null);
            var nod = (DBDictionary)NamedObjectsDictionaryId.slot.Obj;
            LayoutDictionaryId = nod.SetAt("ACAD_LAYOUT", new DBDictionary());
            ((LayerTable)LayerTableId.slot.Obj).Add(new LayerTableRecord { Name = "0" });
            var bt = (BlockTable)BlockTableId.slot.Obj;
            ModelSpaceId = bt.Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            PaperSpaceId = bt.Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
            var layouts = (DBDictionary)LayoutDictionaryId.slot.Obj;
            layouts.SetAt("Model", new Layout { LayoutName = "Model", BlockTableRecordId = ModelSpaceId });
            layouts.SetAt("Layout1", new Layout { LayoutName = "Layout1", BlockTableRecordId = PaperSpaceId, TabOrder = 1 });
        }

        /// <summary>Gives an object (and its sub-objects) an id in this database; noted as added in the top transaction.</summary>
        internal ObjectId Register(DBObject o, ObjectId owner)
        {
            if (o.slot != null) throw new GscadException("eAlreadyInDb");
            var s = new Slot { Handle = nextHandle++, Db = this, Obj = o };
            Slots.Add(s);
            o.slot = s;
            o.OwnerId = owner;
            TransactionManager.TopTransaction?.Added.Add(o);
            foreach (var sub in o.SubObjects()) if (sub.slot == null) Register(sub, o.ObjectId);
            return o.ObjectId;
        }

        internal void Unregister(DBObject o)
        {
            if (o.slot == null) return;
            Slots.Remove(o.slot);
            // Taking back the last handle lets a later object reuse it after an abort, where the
            // host's handle seed only grows.
            if (o.slot.Handle == nextHandle - 1) nextHandle--;
            o.slot.Obj = null;
        }

        internal void NoteWrite(DBObject o) => TransactionManager.TopTransaction?.Note(o);

        internal DBObject Open(ObjectId id, OpenMode mode, bool openErased)
        {
            var o = id.slot.Obj;
            if (o == null) throw new GscadException("eWasErased");
            if (o.IsErased && !openErased) throw new GscadException("eWasErased");
            if (mode == OpenMode.ForWrite) NoteWrite(o);
            return o;
        }

        internal T Get<T>(ObjectId id) where T : DBObject => (T)id.slot?.Obj;
        internal BlockTableRecord ModelSpace => Get<BlockTableRecord>(ModelSpaceId);

        private Extents3d? ModelExtents()
        {
            Extents3d? e = null;
            foreach (var id in ModelSpace)
            {
                Extents3d x;
                try { x = Get<Entity>(id).GeometricExtents; } catch (GscadException) { continue; } catch (InvalidOperationException) { continue; }
                if (e == null) e = x; else { var y = e.Value; y.AddExtents(x); e = y; }
            }
            return e;
        }
        /// <summary>
        /// Computed from the model space entities on each read rather than stored; when no entity
        /// gives extents, the values are the 1e20 and -1e20 sentinels.
        /// </summary>
        public Point3d Extmin => ModelExtents()?.MinPoint ?? new Point3d(1e20, 1e20, 1e20);
        public Point3d Extmax => ModelExtents()?.MaxPoint ?? new Point3d(-1e20, -1e20, -1e20);
        /// <summary>
        /// Does nothing, since Extmin and Extmax are always computed on the fly.
        /// </summary>
        public void UpdateExt(bool bBestFit) { }

        /// <summary>Binding copies an xref's drawing (a DXF file at its path) into the block and drops the xref flag.</summary>
        public void BindXrefs(ObjectIdCollection xrefIds, bool insertBind)
        {
            // insertBind is ignored, the xref file is read as DXF, and only its model space
            // entities are copied; its layers, styles and blocks are not merged in.
            foreach (ObjectId id in xrefIds)
            {
                var btr = Get<BlockTableRecord>(id);
                if (btr == null || !btr.IsFromExternalReference) continue;
                NoteWrite(btr);
                if (btr.XrefStatus == XrefStatus.Resolved)
                {
                    using (var x = new Database(false, true))
                    {
                        x.DxfIn(btr.PathName, null);
                        foreach (var eid in x.ModelSpace) btr.AppendEntity((Entity)x.Get<Entity>(eid).Clone());
                    }
                }
                btr.IsFromExternalReference = false;
                btr.PathName = "";
            }
        }

        /// <summary>Detaching erases the xref's block and every reference to it.</summary>
        public void DetachXref(ObjectId xrefId)
        {
            var btr = Get<BlockTableRecord>(xrefId);
            if (btr == null || !btr.IsFromExternalReference) throw new GscadException("eNotAnXref");
            foreach (var s in Slots.ToList())
                if (s.Obj is BlockReference br && !br.IsErased && br.BlockTableRecord == xrefId) br.Erase();
            btr.Erase();
        }

        public void Dispose() { }
    }

    public class DBDictionaryEntry
    {
        public string Key { get; }
        public ObjectId Value { get; }
        public DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
    }

    [ArxName("AcDbDictionary", "DICTIONARY")]
    public class DBDictionary : DBObject, IEnumerable<DBDictionaryEntry>
    {
        private List<DBDictionaryEntry> entries = new List<DBDictionaryEntry>();
        internal override void CopyLists(bool clone) { entries = clone ? new List<DBDictionaryEntry>() : new List<DBDictionaryEntry>(entries); }
        private IEnumerable<DBDictionaryEntry> Live => entries.Where(e => e.Value.IsValid && !e.Value.IsErased);
        public int Count => Live.Count();
        public bool Contains(string key) => Live.Any(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase));
        public ObjectId GetAt(string key) => Live.FirstOrDefault(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase))?.Value ?? throw new GscadException("eKeyNotFound");
        public ObjectId SetAt(string key, DBObject value)
        {
            if (Database == null) throw new GscadException("eNoDatabase");
            Database.NoteWrite(this);
            entries.RemoveAll(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase));
            var id = value.slot == null ? Database.Register(value, ObjectId) : value.ObjectId;
            entries.Add(new DBDictionaryEntry(key, id));
            return id;
        }
        /// <summary>
        /// Returns nothing and silently ignores a missing key, where the host's Remove returns the
        /// removed entry's id.
        /// </summary>
        public void Remove(string key)
        {
            Database?.NoteWrite(this);
            entries.RemoveAll(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase));
        }
        public IEnumerator<DBDictionaryEntry> GetEnumerator() => Live.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    [ArxName("AcDbLayout", "LAYOUT")]
    public class Layout : DBObject
    {
        public string LayoutName { get; set; }
        public ObjectId BlockTableRecordId { get; set; }
        public int TabOrder { get; set; }
        public bool ModelType => LayoutName == "Model";
    }

    public abstract class SymbolTableRecord : DBObject
    {
        private string name = "";
        public string Name { get => name; set { Database?.NoteWrite(this); name = value; } }
    }

    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal List<ObjectId> Ids = new List<ObjectId>();
        internal override void CopyLists(bool clone) { Ids = clone ? new List<ObjectId>() : new List<ObjectId>(Ids); }
        private IEnumerable<ObjectId> Live => Ids.Where(i => i.IsValid && !i.IsErased);
        private ObjectId Find(string name) => Live.FirstOrDefault(i => string.Equals(((SymbolTableRecord)i.slot.Obj).Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Has(string name) => !Find(name).IsNull;
        public bool Has(ObjectId id) => Live.Contains(id);
        public ObjectId this[string name] { get { var id = Find(name); if (id.IsNull) throw new GscadException("eKeyNotFound"); return id; } }
        public ObjectId Add(SymbolTableRecord record)
        {
            if (Database == null) throw new GscadException("eNoDatabase");
            if (string.IsNullOrEmpty(record.Name) || Has(record.Name)) throw new GscadException("eDuplicateRecordName");
            Database.NoteWrite(this);
            var id = Database.Register(record, ObjectId);
            Ids.Add(id);
            return id;
        }
        public IEnumerator<ObjectId> GetEnumerator() => Live.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    [ArxName("AcDbBlockTable")]
    public class BlockTable : SymbolTable { }
    [ArxName("AcDbLayerTable")]
    public class LayerTable : SymbolTable { }

    [ArxName("AcDbLayerTableRecord", "LAYER")]
    public class LayerTableRecord : SymbolTableRecord
    {
        public Colors.Color Color { get; set; } = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7);
        public LineWeight LineWeight { get; set; } = LineWeight.ByLineWeightDefault;
        public bool IsFrozen { get; set; }
        public bool IsLocked { get; set; }
        public bool IsOff { get; set; }
        public bool IsPlottable { get; set; } = true;
        public string Linetype { get; set; } = "Continuous";
        public bool IsDependent => Name.Contains("|");
    }

    [ArxName("AcDbBlockTableRecord", "BLOCK_RECORD")]
    public class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";
        internal List<ObjectId> Ids = new List<ObjectId>();
        internal override void CopyLists(bool clone) { Ids = clone ? new List<ObjectId>() : new List<ObjectId>(Ids); }
        public Point3d Origin { get; set; }
        public string Comments { get; set; } = "";
        public bool IsFromExternalReference { get; set; }
        public string PathName { get; set; } = "";
        public bool IsLayout => Name.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) || Name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase);
        /// <summary>
        /// True for every name that starts with an asterisk, so *Model_Space and *Paper_Space count
        /// as anonymous here; the host keeps layouts apart from anonymous blocks.
        /// </summary>
        public bool IsAnonymous => Name.StartsWith("*");
        /// <summary>
        /// Worked out from whether the file exists at each read and never Unloaded, Unreferenced or
        /// Unresolved, where the host keeps the status from its last resolve.
        /// </summary>
        public XrefStatus XrefStatus => !IsFromExternalReference ? XrefStatus.NotAnXref : File.Exists(PathName) ? XrefStatus.Resolved : XrefStatus.FileNotFound;
        internal IEnumerable<Entity> Entities => Ids.Where(i => i.IsValid && !i.IsErased).Select(i => (Entity)i.slot.Obj);
        public bool HasAttributeDefinitions => Entities.Any(e => e is AttributeDefinition);
        public ObjectId AppendEntity(Entity entity)
        {
            if (Database == null) throw new GscadException("eNoDatabase");
            Database.NoteWrite(this);
            var id = Database.Register(entity, ObjectId);
            Ids.Add(id);
            return id;
        }
        /// <summary>
        /// Both flags are ignored: the scan returns only unerased references whose block is this
        /// record, none nested through other blocks.
        /// </summary>
        public ObjectIdCollection GetBlockReferenceIds(bool directOnly, bool forceValidity)
            => new ObjectIdCollection(Database.Slots.Where(s => s.Obj is BlockReference b && !b.IsErased && b.BlockTableRecord == ObjectId).Select(s => new ObjectId(s)).ToArray());
        public IEnumerator<ObjectId> GetEnumerator() => Ids.Where(i => i.IsValid && !i.IsErased).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
