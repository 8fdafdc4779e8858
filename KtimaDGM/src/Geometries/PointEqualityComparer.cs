using System.Collections.Generic;

namespace KtimaDGM.Geometries
{
    public class PointEqualityComparer : IEqualityComparer<Point>
    {
        private readonly double _tolerance;

        public PointEqualityComparer(double tolerance)
        {
            _tolerance = tolerance;
        }

        public bool Equals(Point x, Point y)
        {
            if (x == null || y == null)
            {
                return false;
            }
            if (x == y)
            {
                return true;
            }
            return x.Equals2D(y, _tolerance);
        }

        public int GetHashCode(Point obj)
        {
            // points within the tolerance differ in their coordinates: one hash for all (null too), so Equals decides
            return 0;
        }
    }
}
