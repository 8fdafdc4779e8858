/*
 * Wraps a line segment with an attached user object and an internal index. Sorting compares only
 * the index, while equality needs both the base segment's equality and equal user objects, so two
 * segments can compare as 0 yet be unequal.
 */
using System;
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;

namespace Sydevex.Maps.Topology
{
    public class LineSegmentData : LineSegment, IComparable
    {
        public LineSegmentData(Coordinate p0, Coordinate p1, object userdata) : base(p0, p1)
        {
            UserData = userdata;
        }

        public new object UserData { get; private set; }
        internal int Index { get; set; }

        public int CompareTo(object o)
        {
            // A non-LineSegmentData argument throws on this cast, and null throws on the index
            // read below.
            var other = (LineSegmentData) o;
            if (Index > other.Index)
                return 1;
            if (Index == other.Index)
                return 0;
            return -1;
        }

        public override bool Equals(object obj)
        {
            if (obj == null || GetType() != obj.GetType())
                return false;
            return base.Equals(obj) && object.Equals(UserData, ((LineSegmentData) obj).UserData);
        }
    }
}
