/*
 * Builds polygons from input lines and checks them against a set of centroid points, sorting the
 * results into topology error categories. The constructor runs everything once: it feeds the lines
 * to an NTS Polygonizer or closes them into rings directly, then collects dangles, cut edges and
 * invalid rings, then matches valid polygons to centroids. The results are fixed after
 * construction and exposed as read-only collections, WKT text or a summary string. Subclasses read
 * the single-centroid dictionary to link each polygon to its one centroid.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Sydevex.Maps.Extensions;
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using NetTopologySuite.Operation.Polygonize;

namespace Sydevex.Maps.Topology
{
    public class PolygonTopology
    {
        private readonly List<ILineString> _lines;
        private readonly List<IPoint> _centroids;
        private readonly Polygonizer _polygonizer;
        private readonly List<IPolygon> _polygons;
        private readonly List<IPoint> _centroidsMissingPolygon;
        private readonly List<IPolygon> _polygonsMissingCentroid;
        /// <summary>
        /// Filled only by PartitionGeometries, with one entry for each valid polygon that contains
        /// exactly one centroid.
        /// </summary>
        protected readonly Dictionary<IPolygon, IPoint> _singleCentroidPolygonsDict;
        private readonly List<ILineString> _dangles;
        private readonly List<ILineString> _cutEdges;
        private readonly List<IGeometry> _invalidRings;
        private readonly List<IPoint> _dublicateCentroids;

        /// <summary>
        /// Polygons that have no centroid do not affect this flag; only the other error lists and
        /// invalid polygons do.
        /// </summary>
        public virtual bool IsValid => !_dangles.Any() && !_cutEdges.Any() && !_invalidRings.Any() &&
                                       !_dublicateCentroids.Any() && !InvalidPolygons.Any() &&
                                       !_centroidsMissingPolygon.Any();

        /// <summary>
        /// Recomputed and re-validated on every access, so hold the result in a local variable when
        /// it is used in a loop.
        /// </summary>
        public ReadOnlyCollection<IPolygon> ValidPolygons => _polygons.Where(x => x.IsValid).ToList().AsReadOnly();
        public ReadOnlyCollection<IPolygon> InvalidPolygons => _polygons.Where(x => !x.IsValid).ToList().AsReadOnly();

        public ReadOnlyCollection<IPolygon> PolygonsWithSingleCentroid =>
            _singleCentroidPolygonsDict.Keys.ToList().AsReadOnly();

        public ReadOnlyCollection<IPolygon> PolygonsMissingCentroid => _polygonsMissingCentroid.AsReadOnly();

        public ReadOnlyCollection<IPoint> CentroidsMissingPolygon => _centroidsMissingPolygon.AsReadOnly();
        /// <summary>
        /// These are computed interior points of polygons that lack a centroid, not points taken
        /// from the input.
        /// </summary>
        public ReadOnlyCollection<IPoint> MissingCentroids => _polygonsMissingCentroid.Select(x => x.InteriorPoint).ToList().AsReadOnly();

        public ReadOnlyCollection<ILineString> Dangles => _dangles.AsReadOnly();
        public ReadOnlyCollection<ILineString> CutEdges => _cutEdges.AsReadOnly();
        public ReadOnlyCollection<IGeometry> InvalidRings => _invalidRings.AsReadOnly();

        public ReadOnlyCollection<IPoint> DublicateCentroids => _dublicateCentroids.AsReadOnly();

        public int Srid { get; private set; }
        public bool PolygonsExtractedFromClosedLinestrings { get; }

        protected PolygonTopology()
        {
            _lines = new List<ILineString>();
            _centroids = new List<IPoint>();
            // With ring checking on, the polygonizer reports invalid rings through
            // GetInvalidRingLines rather than returning them as polygons.
            _polygonizer = new Polygonizer() { IsCheckingRingsValid = true };
            _polygons = new List<IPolygon>();
            _polygonsMissingCentroid = new List<IPolygon>();
            _centroidsMissingPolygon = new List<IPoint>();
            _singleCentroidPolygonsDict = new Dictionary<IPolygon, IPoint>();
            _dangles = new List<ILineString>();
            _cutEdges = new List<ILineString>();
            _invalidRings = new List<IGeometry>();
            _dublicateCentroids = new List<IPoint>();
        }

        public PolygonTopology(List<ILineString> lines, List<IPoint> centroids, int srid = -1) : this(lines, centroids,
            false, srid)
        {
        }

        public PolygonTopology(List<ILineString> lines, List<IPoint> centroids,
            bool extractPolygonsFromClosedLinestring, int srid = -1) : this()
        {
            // Assigning in the constructor replaces the empty lists made by the parameterless
            // constructor; the caller's lists are kept and not copied.
            _lines = lines;
            _centroids = centroids;

            _lines.ForEach(x => _polygonizer.Add(x));
            PolygonsExtractedFromClosedLinestrings = extractPolygonsFromClosedLinestring;
            // Srid must be set before ExtractPolygons, which stamps it onto every polygon.
            Srid = srid;


            // PartitionGeometries must run last because it reads ValidPolygons, which depends on
            // _polygons.
            _polygons = ExtractPolygons();
            _dangles = ExtractDangles();
            _cutEdges = ExtractCutEdges();
            _invalidRings = ExtractInvalidRingLines();
            PartitionGeometries();
        }

        private List<IPolygon> ExtractPolygons()
        {
            try
            {
                List<IPolygon> polygons;
                if (!PolygonsExtractedFromClosedLinestrings)
                {
                    polygons = _polygonizer.GetPolygons().Cast<IPolygon>().ToList();
                }
                else
                {
                    // A line counts as closed when its last coordinate equals its first in X and
                    // Y. Each closed line becomes a polygon with no holes. A closed line with too
                    // few points fails in the LinearRing constructor and is wrapped by the catch
                    // below.
                    polygons = _lines.Where(x => x.Coordinates.Last().Equals2D(x.Coordinates.First()))
                        .Select(x => new Polygon(new LinearRing(x.Coordinates))).Cast<IPolygon>().ToList();
                }
                polygons.ForEach(x => x.SRID = Srid);

                return polygons;
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("the polygons could not be formed from the lines: " + ex.Message, ex);
            }
        }

        private List<ILineString> ExtractCutEdges()
        {
            // In closed-linestring mode the polygonizer's graph is never queried, so cut edges and
            // invalid rings stay empty.
            return PolygonsExtractedFromClosedLinestrings ? new List<ILineString>() : _polygonizer.GetCutEdges().ToList();
        }

        private List<IGeometry> ExtractInvalidRingLines()
        {
            return PolygonsExtractedFromClosedLinestrings
                ? new List<IGeometry>()
                : _polygonizer.GetInvalidRingLines().ToList();
        }

        private List<ILineString> ExtractDangles()
        {
            // In closed-linestring mode every line that is not closed counts as a dangle.
            return PolygonsExtractedFromClosedLinestrings ? 
                _lines.Where(x => !x.Coordinates.Last().Equals2D(x.Coordinates.First())).ToList() 
                : _polygonizer.GetDangles().ToList();
        }

        /// <summary>
        /// Assigns each valid polygon to exactly one of three outcomes by the number of centroids
        /// strictly inside it. For example, with 0 centroids it is missing a centroid, with 1 it
        /// goes into the single-centroid dictionary, and with 3 all three points are added to the
        /// duplicate list. A second pass flags centroids that no valid polygon contains.
        /// </summary>
        private void PartitionGeometries()
        {
            var centroidRTree = _centroids.GetRTree();

            foreach (var poly in ValidPolygons)
            {
                // The R-tree query returns only candidates whose envelopes overlap the polygon's
                // envelope; Contains then gives the exact test.
                var match = centroidRTree.Query(poly.EnvelopeInternal)
                    .Where(x => poly.Contains(x)).Cast<IPoint>().ToList();

                if (match.Count == 0)
                    _polygonsMissingCentroid.Add(poly);
                if (match.Count > 1)
                    _dublicateCentroids.AddRange(match);
                if (match.Count == 1)
                    _singleCentroidPolygonsDict.Add(poly, match[0]);
            }

            var polygonRTree = ValidPolygons.GetRTree();

            foreach (var point in _centroids)
            {
                // Contains excludes the boundary, so a centroid lying exactly on a polygon edge is
                // reported as missing a polygon.
                if (!polygonRTree.Query(new Envelope(point.Coordinate, point.Coordinate)).Any(x =>
                    x.EnvelopeInternal.Contains(point.Coordinate) && x.Contains(point)))
                {
                    _centroidsMissingPolygon.Add(point);
                }
            }
        }

        public string InputLinesAsWkt() => CollectionAsWkt(_lines);
        public string InputCentroidsAsWkt() => CollectionAsWkt(_centroids);
        public string DanglesAsWkt() => CollectionAsWkt(_dangles);
        public string CutEdgesAsWkt() => CollectionAsWkt(_cutEdges);
        public string PolygonsASWkt() => CollectionAsWkt(_polygons);
        public string ValidPolygonsAsWkt() => CollectionAsWkt(ValidPolygons);

        public string InvalidPolygonsAsWkt() => CollectionAsWkt(InvalidPolygons);

        public string SingleCentroidPolygonsAsWkt() => CollectionAsWkt(PolygonsWithSingleCentroid);

        public string PolygonsMissingCentroidsAsWkt() =>
            CollectionAsWkt(_polygonsMissingCentroid);

        public string InvalidRingsAsWkt() => CollectionAsWkt(_invalidRings);

        public string DuplicateCentroidsAsWkt() => CollectionAsWkt(_dublicateCentroids);

        /// <summary>
        /// Joins the WKT of each geometry with CRLF; an empty collection gives an empty string.
        /// </summary>
        private string CollectionAsWkt(IEnumerable<IGeometry> list) => string.Join("\r\n", list.Select(x => x.AsText()));

        public virtual string ResultsAsString()
        {
            return string.Empty +
                   $"Is Valid: {IsValid}\n" +
                   $"Input Lines: {_lines.Count}\n" +
                   $"Input Centroids: {_centroids.Count}\n" +
                   $"Polygons: {_polygons.Count}\n" +
                   $"Invalid Polygons: {InvalidPolygons.Count}\n" +
                   $"Valid Polygons: {ValidPolygons.Count}\n" +
                   $"Single Centroid Polygons: {_singleCentroidPolygonsDict.Count}\n" +
                   $"Dangles: {_dangles.Count}\n" +
                   $"Cut Edges: {_cutEdges.Count}\n" +
                   $"Invalid Rings: {_invalidRings.Count}\n" +
                   $"Duplicate Centroids: {_dublicateCentroids.Count}\n" +
                   $"Polygons Missing Centroids: {_polygonsMissingCentroid.Count}\n" +
                   $"Centroids Missing Polygons: {_centroidsMissingPolygon.Count}\n";
        }
    }
}
