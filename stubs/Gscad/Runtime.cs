// Stands in for GstarCAD's .NET API (Gssoft.Gscad.Runtime, .Colors, .GraphicsInterface, .Windows):
// ARX class descriptors, the command attribute, colours.
using System;
using System.Collections.Generic;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("GscadHost")]

namespace Gssoft.Gscad.Runtime
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        public string GlobalName { get; }
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
    }

    /// <summary>Class descriptor: one per CLR type, named with the ARX class name (AcDbPolyline etc.).</summary>
    public sealed class RXClass
    {
        private static readonly Dictionary<Type, RXClass> all = new Dictionary<Type, RXClass>();
        public string Name { get; }
        public string DxfName { get; }
        public RXClass MyParent => Type.BaseType != null && typeof(RXObject).IsAssignableFrom(Type.BaseType) ? Get(Type.BaseType) : null;
        internal Type Type { get; }
        private RXClass(Type t, string name, string dxf) { Type = t; Name = name; DxfName = dxf; }
        internal static RXClass Get(Type t)
        {
            lock (all)
            {
                if (!all.TryGetValue(t, out var c))
                {
                    var a = (ArxNameAttribute)Attribute.GetCustomAttribute(t, typeof(ArxNameAttribute), false);
                    all[t] = c = new RXClass(t, a?.Name ?? t.Name, a?.Dxf ?? "");
                }
                return c;
            }
        }
        public static bool operator ==(RXClass a, RXClass b) => ReferenceEquals(a, b);
        public static bool operator !=(RXClass a, RXClass b) => !ReferenceEquals(a, b);
        public override bool Equals(object o) => ReferenceEquals(this, o);
        public override int GetHashCode() => Type.GetHashCode();
        public bool IsDerivedFrom(RXClass other) => other != null && other.Type.IsAssignableFrom(Type);
        public override string ToString() => Name;
    }

    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    internal sealed class ArxNameAttribute : Attribute
    {
        public string Name, Dxf;
        public ArxNameAttribute(string name, string dxf = "") { Name = name; Dxf = dxf; }
    }

    public abstract class RXObject : IDisposable
    {
        public static RXClass GetClass(Type type) => RXClass.Get(type);
        public RXClass GetRXClass() => RXClass.Get(GetType());
        public bool IsDisposed { get; private set; }
        /// <summary>Disposing an object that lives in a drawing only closes it; a new one (not in a drawing) is gone.</summary>
        public void Dispose() { if (!(this is DatabaseServices.DBObject o) || o.IsNewObject) IsDisposed = true; }
    }
}

namespace Gssoft.Gscad.GraphicsInterface
{
    public abstract class Drawable : Runtime.RXObject { }
}

namespace Gssoft.Gscad.Windows
{
    /// <summary>A named dockable window of the host; the stand-in only keeps its title.</summary>
    public class PaletteSet
    {
        public string Name { get; set; }
        public bool Visible { get; set; }
        public PaletteSet(string name) { Name = name; }
    }
}

namespace Gssoft.Gscad.Colors
{
    public enum ColorMethod : byte { ByLayer = 0xC0, ByBlock = 0xC1, ByColor = 0xC2, ByAci = 0xC3, Foreground = 0xC7, None = 0xC8 }

    public sealed class Color
    {
        public ColorMethod ColorMethod { get; }
        public short ColorIndex { get; }
        private Color(ColorMethod m, short i) { ColorMethod = m; ColorIndex = i; }
        public static Color FromColorIndex(ColorMethod method, short index)
            => new Color(method, method == ColorMethod.ByLayer ? (short)256 : method == ColorMethod.ByBlock ? (short)0 : index);
        public bool IsByLayer => ColorMethod == ColorMethod.ByLayer;
        internal short Aci => ColorMethod == ColorMethod.ByLayer ? (short)256 : ColorMethod == ColorMethod.ByBlock ? (short)0 : ColorIndex;
        internal static Color FromAci(int aci) => aci == 256 ? FromColorIndex(ColorMethod.ByLayer, 256) : aci == 0 ? FromColorIndex(ColorMethod.ByBlock, 0) : FromColorIndex(ColorMethod.ByAci, (short)aci);
        public override bool Equals(object o) => o is Color c && c.ColorMethod == ColorMethod && c.ColorIndex == ColorIndex;
        public override int GetHashCode() => ColorIndex;
        public override string ToString() => ColorMethod == ColorMethod.ByLayer ? "BYLAYER" : ColorMethod == ColorMethod.ByBlock ? "BYBLOCK" : ColorIndex.ToString();
    }
}
