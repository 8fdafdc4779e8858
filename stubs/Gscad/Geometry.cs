// Stands in for GstarCAD's .NET API (Gssoft.Gscad.Geometry): points, vectors, matrices, extents, arcs.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Gssoft.Gscad.Geometry
{
    public struct Point2d
    {
        public double X { get; }
        public double Y { get; }
        public Point2d(double x, double y) { X = x; Y = y; }
        public double GetDistanceTo(Point2d p) => Math.Sqrt((X - p.X) * (X - p.X) + (Y - p.Y) * (Y - p.Y));
        public static bool operator ==(Point2d a, Point2d b) => a.X == b.X && a.Y == b.Y;
        public static bool operator !=(Point2d a, Point2d b) => !(a == b);
        public override bool Equals(object o) => o is Point2d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 31);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "({0},{1})", X, Y);
        public static Point2d Origin => new Point2d(0, 0);
    }

    public struct Point3d
    {
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public static Point3d Origin => new Point3d(0, 0, 0);
        public double DistanceTo(Point3d p) => (this - p).Length;
        public Point2d Convert2d() => new Point2d(X, Y);
        public Point3d TransformBy(Matrix3d m) => m.Apply(this);
        public static Vector3d operator -(Point3d a, Point3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Point3d operator +(Point3d a, Vector3d v) => new Point3d(a.X + v.X, a.Y + v.Y, a.Z + v.Z);
        public static Point3d operator -(Point3d a, Vector3d v) => new Point3d(a.X - v.X, a.Y - v.Y, a.Z - v.Z);
        public static bool operator ==(Point3d a, Point3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Point3d a, Point3d b) => !(a == b);
        public override bool Equals(object o) => o is Point3d p && p == this;
        public bool IsEqualTo(Point3d p) => DistanceTo(p) < 1e-10;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 31) ^ (Z.GetHashCode() * 17);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z);
    }

    public struct Vector3d
    {
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public Vector3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public static Vector3d ZAxis => new Vector3d(0, 0, 1);
        public static Vector3d XAxis => new Vector3d(1, 0, 0);
        public static Vector3d YAxis => new Vector3d(0, 1, 0);
        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);
        public static Vector3d operator *(Vector3d v, double f) => new Vector3d(v.X * f, v.Y * f, v.Z * f);
        public static Vector3d operator -(Vector3d v) => new Vector3d(-v.X, -v.Y, -v.Z);
        public static bool operator ==(Vector3d a, Vector3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Vector3d a, Vector3d b) => !(a == b);
        public override bool Equals(object o) => o is Vector3d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 31) ^ (Z.GetHashCode() * 17);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z);
    }

    public struct Scale3d
    {
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public Scale3d(double f) : this(f, f, f) { }
        public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
    }

    /// <summary>Affine transform: rows of a 4x4 matrix (the last row 0 0 0 1).</summary>
    public struct Matrix3d
    {
        private readonly double[] m; // 12 values, row major 3x4; null = identity
        private Matrix3d(double[] v) { m = v; }
        private double[] V => m ?? new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0 };
        public static Matrix3d Identity => new Matrix3d(null);
        public static Matrix3d Displacement(Vector3d v) => new Matrix3d(new double[] { 1, 0, 0, v.X, 0, 1, 0, v.Y, 0, 0, 1, v.Z });
        public static Matrix3d Scaling(double f, Point3d c) => new Matrix3d(new double[] { f, 0, 0, c.X * (1 - f), 0, f, 0, c.Y * (1 - f), 0, 0, f, c.Z * (1 - f) });
        internal static Matrix3d FromScale(Scale3d s) => new Matrix3d(new double[] { s.X, 0, 0, 0, 0, s.Y, 0, 0, 0, 0, s.Z, 0 });
        /// <summary>Rotation about an axis parallel to Z (the only one the drawings use).</summary>
        public static Matrix3d Rotation(double angle, Vector3d axis, Point3d c)
        {
            if (axis.Z < 0) angle = -angle;
            double cs = Math.Cos(angle), sn = Math.Sin(angle);
            return new Matrix3d(new double[] { cs, -sn, 0, c.X - cs * c.X + sn * c.Y, sn, cs, 0, c.Y - sn * c.X - cs * c.Y, 0, 0, 1, 0 });
        }
        public static Matrix3d operator *(Matrix3d a, Matrix3d b)
        {
            double[] x = a.V, y = b.V, r = new double[12];
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 4; j++)
                    r[i * 4 + j] = x[i * 4] * y[j] + x[i * 4 + 1] * y[4 + j] + x[i * 4 + 2] * y[8 + j] + (j == 3 ? x[i * 4 + 3] : 0);
            return new Matrix3d(r);
        }
        public Point3d Apply(Point3d p)
        {
            var v = V;
            return new Point3d(v[0] * p.X + v[1] * p.Y + v[2] * p.Z + v[3], v[4] * p.X + v[5] * p.Y + v[6] * p.Z + v[7], v[8] * p.X + v[9] * p.Y + v[10] * p.Z + v[11]);
        }
        internal double ScaleXY => Math.Sqrt(Math.Abs(V[0] * V[5] - V[1] * V[4]));
        internal double RotationXY => Math.Atan2(V[4], V[0]);
        internal bool Mirrors => V[0] * V[5] - V[1] * V[4] < 0;
    }

    public struct Extents3d
    {
        public Point3d MinPoint { get; private set; }
        public Point3d MaxPoint { get; private set; }
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        public void AddPoint(Point3d p)
        {
            MinPoint = new Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z));
            MaxPoint = new Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z));
        }
        public void AddExtents(Extents3d e) { AddPoint(e.MinPoint); AddPoint(e.MaxPoint); }
        internal static Extents3d Of(IEnumerable<Point3d> pts)
        {
            bool first = true; var e = new Extents3d();
            foreach (var p in pts) { if (first) { e = new Extents3d(p, p); first = false; } else e.AddPoint(p); }
            if (first) throw new InvalidOperationException("eInvalidExtents");
            return e;
        }
        public override string ToString() => "(" + MinPoint + "," + MaxPoint + ")";
    }

    public class CircularArc3d
    {
        public Point3d Center { get; }
        public double Radius { get; }
        public Vector3d Normal { get; }
        public Point3d StartPoint { get; }
        public Point3d EndPoint { get; }
        public CircularArc3d(Point3d center, Vector3d normal, double radius, Point3d start, Point3d end)
        { Center = center; Normal = normal; Radius = radius; StartPoint = start; EndPoint = end; }
        /// <summary>The arc from start through point to end (in the XY plane); its normal is -Z when they turn clockwise.</summary>
        public CircularArc3d(Point3d start, Point3d point, Point3d end)
        {
            double ax = point.X - start.X, ay = point.Y - start.Y, bx = end.X - start.X, by = end.Y - start.Y, d = 2 * (ax * by - ay * bx);
            double a2 = ax * ax + ay * ay, b2 = bx * bx + by * by;
            Center = new Point3d(start.X + (by * a2 - ay * b2) / d, start.Y + (ax * b2 - bx * a2) / d, start.Z);
            Radius = Center.DistanceTo(start); Normal = d > 0 ? Vector3d.ZAxis : -Vector3d.ZAxis; StartPoint = start; EndPoint = end;
        }
    }

    public class Point3dCollection : List<Point3d>
    {
        public Point3dCollection() { }
        public Point3dCollection(Point3d[] points) : base(points) { }
    }

    public class Point2dCollection : List<Point2d>
    {
        public Point2dCollection() { }
        public Point2dCollection(Point2d[] points) : base(points) { }
    }
}
