/*
 * Turns polygons into labelled polygons whose rings share one label per location. A static KD-tree
 * maps points to their labels, so a vertex within tolerance of an earlier one reuses that label. A
 * static list of rings serves as the obstacles for label placement. Both persist across calls
 * until Initialize replaces them.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using NetTopologySuite.Index.KdTree;
using System.Collections.Generic;
using System.Linq;

namespace Sydevex.Maps.PointNames
{
    public static class PointNameComposer
    {
        /// <summary>
        /// Half-width of the square searched around a vertex for an existing label.
        /// </summary>
        public static double tolerance = 0.001;
        private static List<IGeometry> ExistingGeometries = new List<IGeometry>();
        private static KdTree<CoordinateWithLabel> kdTree = new KdTree<CoordinateWithLabel>();

        public static void Initialize()
        {
            kdTree = new KdTree<CoordinateWithLabel>();

            ExistingGeometries = new List<IGeometry>();
        } 

        public static SortedDictionary<IPolygon, PolygonWithPointNames> GetPolygonsWithLabels(
            List<(IPolygon, PointNameType)> polygons, List<CoordinateWithLabel> existingNamedCoordinates = null)
        {
            PointNameType.InitIndexes();

            var sorteddict = new SortedDictionary<IPolygon, PolygonWithPointNames>();

            // Supplied labels are inserted first, so matching vertices reuse them instead of
            // getting new names.
            existingNamedCoordinates?.ForEach(x => kdTree.Insert(x, x));

            // All rings are registered before any is processed, so each label also avoids rings
            // that are not yet labelled.
            ExistingGeometries.AddRange(polygons.Select(x => x.Item1.Shell));
            ExistingGeometries.AddRange(polygons.SelectMany(x => x.Item1.Holes));

            foreach (var poly in polygons)
            {
                var shell = ProcessRing(poly.Item1.Shell, poly.Item2);
                var holes = poly.Item1.Holes.Select(x => ProcessRing(x, poly.Item2)).ToArray();

                // A polygon whose key is already present is skipped, although its rings have
                // already been labelled and added to the obstacles.
                if (!sorteddict.ContainsKey(poly.Item1))
                    sorteddict.Add(poly.Item1, new PolygonWithPointNames(shell, holes));
            }


            return sorteddict;
        }

        private static LinearRingWithPointNames ProcessRing(ILinearRing linearRing, PointNameType pointNameType)
        {
            var coords = linearRing.Coordinates.Select(x => GetCoordinate(x, pointNameType)).ToArray();

            var ln = new LinearRingWithPointNames(coords);

            // The plain ring is swapped for its labelled version, so label boxes placed on it
            // count as obstacles for later rings. A distancescale of 2 allows a second, farther
            // set of positions.
            ExistingGeometries.Remove(linearRing);

            ln.CalculateLabelCenters(pointNameType.TextHeight, 2, ExistingGeometries);

            ExistingGeometries.Add(ln);

            return ln;
        }

        private static CoordinateWithLabel GetCoordinate(Coordinate coo, PointNameType pointNameType)
        {
            var env = new Envelope(coo, coo);
            env.ExpandBy(tolerance);
            var ci = kdTree.Query(env);

            if (ci != null && ci.Any())
            {
                // The nearest match within the box wins, so a closed ring's repeated end point
                // returns the first vertex's label object.
                return ci.OrderBy(x => x.Coordinate.Distance(coo)).First().Data;
            }
            else
            {
                var la = new CoordinateWithLabel(coo, pointNameType);
                // The counter is advanced after the label is built, so the new label keeps the
                // index it was created with.
                pointNameType.SetCurrentIndex(pointNameType.GetCurrentIndex() + 1);
                kdTree.Insert(coo, la);
                return la;
            }
        }
    }
}
