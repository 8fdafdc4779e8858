// Stand-in for NetTopologySuite 1's GeometryTransform (NTS 2 dropped it): transforms envelopes and
// geometries with a ProjNET 2 MathTransform.
using NetTopologySuite.Geometries;
using ProjNet.CoordinateSystems.Transformations;

namespace NetTopologySuite.CoordinateSystems.Transformations
{
    public static class GeometryTransform
    {
        /// <summary>The envelope of the transformed corners and edge midpoints of the box.</summary>
        public static Envelope TransformBox(Envelope box, MathTransform transform)
        {
            if (box == null) return null;
            var result = new Envelope();
            // The box is sampled as a 3 by 3 grid (corners, edge midpoints and centre), where NTS
            // 1's TransformBox transformed only the four corners.
            double[] xs = { box.MinX, box.Centre.X, box.MaxX };
            double[] ys = { box.MinY, box.Centre.Y, box.MaxY };
            foreach (var x in xs)
                foreach (var y in ys)
                {
                    var p = transform.Transform(new[] { x, y });
                    result.ExpandToInclude(p[0], p[1]);
                }
            return result;
        }

        public static Geometry TransformGeometry(GeometryFactory factory, Geometry g, MathTransform transform)
        {
            if (g == null) return null;
            var copy = g.Copy();
            copy.Apply(new TransformFilter(transform));
            copy.GeometryChanged();
            return factory.CreateGeometry(copy);
        }

        private sealed class TransformFilter : ICoordinateSequenceFilter
        {
            private readonly MathTransform _transform;
            public TransformFilter(MathTransform transform) { _transform = transform; }
            public bool Done => false;
            public bool GeometryChanged => true;

            public void Filter(CoordinateSequence seq, int i)
            {
                double z = seq.HasZ ? seq.GetZ(i) : 0;
                var p = _transform.Transform(new[] { seq.GetX(i), seq.GetY(i), z });
                seq.SetX(i, p[0]);
                seq.SetY(i, p[1]);
                if (seq.HasZ && p.Length > 2) seq.SetZ(i, p[2]);
            }
        }
    }
}
