// Stands in for GstarCAD's .NET API (Gssoft.Gscad.DatabaseServices): the entity classes the code uses,
// with their geometry (extents, transforms, explode, polyline bulges, areas and lengths).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Gssoft.Gscad.Colors;
using Gssoft.Gscad.Geometry;
using Gssoft.Gscad.Runtime;

namespace Gssoft.Gscad.DatabaseServices
{
    /// <summary>
    /// Imitates GstarCAD's DatabaseServices entity classes with simple plane geometry: each entity
    /// reports extent points, a pick distance and a transform, and curves share a sampled path that
    /// their extents and picks reuse. Lightweight polylines keep vertices with bulges and widths,
    /// heavy polylines keep vertex objects enumerated by id, and block references take their
    /// placement from the block's origin, position, rotation and scale. Setters that change stored
    /// data note the write with the owning database before changing it. Many members are simplified
    /// or fixed values, so their results can differ from the real library's.
    /// </summary>
    public enum SegmentType { Line = 0, Arc = 1, Coincident = 2, Point = 3, Empty = 4 }
    public enum Poly2dType { SimplePoly = 0, FitCurvePoly = 1, QuadSplinePoly = 2, CubicSplinePoly = 3 }
    public enum Poly3dType { SimplePoly = 0, QuadSplinePoly = 1, CubicSplinePoly = 2 }
    public enum Vertex2dType { SimpleVertex = 0, SplineCtlVertex = 1, SplineFitVertex = 2, CurveFitVertex = 3 }
    public enum HatchLoopTypes { Default = 0, External = 1, Polyline = 2, Derived = 4, Textbox = 8, Outermost = 16 }
    public enum HatchPatternType { UserDefined = 0, PreDefined = 1, CustomDefined = 2 }
    public enum TextHorizontalMode { TextLeft = 0, TextCenter = 1, TextRight = 2, TextAlign = 3, TextMid = 4, TextFit = 5 }
    public enum TextVerticalMode { TextBase = 0, TextBottom = 1, TextVerticalMid = 2, TextTop = 3 }
    public enum AttachmentPoint { TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6, BottomLeft = 7, BottomCenter = 8, BottomRight = 9 }

    [ArxName("AcDbEntity")]
    public abstract class Entity : DBObject
    {
        private string layer = "0";
        public string Layer
        {
            get => layer;
            set { Database?.NoteWrite(this); layer = value; }
        }
        public ObjectId LayerId => Database != null && ((LayerTable)Database.LayerTableId.slot.Obj).Has(layer) ? ((LayerTable)Database.LayerTableId.slot.Obj)[layer] : ObjectId.Null;
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        public int ColorIndex { get => Color.Aci; set => Color = Color.FromAci(value); }
        public string Linetype { get; set; } = "ByLayer";
        public double LinetypeScale { get; set; } = 1.0;
        public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;
        public bool Visible { get; set; } = true;
        public ObjectId BlockId => OwnerId;
        public GraphicsInterface.Drawable Drawable => this;
        /// <summary>
        /// In this stub only the layer is set from the database's current layer, unlike the
        /// library, which also applies the current color, linetype, linetype scale, lineweight and
        /// other database defaults.
        /// </summary>
        public void SetDatabaseDefaults() { layer = HostApplicationServices.WorkingDatabase?.Clayer ?? "0"; }
        public void SetDatabaseDefaults(Database db) { layer = db?.Clayer ?? "0"; }

        public virtual Extents3d GeometricExtents => Extents3d.Of(ExtentPoints());
        internal abstract IEnumerable<Point3d> ExtentPoints();
        public virtual void TransformBy(Matrix3d m) => throw new GscadException("eNotApplicable");
        public Entity GetTransformedCopy(Matrix3d m) { var c = (Entity)Clone(); c.TransformBy(m); return c; }
        public virtual void Explode(DBObjectCollection entitySet) => throw new GscadException("eNotApplicable");
        /// <summary>Distance from a picked point (XY), for the Editor's entity pick.</summary>
        internal virtual double PickDistance(Point3d p) => ExtentPoints().Min(q => Geo.Dist(p, q));
        protected void Touch() => Database?.NoteWrite(this);
    }

    /// <summary>Plane geometry helpers for the stand-in.</summary>
    internal static class Geo
    {
        public static double Dist(Point3d a, Point3d b) => Math.Sqrt((a.X - b.X) * (a.X - b.X) + (a.Y - b.Y) * (a.Y - b.Y));
        public static double SegDist(Point3d p, Point3d a, Point3d b)
        {
            double dx = b.X - a.X, dy = b.Y - a.Y, l = dx * dx + dy * dy;
            double t = l == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / l));
            return Dist(p, new Point3d(a.X + t * dx, a.Y + t * dy, 0));
        }
        public static double Norm(double a) { a %= 2 * Math.PI; return a < 0 ? a + 2 * Math.PI : a; }
        /// <summary>Arc of a bulge segment: center, radius, included angle (signed, ccw positive).</summary>
        public static (Point3d c, double r, double theta) Bulge(Point2d p1, Point2d p2, double b, double z)
        {
            double dx = p2.X - p1.X, dy = p2.Y - p1.Y, c = Math.Sqrt(dx * dx + dy * dy);
            double k = (1 - b * b) / (4 * b);
            return (new Point3d((p1.X + p2.X) / 2 - dy * k, (p1.Y + p2.Y) / 2 + dx * k, z), c * (1 + b * b) / (4 * Math.Abs(b)), 4 * Math.Atan(b));
        }
        /// <summary>Points on an arc from a start angle through a signed sweep (for extents and picks).</summary>
        public static IEnumerable<Point3d> ArcPoints(Point3d c, double r, double start, double sweep, int n = 32)
        {
            for (int i = 0; i <= n; i++) { double a = start + sweep * i / n; yield return new Point3d(c.X + r * Math.Cos(a), c.Y + r * Math.Sin(a), c.Z); }
        }
        public static double PolyDist(Point3d p, IList<Point3d> pts) { double d = double.MaxValue; for (int i = 1; i < pts.Count; i++) d = Math.Min(d, SegDist(p, pts[i - 1], pts[i])); return pts.Count == 1 ? Dist(p, pts[0]) : d; }
    }

    [ArxName("AcDbCurve")]
    public abstract class Curve : Entity
    {
        public virtual Point3d StartPoint { get => Path().First(); set => throw new GscadException("eNotApplicable"); }
        public virtual Point3d EndPoint { get => Path().Last(); set => throw new GscadException("eNotApplicable"); }
        public virtual double Area => 0;
        public virtual bool Closed { get; set; }
        public virtual bool IsPlanar => true;
        internal abstract IEnumerable<Point3d> Path();
        internal override IEnumerable<Point3d> ExtentPoints() => Path();
        internal override double PickDistance(Point3d p) => Geo.PolyDist(p, Path().ToList());
    }

    [ArxName("AcDbLine", "LINE")]
    public class Line : Curve
    {
        private Point3d s, e;
        public Line() { }
        public Line(Point3d start, Point3d end) { s = start; e = end; }
        public override Point3d StartPoint { get => s; set { Touch(); s = value; } }
        public override Point3d EndPoint { get => e; set { Touch(); e = value; } }
        public double Length => s.DistanceTo(e);
        public Vector3d Delta => e - s;
        public double Angle => Geo.Norm(Math.Atan2(e.Y - s.Y, e.X - s.X));
        internal override IEnumerable<Point3d> Path() { yield return s; yield return e; }
        public override void TransformBy(Matrix3d m) { Touch(); s = m.Apply(s); e = m.Apply(e); }
    }

    [ArxName("AcDbArc", "ARC")]
    public class Arc : Curve
    {
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public double StartAngle { get; set; }
        public double EndAngle { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public Arc() { }
        public Arc(Point3d center, double radius, double startAngle, double endAngle) { Center = center; Radius = radius; StartAngle = startAngle; EndAngle = endAngle; }
        public Arc(Point3d center, Vector3d normal, double radius, double startAngle, double endAngle) : this(center, radius, startAngle, endAngle) { Normal = normal; }
        internal double Sweep { get { var s = Geo.Norm(EndAngle - StartAngle); return s == 0 ? 2 * Math.PI : s; } }
        public double TotalAngle => Sweep;
        public double Length => Radius * Sweep;
        /// <summary>
        /// The start and end points are computed in the XY plane of the center whatever Normal
        /// holds, unlike the library, which places them in the arc's own plane; Path and
        /// TransformBy here also ignore Normal.
        /// </summary>
        public override Point3d StartPoint { get => new Point3d(Center.X + Radius * Math.Cos(StartAngle), Center.Y + Radius * Math.Sin(StartAngle), Center.Z); }
        public override Point3d EndPoint { get => new Point3d(Center.X + Radius * Math.Cos(EndAngle), Center.Y + Radius * Math.Sin(EndAngle), Center.Z); }
        public override double Area => Radius * Radius / 2 * (Sweep - Math.Sin(Sweep));
        internal override IEnumerable<Point3d> Path() => Geo.ArcPoints(Center, Radius, StartAngle, Sweep, 64);
        public override void TransformBy(Matrix3d m)
        {
            Touch(); double rot = m.RotationXY;
            Center = m.Apply(Center); Radius *= m.ScaleXY;
            if (m.Mirrors) { var s = StartAngle; StartAngle = Geo.Norm(-EndAngle + rot); EndAngle = Geo.Norm(-s + rot); }
            else { StartAngle = Geo.Norm(StartAngle + rot); EndAngle = Geo.Norm(EndAngle + rot); }
        }
    }

    [ArxName("AcDbCircle", "CIRCLE")]
    public class Circle : Curve
    {
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public Circle() { }
        public Circle(Point3d center, Vector3d normal, double radius) { Center = center; Normal = normal; Radius = radius; }
        public double Diameter => 2 * Radius;
        public double Circumference => 2 * Math.PI * Radius;
        public override double Area => Math.PI * Radius * Radius;
        public override bool Closed { get => true; set { } }
        internal override IEnumerable<Point3d> Path() => Geo.ArcPoints(Center, Radius, 0, 2 * Math.PI, 64);
        public override void TransformBy(Matrix3d m) { Touch(); Center = m.Apply(Center); Radius *= m.ScaleXY; }
    }

    /// <summary>Lightweight polyline with bulges and widths.</summary>
    [ArxName("AcDbPolyline", "LWPOLYLINE")]
    public class Polyline : Curve
    {
        internal struct V { public Point2d P; public double B, W0, W1; }
        internal List<V> Vs = new List<V>();
        private bool closed;
        internal override void CopyLists(bool clone) { Vs = new List<V>(Vs); }
        public Polyline() { }
        public Polyline(int vertices) { Vs.Capacity = vertices; }
        public int NumberOfVertices => Vs.Count;
        public override bool Closed { get => closed; set { Touch(); closed = value; } }
        public double Elevation { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public double Thickness { get; set; }
        public double ConstantWidth
        {
            get => Vs.Count > 0 && Vs.All(v => v.W0 == Vs[0].W0 && v.W1 == Vs[0].W0) ? Vs[0].W0 : 0;
            set { Touch(); for (int i = 0; i < Vs.Count; i++) Vs[i] = new V { P = Vs[i].P, B = Vs[i].B, W0 = value, W1 = value }; }
        }
        public bool HasBulges => Vs.Any(v => v.B != 0);
        public bool IsOnlyLines => !HasBulges;
        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        {
            Touch(); Vs.Insert(index, new V { P = pt, B = bulge, W0 = startWidth, W1 = endWidth });
        }
        public void RemoveVertexAt(int index) { Touch(); Vs.RemoveAt(index); }
        public Point2d GetPoint2dAt(int i) => Vs[i].P;
        public Point3d GetPoint3dAt(int i) => new Point3d(Vs[i].P.X, Vs[i].P.Y, Elevation);
        public void SetPointAt(int i, Point2d p) { Touch(); var v = Vs[i]; v.P = p; Vs[i] = v; }
        public double GetBulgeAt(int i) => Vs[i].B;
        public void SetBulgeAt(int i, double b) { Touch(); var v = Vs[i]; v.B = b; Vs[i] = v; }
        public double GetStartWidthAt(int i) => Vs[i].W0;
        public double GetEndWidthAt(int i) => Vs[i].W1;
        public void MinimizeMemory() { }
        public void MaximizeMemory() { }
        private int Next(int i) => i + 1 < Vs.Count ? i + 1 : (closed ? 0 : -1);
        public SegmentType GetSegmentType(int i)
        {
            if (Vs.Count == 0) return SegmentType.Empty;
            if (Vs.Count == 1) return SegmentType.Point;
            int j = Next(i);
            if (j < 0) return SegmentType.Point;
            if (Vs[i].P == Vs[j].P) return SegmentType.Coincident;
            return Vs[i].B != 0 ? SegmentType.Arc : SegmentType.Line;
        }
        /// <summary>The arc of a bulge segment; its normal is -Z for a clockwise (negative) bulge.</summary>
        public CircularArc3d GetArcSegmentAt(int i)
        {
            if (GetSegmentType(i) != SegmentType.Arc) throw new GscadException("eNotApplicable");
            int j = Next(i);
            var (c, r, _) = Geo.Bulge(Vs[i].P, Vs[j].P, Vs[i].B, Elevation);
            return new CircularArc3d(c, Vs[i].B > 0 ? Normal : -Normal, r, GetPoint3dAt(i), GetPoint3dAt(j));
        }
        public override Point3d StartPoint { get => Vs.Count == 0 ? Point3d.Origin : GetPoint3dAt(0); }
        /// <summary>A closed polyline ends where it starts.</summary>
        public override Point3d EndPoint { get => Vs.Count == 0 ? Point3d.Origin : GetPoint3dAt(closed ? 0 : Vs.Count - 1); }
        public double Length
        {
            get
            {
                double l = 0;
                for (int i = 0; i < Vs.Count; i++)
                {
                    int j = Next(i); if (j < 0) break;
                    double d = Vs[i].P.GetDistanceTo(Vs[j].P);
                    l += Vs[i].B == 0 || d == 0 ? d : Geo.Bulge(Vs[i].P, Vs[j].P, Vs[i].B, 0) is var a ? a.r * Math.Abs(a.theta) : 0;
                }
                return l;
            }
        }
        /// <summary>Area of the closed shape, arcs included (the shoelace sum plus each bulge's circular segment).</summary>
        public override double Area
        {
            get
            {
                double s = 0;
                for (int i = 0; i < Vs.Count; i++)
                {
                    var p = Vs[i].P; var q = Vs[(i + 1) % Vs.Count].P;
                    s += (p.X * q.Y - q.X * p.Y) / 2;
                    if (Vs[i].B != 0 && (closed || i + 1 < Vs.Count) && p != q)
                    {
                        var (_, r, t) = Geo.Bulge(p, q, Vs[i].B, 0);
                        s += r * r / 2 * (t - Math.Sin(t));
                    }
                }
                return Math.Abs(s);
            }
        }
        internal override IEnumerable<Point3d> Path()
        {
            for (int i = 0; i < Vs.Count; i++)
            {
                yield return GetPoint3dAt(i);
                int j = Next(i);
                if (j >= 0 && GetSegmentType(i) == SegmentType.Arc)
                {
                    var (c, r, t) = Geo.Bulge(Vs[i].P, Vs[j].P, Vs[i].B, Elevation);
                    foreach (var q in Geo.ArcPoints(c, r, Math.Atan2(Vs[i].P.Y - c.Y, Vs[i].P.X - c.X), t, 16)) yield return q;
                }
            }
            if (closed && Vs.Count > 1) yield return GetPoint3dAt(0);
        }
        public override void TransformBy(Matrix3d m)
        {
            Touch(); bool mir = m.Mirrors;
            for (int i = 0; i < Vs.Count; i++)
            {
                var p = m.Apply(GetPoint3dAt(i));
                Vs[i] = new V { P = new Point2d(p.X, p.Y), B = mir ? -Vs[i].B : Vs[i].B, W0 = Vs[i].W0 * m.ScaleXY, W1 = Vs[i].W1 * m.ScaleXY };
            }
            if (Vs.Count > 0) Elevation = m.Apply(new Point3d(0, 0, Elevation)).Z;
        }
        public override void Explode(DBObjectCollection set)
        {
            for (int i = 0; i < Vs.Count; i++)
            {
                int j = Next(i); if (j < 0) break;
                Curve c;
                if (GetSegmentType(i) == SegmentType.Arc)
                {
                    var a = GetArcSegmentAt(i);
                    double sa = Math.Atan2(a.StartPoint.Y - a.Center.Y, a.StartPoint.X - a.Center.X), ea = Math.Atan2(a.EndPoint.Y - a.Center.Y, a.EndPoint.X - a.Center.X);
                    c = Vs[i].B > 0 ? new Arc(a.Center, a.Radius, Geo.Norm(sa), Geo.Norm(ea)) : new Arc(a.Center, a.Radius, Geo.Norm(ea), Geo.Norm(sa));
                }
                else c = new Line(GetPoint3dAt(i), GetPoint3dAt(j));
                CopyProps(c); set.Add(c);
            }
        }
        internal void CopyProps(Entity e) { e.Layer = Layer; e.Color = Color; e.Linetype = Linetype; e.LinetypeScale = LinetypeScale; e.LineWeight = LineWeight; }
    }

    [ArxName("AcDb2dVertex", "VERTEX")]
    public class Vertex2d : Entity
    {
        public Point3d Position { get; set; }
        public double Bulge { get; set; }
        public double StartWidth { get; set; }
        public double EndWidth { get; set; }
        public Vertex2dType VertexType { get; set; }
        public Vertex2d() { }
        /// <summary>
        /// The tangent argument is ignored in this stub, unlike the library, which stores it as the
        /// vertex's tangent.
        /// </summary>
        public Vertex2d(Point3d position, double bulge, double startWidth, double endWidth, double tangent) { Position = position; Bulge = bulge; StartWidth = startWidth; EndWidth = endWidth; }
        internal override IEnumerable<Point3d> ExtentPoints() { yield return Position; }
        public override void TransformBy(Matrix3d m) { Touch(); Position = m.Apply(Position); }
    }

    [ArxName("AcDb3dPolylineVertex", "VERTEX")]
    public class PolylineVertex3d : Entity
    {
        public Point3d Position { get; set; }
        public PolylineVertex3d() { }
        public PolylineVertex3d(Point3d position) { Position = position; }
        internal override IEnumerable<Point3d> ExtentPoints() { yield return Position; }
        public override void TransformBy(Matrix3d m) { Touch(); Position = m.Apply(Position); }
    }

    /// <summary>Heavy polylines: the vertices are objects of their own, enumerated by id.</summary>
    public abstract class HeavyPolyline<TV> : Curve, IEnumerable<ObjectId> where TV : Entity
    {
        internal List<TV> Vertices = new List<TV>();
        internal override void CopyLists(bool clone)
        {
            Vertices = clone ? Vertices.Select(v => { var c = (TV)v.Clone(); return c; }).ToList() : new List<TV>(Vertices);
        }
        internal override IEnumerable<DBObject> SubObjects() => Vertices;
        public ObjectId AppendVertex(TV vertex)
        {
            Touch(); Vertices.Add(vertex);
            return Database == null ? ObjectId.Null : Database.Register(vertex, ObjectId);
        }
        internal abstract Point3d Pos(TV v);
        internal IEnumerable<TV> Live => Vertices.Where(v => !v.IsErased);
        public IEnumerator<ObjectId> GetEnumerator() => Live.Select(v => v.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override IEnumerable<Point3d> Path()
        {
            var p = Live.Select(Pos).ToList();
            if (Closed && p.Count > 1) p.Add(p[0]);
            return p;
        }
        /// <summary>
        /// Length and Area here join the vertices with straight segments, ignoring bulges and fit
        /// or spline curve types, unlike the library, which measures the curve the polyline
        /// actually draws.
        /// </summary>
        public double Length { get { var p = Path().ToList(); double l = 0; for (int i = 1; i < p.Count; i++) l += p[i - 1].DistanceTo(p[i]); return l; } }
        public override double Area
        {
            get { var p = Live.Select(Pos).ToList(); double s = 0; for (int i = 0; i < p.Count; i++) { var q = p[(i + 1) % p.Count]; s += (p[i].X * q.Y - q.X * p[i].Y) / 2; } return Math.Abs(s); }
        }
        public override void TransformBy(Matrix3d m) { Touch(); foreach (var v in Vertices) v.TransformBy(m); }
        public override void Explode(DBObjectCollection set)
        {
            var p = Path().ToList();
            for (int i = 1; i < p.Count; i++) { var l = new Line(p[i - 1], p[i]) { Layer = Layer, Color = Color, Linetype = Linetype }; set.Add(l); }
        }
    }

    [ArxName("AcDb2dPolyline", "POLYLINE")]
    public class Polyline2d : HeavyPolyline<Vertex2d>
    {
        public Poly2dType PolyType { get; set; }
        public double Elevation { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public Polyline2d() { }
        public Polyline2d(Poly2dType type, Point3dCollection vertices, double elevation, bool closed, double startWidth, double endWidth, DoubleCollection bulges)
        {
            PolyType = type; Elevation = elevation; Closed = closed;
            for (int i = 0; i < vertices.Count; i++)
                Vertices.Add(new Vertex2d(vertices[i], bulges != null && i < bulges.Count ? bulges[i] : 0, startWidth, endWidth, 0));
        }
        internal override Point3d Pos(Vertex2d v) => v.Position;
        /// <summary>As the CAD explodes it: with bulges, an arc (counterclockwise) for each bulged segment, as a lightweight polyline.</summary>
        public override void Explode(DBObjectCollection set)
        {
            if (Live.All(v => v.Bulge == 0)) { base.Explode(set); return; }
            var pl = new Polyline { Closed = Closed, Elevation = Live.First().Position.Z, Layer = Layer, Color = Color, Linetype = Linetype };
            foreach (var v in Live) pl.AddVertexAt(pl.NumberOfVertices, new Point2d(v.Position.X, v.Position.Y), v.Bulge, 0, 0);
            pl.Explode(set);
        }
    }

    [ArxName("AcDb3dPolyline", "POLYLINE")]
    public class Polyline3d : HeavyPolyline<PolylineVertex3d>
    {
        public Poly3dType PolyType { get; set; }
        public Polyline3d() { }
        public Polyline3d(Poly3dType type, Point3dCollection vertices, bool closed)
        {
            PolyType = type; Closed = closed;
            foreach (var p in vertices) Vertices.Add(new PolylineVertex3d(p));
        }
        internal override Point3d Pos(PolylineVertex3d v) => v.Position;
    }

    [ArxName("AcDbMline", "MLINE")]
    public class Mline : Entity
    {
        internal List<Point3d> Pts = new List<Point3d>();
        internal override void CopyLists(bool clone) { Pts = new List<Point3d>(Pts); }
        public int NumberOfVertices => Pts.Count;
        public bool IsClosed { get; set; }
        public Point3d VertexAt(int i) => Pts[i];
        public void AppendSegment(Point3d p) { Touch(); Pts.Add(p); }
        /// <summary>
        /// Extents here are the vertices only, without the offsets of the multiline's elements and
        /// its scale, which the library's extents include.
        /// </summary>
        internal override IEnumerable<Point3d> ExtentPoints() => Pts;
        internal override double PickDistance(Point3d p) => Geo.PolyDist(p, Pts);
        public override void TransformBy(Matrix3d m) { Touch(); Pts = Pts.Select(m.Apply).ToList(); }
    }

    [ArxName("AcDbPoint", "POINT")]
    public class DBPoint : Entity
    {
        public Point3d Position { get; set; }
        public DBPoint() { }
        public DBPoint(Point3d position) { Position = position; }
        internal override IEnumerable<Point3d> ExtentPoints() { yield return Position; }
        public override void TransformBy(Matrix3d m) { Touch(); Position = m.Apply(Position); }
    }

    [ArxName("AcDbText", "TEXT")]
    public class DBText : Entity
    {
        public Point3d Position { get; set; }
        public Point3d AlignmentPoint { get; set; }
        public string TextString { get; set; } = "";
        public double Height { get; set; } = 2.5;
        public double Rotation { get; set; }
        public double WidthFactor { get; set; } = 1.0;
        public double Oblique { get; set; }
        public double Thickness { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public TextHorizontalMode HorizontalMode { get; set; }
        public TextVerticalMode VerticalMode { get; set; }
        public ObjectId TextStyleId { get; set; }
        internal string TextStyleName { get; set; } = "Standard";
        public bool IsDefaultAlignment => HorizontalMode == TextHorizontalMode.TextLeft && VerticalMode == TextVerticalMode.TextBase;
        /// <summary>Rough box: 0.8 h per character wide, h high, rotated about the position.</summary>
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            double w = Math.Max(1, TextString.Length) * Height * 0.8 * WidthFactor, c = Math.Cos(Rotation), s = Math.Sin(Rotation);
            var o = IsDefaultAlignment ? Position : AlignmentPoint;
            double dx = HorizontalMode == TextHorizontalMode.TextCenter || HorizontalMode == TextHorizontalMode.TextMid ? -w / 2 : HorizontalMode == TextHorizontalMode.TextRight ? -w : 0;
            double dy = VerticalMode == TextVerticalMode.TextVerticalMid || HorizontalMode == TextHorizontalMode.TextMid ? -Height / 2 : VerticalMode == TextVerticalMode.TextTop ? -Height : 0;
            foreach (var (x, y) in new[] { (dx, dy), (dx + w, dy), (dx + w, dy + Height), (dx, dy + Height) })
                yield return new Point3d(o.X + x * c - y * s, o.Y + x * s + y * c, o.Z);
        }
        internal override double PickDistance(Point3d p)
        {
            var e = GeometricExtents;
            return p.X >= e.MinPoint.X && p.X <= e.MaxPoint.X && p.Y >= e.MinPoint.Y && p.Y <= e.MaxPoint.Y ? 0 : base.PickDistance(p);
        }
        public override void TransformBy(Matrix3d m)
        {
            Touch(); Position = m.Apply(Position); AlignmentPoint = m.Apply(AlignmentPoint);
            Height *= m.ScaleXY; Rotation = Geo.Norm(Rotation + m.RotationXY);
        }
    }

    [ArxName("AcDbMText", "MTEXT")]
    public class MText : Entity
    {
        public Point3d Location { get; set; }
        public string Contents { get; set; } = "";
        public double TextHeight { get; set; } = 2.5;
        public double Width { get; set; }
        public double Rotation { get; set; }
        public AttachmentPoint Attachment { get; set; } = AttachmentPoint.TopLeft;
        internal string TextStyleName { get; set; } = "Standard";
        /// <summary>Contents without the formatting codes.</summary>
        public string Text
        {
            get
            {
                var t = Regex.Replace(Contents, @"\\[ACcFfHhQqTtWw][^;]*;", "");
                t = Regex.Replace(t, @"\\[Pp]", "\n");
                t = Regex.Replace(t, @"\\[LlOoKk]", "");
                t = Regex.Replace(t, @"\\S([^;^/#]*)[\^/#]([^;]*);", "$1/$2");
                return t.Replace("{", "").Replace("}", "").Replace("\\\\", "\\");
            }
        }
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            var lines = Text.Split('\n');
            double w = Width > 0 ? Width : Math.Max(1, lines.Max(l => l.Length)) * TextHeight * 0.8, h = lines.Length * TextHeight * 1.67;
            int a = (int)Attachment - 1; double dx = -(a % 3) * w / 2, dy = a / 3 == 0 ? -h : a / 3 == 1 ? -h / 2 : 0;
            double c = Math.Cos(Rotation), s = Math.Sin(Rotation);
            foreach (var (x, y) in new[] { (dx, dy), (dx + w, dy), (dx + w, dy + h), (dx, dy + h) })
                yield return new Point3d(Location.X + x * c - y * s, Location.Y + x * s + y * c, Location.Z);
        }
        internal override double PickDistance(Point3d p)
        {
            var e = GeometricExtents;
            return p.X >= e.MinPoint.X && p.X <= e.MaxPoint.X && p.Y >= e.MinPoint.Y && p.Y <= e.MaxPoint.Y ? 0 : base.PickDistance(p);
        }
        public override void TransformBy(Matrix3d m) { Touch(); Location = m.Apply(Location); TextHeight *= m.ScaleXY; Width *= m.ScaleXY; Rotation = Geo.Norm(Rotation + m.RotationXY); }
    }

    [ArxName("AcDbAttributeDefinition", "ATTDEF")]
    public class AttributeDefinition : DBText
    {
        public string Tag { get; set; } = "";
        public string Prompt { get; set; } = "";
        public bool Constant { get; set; }
        public bool Invisible { get; set; }
        public AttributeDefinition() { }
        public AttributeDefinition(Point3d position, string text, string tag, string prompt, ObjectId style) { Position = position; TextString = text; Tag = tag; Prompt = prompt; TextStyleId = style; }
    }

    [ArxName("AcDbAttribute", "ATTRIB")]
    public class AttributeReference : DBText
    {
        public string Tag { get; set; } = "";
        public bool Invisible { get; set; }
        public AttributeReference() { }
        public AttributeReference(Point3d position, string text, string tag, ObjectId style) { Position = position; TextString = text; Tag = tag; TextStyleId = style; }
        public void SetAttributeFromBlock(AttributeDefinition def, Matrix3d blockTransform)
        {
            Tag = def.Tag; TextString = def.TextString; Height = def.Height; Rotation = def.Rotation; WidthFactor = def.WidthFactor;
            HorizontalMode = def.HorizontalMode; VerticalMode = def.VerticalMode; Invisible = def.Invisible; Layer = def.Layer;
            Position = def.Position; AlignmentPoint = def.AlignmentPoint;
            TransformBy(blockTransform);
        }
    }

    public class AttributeCollection : IEnumerable<ObjectId>
    {
        private readonly BlockReference owner;
        internal AttributeCollection(BlockReference owner) { this.owner = owner; }
        public int Count => owner.Live.Count();
        public ObjectId this[int i] => owner.Live.ElementAt(i).ObjectId;
        public ObjectId AppendAttribute(AttributeReference attribute)
        {
            owner.Database?.NoteWrite(owner);
            owner.Atts.Add(attribute);
            return owner.Database == null ? ObjectId.Null : owner.Database.Register(attribute, owner.ObjectId);
        }
        public IEnumerator<ObjectId> GetEnumerator() => owner.Live.Select(a => a.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    [ArxName("AcDbBlockReference", "INSERT")]
    public class BlockReference : Entity
    {
        internal List<AttributeReference> Atts = new List<AttributeReference>();
        internal override void CopyLists(bool clone) { Atts = clone ? Live.Select(a => (AttributeReference)a.Clone()).ToList() : new List<AttributeReference>(Atts); }
        internal override IEnumerable<DBObject> SubObjects() => Atts;
        internal IEnumerable<AttributeReference> Live => Atts.Where(a => !a.IsErased);
        public BlockReference(Point3d position, ObjectId blockTableRecord) { Position = position; BlockTableRecord = blockTableRecord; }
        public Point3d Position { get; set; }
        public ObjectId BlockTableRecord { get; set; }
        /// <summary>
        /// The stub always returns the reference's own block and always reports the block as not
        /// dynamic, unlike the library, which gives the dynamic block definition behind an
        /// anonymous block and reports true for dynamic blocks.
        /// </summary>
        public ObjectId DynamicBlockTableRecord => BlockTableRecord;
        public Scale3d ScaleFactors { get; set; } = new Scale3d(1);
        public double Rotation { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public bool IsDynamicBlock => false;
        public AttributeCollection AttributeCollection => new AttributeCollection(this);
        internal BlockTableRecord Block => BlockTableRecord.slot?.Obj as BlockTableRecord;
        public string Name => Block?.Name ?? "";
        public Matrix3d BlockTransform
        {
            get
            {
                var b = Block?.Origin ?? Point3d.Origin;
                return Matrix3d.Displacement(Position - Point3d.Origin) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) * Matrix3d.FromScale(ScaleFactors) * Matrix3d.Displacement(Point3d.Origin - b);
            }
        }
        private IEnumerable<Entity> Content => Block?.Entities ?? Enumerable.Empty<Entity>();
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            var m = BlockTransform; var pts = new List<Point3d> { Position };
            foreach (var e in Content.Where(e => !(e is AttributeDefinition)))
                try { var x = e.GeometricExtents; pts.Add(m.Apply(x.MinPoint)); pts.Add(m.Apply(x.MaxPoint)); pts.Add(m.Apply(new Point3d(x.MinPoint.X, x.MaxPoint.Y, 0))); pts.Add(m.Apply(new Point3d(x.MaxPoint.X, x.MinPoint.Y, 0))); } catch (InvalidOperationException) { }
            foreach (var a in Live) pts.AddRange(a.ExtentPoints());
            return pts;
        }
        /// <summary>Copies of the block's entities placed by this reference (attribute definitions included, as texts of the definition).</summary>
        public override void Explode(DBObjectCollection set)
        {
            var m = BlockTransform;
            foreach (var e in Content)
            {
                var c = (Entity)e.Clone(); c.TransformBy(m);
                // Entities on layer "0" are moved to the reference's layer in this stub, unlike
                // the library's explode, which leaves them on layer "0".
                if (c.Layer == "0") c.Layer = Layer;
                set.Add(c);
            }
        }
        public override void TransformBy(Matrix3d m)
        {
            Touch(); Position = m.Apply(Position); Rotation = Geo.Norm(Rotation + m.RotationXY);
            var f = m.ScaleXY; ScaleFactors = new Scale3d(ScaleFactors.X * f, ScaleFactors.Y * f, ScaleFactors.Z * f);
            foreach (var a in Atts) a.TransformBy(m);
        }
    }

    [ArxName("AcDbHatch", "HATCH")]
    public class Hatch : Entity
    {
        internal sealed class Loop { public HatchLoopTypes Type; public List<Point2d> Pts = new List<Point2d>(); public List<double> Bulges = new List<double>(); }
        internal List<Loop> Loops = new List<Loop>();
        internal override void CopyLists(bool clone) { Loops = new List<Loop>(Loops); }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public double Elevation { get; set; }
        public double PatternScale { get; set; } = 1;
        public double PatternAngle { get; set; }
        public string PatternName { get; private set; } = "SOLID";
        public HatchPatternType PatternType { get; private set; } = HatchPatternType.PreDefined;
        public bool Associative { get; set; }
        public int NumberOfLoops => Loops.Count;
        public bool IsSolidFill => string.Equals(PatternName, "SOLID", StringComparison.OrdinalIgnoreCase);
        public void SetHatchPattern(HatchPatternType type, string name) { Touch(); PatternType = type; PatternName = name; }
        public void AppendLoop(HatchLoopTypes type, ObjectIdCollection ids)
        {
            Touch();
            foreach (ObjectId id in ids)
            {
                // A curve other than a lightweight polyline is kept here as straight segments
                // through its sampled path points, still marked as a polyline loop, unlike the
                // library, which keeps such boundaries as exact edge loops.
                var l = new Loop { Type = type | HatchLoopTypes.Polyline };
                if (id.slot?.Obj is Polyline pl)
                    for (int i = 0; i < pl.NumberOfVertices; i++) { l.Pts.Add(pl.GetPoint2dAt(i)); l.Bulges.Add(pl.GetBulgeAt(i)); }
                else if (id.slot?.Obj is Curve c)
                    foreach (var p in c.Path()) { l.Pts.Add(p.Convert2d()); l.Bulges.Add(0); }
                Loops.Add(l);
            }
        }
        public void AppendLoop(HatchLoopTypes type, Point2dCollection vertices, DoubleCollection bulges)
        {
            Touch();
            var l = new Loop { Type = type | HatchLoopTypes.Polyline };
            for (int i = 0; i < vertices.Count; i++) { l.Pts.Add(vertices[i]); l.Bulges.Add(bulges != null && i < bulges.Count ? bulges[i] : 0); }
            Loops.Add(l);
        }
        public void EvaluateHatch(bool underEstimateNumLines) { }
        public double Area
        {
            get
            {
                double a = 0;
                foreach (var l in Loops)
                {
                    var pl = new Polyline(); for (int i = 0; i < l.Pts.Count; i++) pl.AddVertexAt(i, l.Pts[i], l.Bulges[i], 0, 0);
                    pl.Closed = true; a += (l.Type & HatchLoopTypes.External) != 0 || a == 0 ? pl.Area : -pl.Area;
                }
                return Math.Abs(a);
            }
        }
        internal override IEnumerable<Point3d> ExtentPoints() => Loops.SelectMany(l => l.Pts).Select(p => new Point3d(p.X, p.Y, Elevation));
        public override void TransformBy(Matrix3d m)
        {
            Touch();
            Loops = Loops.Select(l => new Loop { Type = l.Type, Bulges = l.Bulges.Select(b => m.Mirrors ? -b : b).ToList(), Pts = l.Pts.Select(p => m.Apply(new Point3d(p.X, p.Y, Elevation)).Convert2d()).ToList() }).ToList();
            PatternScale *= m.ScaleXY;
        }
    }

    [ArxName("AcDbRasterImageDef", "IMAGEDEF")]
    public class RasterImageDef : DBObject
    {
        public string SourceFileName { get; set; } = "";
        public string ActiveFileName => SourceFileName;
        /// <summary>
        /// Here this only checks that the source file exists on disk, unlike the library, which
        /// reports whether the image has actually been loaded.
        /// </summary>
        public bool IsLoaded => System.IO.File.Exists(SourceFileName);
        public static ObjectId GetImageDictionary(Database db)
        {
            var nod = db.Get<DBDictionary>(db.NamedObjectsDictionaryId);
            return nod.Contains("ACAD_IMAGE_DICT") ? nod.GetAt("ACAD_IMAGE_DICT") : ObjectId.Null;
        }
        public static ObjectId CreateImageDictionary(Database db)
        {
            var id = GetImageDictionary(db);
            return id.IsNull ? db.Get<DBDictionary>(db.NamedObjectsDictionaryId).SetAt("ACAD_IMAGE_DICT", new DBDictionary()) : id;
        }
    }

    /// <summary>A raster image: its origin and the two edge vectors (size in drawing units).</summary>
    [ArxName("AcDbRasterImage", "IMAGE")]
    public class RasterImage : Entity
    {
        public ObjectId ImageDefId { get; set; }
        public Point3d Origin { get; set; }
        public Vector3d U { get; set; } = new Vector3d(1, 0, 0);
        public Vector3d V { get; set; } = new Vector3d(0, 1, 0);
        public Point2d ImageSize { get; set; } = new Point2d(1, 1);
        internal override IEnumerable<Point3d> ExtentPoints() { yield return Origin; yield return Origin + U; yield return Origin + V; yield return Origin + U + V; }
        public override void TransformBy(Matrix3d m) { Touch(); var o = m.Apply(Origin); U = m.Apply(Origin + U) - o; V = m.Apply(Origin + V) - o; Origin = o; }
    }

    /// <summary>Raw DXF group codes of an entity the stand-in keeps but does not interpret (written back as read).</summary>
    public abstract class RawEntity : Entity
    {
        internal List<KeyValuePair<int, string>> Raw = new List<KeyValuePair<int, string>>();
        internal override void CopyLists(bool clone) { Raw = new List<KeyValuePair<int, string>>(Raw); }
        internal IEnumerable<Point3d> RawPoints(int xCode)
        {
            for (int i = 0; i + 1 < Raw.Count; i++)
                if (Raw[i].Key == xCode && Raw[i + 1].Key == xCode + 10)
                    yield return new Point3d(Dxf.D(Raw[i].Value), Dxf.D(Raw[i + 1].Value), 0);
        }
    }

    [ArxName("AcDbOle2Frame", "OLE2FRAME")]
    public class Ole2Frame : RawEntity
    {
        internal override IEnumerable<Point3d> ExtentPoints() => RawPoints(10).Concat(RawPoints(11));
    }

    [ArxName("AcDbProxyEntity", "ACAD_PROXY_ENTITY")]
    public class ProxyEntity : RawEntity
    {
        /// <summary>
        /// Always empty in this stub, unlike the library, which gives the class name of the custom
        /// object behind the proxy.
        /// </summary>
        public string OriginalClassName => "";
        internal override IEnumerable<Point3d> ExtentPoints() => RawPoints(10);
        internal override double PickDistance(Point3d p) => double.MaxValue;
    }

    /// <summary>A table entity: only its cell texts (not read from or written to DXF).</summary>
    [ArxName("AcDbTable", "ACAD_TABLE")]
    public class Table : Entity
    {
        /// <summary>
        /// The table cannot be transformed or exploded in this stub, because TransformBy and
        /// Explode keep the throwing defaults, unlike the library, whose tables support both.
        /// </summary>
        internal string[,] CellText = new string[0, 0];
        public Point3d Position { get; set; }
        public RowsCollection Rows => new RowsCollection(CellText.GetLength(0));
        public ColumnsCollection Columns => new ColumnsCollection(CellText.GetLength(1));
        public CellRange Cells => new CellRange(this);
        public void SetSize(int rows, int columns) { Touch(); var n = new string[rows, columns]; for (int r = 0; r < Math.Min(rows, CellText.GetLength(0)); r++) for (int c = 0; c < Math.Min(columns, CellText.GetLength(1)); c++) n[r, c] = CellText[r, c]; CellText = n; }
        internal override IEnumerable<Point3d> ExtentPoints() { yield return Position; }
        public sealed class RowsCollection { public int Count { get; } internal RowsCollection(int n) { Count = n; } }
        public sealed class ColumnsCollection { public int Count { get; } internal ColumnsCollection(int n) { Count = n; } }
        public sealed class CellRange { private readonly Table t; internal CellRange(Table t) { this.t = t; } public Cell this[int row, int column] => new Cell(t, row, column); }
        public sealed class Cell
        {
            private readonly Table t; private readonly int r, c;
            internal Cell(Table t, int r, int c) { this.t = t; this.r = r; this.c = c; }
            public string TextString { get => t.CellText[r, c]; set => t.CellText[r, c] = value; }
        }
    }
}
