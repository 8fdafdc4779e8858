/*
 * Wraps a polygon whose rings are labelled rings, exposes those rings with their labelled types
 * and composes names from them. The accessors cast the base members, so every ring must be a
 * LinearRingWithPointNames and every coordinate a CoordinateWithLabel.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using System.Linq;

namespace Sydevex.Maps.PointNames
{
    public class PolygonWithPointNames : Polygon
    {
        public PolygonWithPointNames(LinearRingWithPointNames shell) : base(shell)
        {
        }

        public PolygonWithPointNames(LinearRingWithPointNames shell, LinearRingWithPointNames[] holes) : base(shell, holes)
        {
        }

        public new LinearRingWithPointNames Shell => (LinearRingWithPointNames)base.Shell;
        public new LinearRingWithPointNames[] Holes => base.Holes.Cast<LinearRingWithPointNames>().ToArray();
        public new CoordinateWithLabel[] Coordinates => base.Coordinates.Cast<CoordinateWithLabel>().ToArray();
        public new CoordinateWithLabel Coordinate => (CoordinateWithLabel)base.Coordinate;
        /// <summary>
        /// Without holes the name is the shell's alone. With holes, the shell name and the
        /// space-joined hole names each follow a fixed prefix.
        /// </summary>
        public string ComposeName(string separator = "-")
        {
            if (!Holes.Any())
                return Shell.ComposeName(separator);
            else
                return "Εξωτερικό: " + Shell.ComposeName(separator) + " Εσωτερικά: " + string.Join(" ", Holes.Select(x => x.ComposeName(separator)));
        }

        /// <summary>
        /// Uses the same layout as ComposeName, but with each ring's zipped name, so runs of
        /// consecutively numbered labels are shortened.
        /// </summary>
        public string ComposeZippedName(string separator = "-")
        {
            if (!Holes.Any())
                return Shell.ComposeZippedName(separator);
            else
                return "Εξωτερικό: " + Shell.ComposeZippedName(separator) + " Εσωτερικά: " + string.Join(" ", Holes.Select(x => x.ComposeZippedName(separator)));
        }
    }
}
