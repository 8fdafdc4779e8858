/*
 * Exercises the geometry cleanup, polygon building, labelling, union and angle helpers on small
 * WKT shapes whose areas and lengths can be checked by hand. G and L parse WKT. Faces builds
 * polygons from lines with no centroids and sorts them by area, so assertions can list areas in
 * order. The first test feeds CleanUp's output lines straight into PolygonTopology, so the cleaned
 * lines must be noded for the faces to close.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO;
using SharpMap.Data;
using Sydevex.Maps;
using Sydevex.Maps.Extensions;
using Sydevex.Maps.PointNames;
using Sydevex.Maps.Topology;
using Xunit;

namespace KtimaDGM.Tests.SydevexMaps
{
    public class TopologyTests
    {
        static Geometry G(string wkt) => new WKTReader().Read(wkt);
        static LineString L(string wkt) => (LineString)G(wkt);

        static List<Polygon> Faces(List<LineString> lines) =>
            new PolygonTopology(lines, new List<Point>()).ValidPolygons.OrderBy(p => p.Area).ToList();

        [Fact]
        public void CleanUp_closes_a_gap_between_touching_polygons_and_nodes_overlapping_ones()
        {
            // The 0.005 gap between x=10 and x=10.005 is under both 0.01 tolerances, so the two
            // facing edges become a single line.
            var touching = CleanupOperations.CleanUp(new[] { G("POLYGON((0 0,0 10,10 10,10 0,0 0))"),
                G("POLYGON((10.005 0,10.005 10,20 10,20 0,10.005 0))") }, 0.01, 0.01);
            Assert.Equal(70, touching.Sum(l => l.Length), 6); // outline 60 and the shared edge once
            // Both faces come out at exactly 100 after rounding, so the merged edge sits at x=10.
            // An edge at 10.005 would give 100.05 and 99.95.
            Assert.Equal(new[] { 100.0, 100.0 }, Faces(touching).Select(p => Math.Round(p.Area, 6)));

            var overlapping = CleanupOperations.CleanUp(new[] { G("POLYGON((0 0,0 10,10 10,10 0,0 0))"),
                G("POLYGON((5 5,5 15,15 15,15 5,5 5))") }, 0.01, 0.01);
            // The overlap of 5 by 5 = 25 becomes its own face, and each square keeps an L-shape of
            // 100 − 25 = 75.
            Assert.Equal(new[] { 25.0, 75.0, 75.0 }, Faces(overlapping).Select(p => Math.Round(p.Area, 6)));
        }

        [Fact]
        public void CleanUp_keeps_one_of_two_overlapping_priority_lines()
        {
            var a = L("LINESTRING(0 0,10 0)"); a.UserData = "wall";
            var b = L("LINESTRING(0 0,10 0)"); b.UserData = "wall";
            var c = L("LINESTRING(0 0,10 0,10 10)"); c.UserData = "other";
            // a and b coincide, and c repeats their segment from (0,0) to (10,0); one 10-long
            // bottom line plus c's 10-long vertical side totals 20.
            var lines = CleanupOperations.CleanUp(new[] { a, b, c }, 0.01, 0.01, "wall");
            Assert.Equal(20, lines.Sum(l => l.Length), 6);
            // The surviving bottom line carries "wall", so it came from a or b rather than from c.
            Assert.Equal("wall", lines.Single(l => l.Coordinates.All(p => p.Y == 0)).UserData);
        }

        [Fact]
        public void Snap_moves_each_vertex_to_the_nearest_vertex_within_tolerance()
        {
            // With tolerance 1, the third line's start (0.8,0) is 0.8 from (0,0) but 0.7 from
            // (1.5,0), so it moves to (1.5,0). Its end (0.8,-10) has no vertex within 1 and stays.
            var snapped = CleanupOperations.Snap(new[] { L("LINESTRING(0 0,0 10)"), L("LINESTRING(1.5 0,1.5 10)"),
                L("LINESTRING(0.8 0,0.8 -10)") }, 1);
            Assert.Equal(new Coordinate(1.5, 0), snapped[2].StartPoint.Coordinate);
            Assert.Equal(new Coordinate(0.8, -10), snapped[2].EndPoint.Coordinate);
        }

        [Fact]
        public void NodeLines_puts_a_near_miss_end_on_the_line_it_nearly_meets()
        {
            var lines = new List<Geometry> { L("LINESTRING(0 0,10 0)"), L("LINESTRING(5 0.05,5 10)") };
            // The second line's end is 0.05 off the first line, under the 0.1 tolerance, so that
            // end's own coordinate is inserted into the first line while the second line stays
            // unchanged.
            var noded = CleanupOperations.NodeLines(lines, lines, 0.1);
            Assert.Equal(new[] { new Coordinate(0, 0), new Coordinate(5, 0.05), new Coordinate(10, 0) }, noded[0].Coordinates);
            Assert.Equal(lines[1].Coordinates, noded[1].Coordinates);
        }

        [Fact]
        public void DeleteZeroLengthSegments_drops_repeated_vertices_of_lines_and_polygons()
        {
            var result = CleanupOperations.DeleteZeroLengthSegments(new[] { G("LINESTRING(0 0,0 0,5 0,5 0,10 0)"),
                G("POLYGON((0 0,0 10,0 10,10 10,10 0,0 0))") });
            // The line's two repeated vertices are dropped, leaving 5 − 2 = 3 points.
            Assert.Equal(3, result[0].NumPoints);
            // The repeated (0,10) is dropped from the ring, leaving four corners plus the closing
            // point; the area stays 100.
            Assert.Equal(5, result[1].NumPoints);
            Assert.Equal(100, result[1].Area, 9);
        }

        [Fact]
        public void ChangeOrigin_starts_the_ring_at_the_point_asked_for_in_either_orientation()
        {
            // The ring runs clockwise and repeats (0,0), so in the ring as given index 3 is
            // (10,10).
            var ring = (LinearRing)G("LINEARRING(0 0,0 0,0 10,10 10,10 0,0 0)");
            var cw = CleanupOperations.ChangeOrigin(ring, new Coordinate(10, 10), 0.01, CleanupOperations.Orientation.CW);
            var ccw = CleanupOperations.ChangeOrigin(ring, new Coordinate(10, 10), 0.01, CleanupOperations.Orientation.CCW);
            Assert.Equal(new Coordinate(10, 10), cw.StartPoint.Coordinate);
            Assert.Equal(new Coordinate(10, 10), ccw.StartPoint.Coordinate);
            Assert.False(cw.IsCCW);
            Assert.True(ccw.IsCCW);
            // Five points means the repeated vertex is gone: four corners plus the closing point.
            Assert.Equal(5, cw.NumPoints);
            // an index of the ring as given, repeated vertex and all
            Assert.Equal(new Coordinate(10, 10), CleanupOperations.ChangeOrigin(ring, 3, CleanupOperations.Orientation.CW).StartPoint.Coordinate);
        }

        [Fact]
        public void PolygonTopology_matches_faces_with_centroids()
        {
            // A left U, a right U and their shared middle edge form two 10 by 10 faces.
            var lines = new List<LineString> { L("LINESTRING(10 0,0 0,0 10,10 10)"), L("LINESTRING(10 0,20 0,20 10,10 10)"),
                L("LINESTRING(10 0,10 10)") };
            Point P(double x, double y) => new Point(x, y);

            // One centroid lies in each face.
            var valid = new PolygonTopology(lines, new List<Point> { P(5, 5), P(15, 5) });
            Assert.Equal(2, valid.ValidPolygons.Count);
            Assert.Empty(valid.PolygonsMissingCentroid);
            Assert.True(valid.IsValid);

            var missing = new PolygonTopology(lines, new List<Point> { P(5, 5) });
            // The right face, whose centroid has x 15, is the one without a point.
            Assert.Equal(15, missing.PolygonsMissingCentroid.Single().Centroid.X, 9);

            // (5,5) and (6,6) both fall in the left face, which gives 2 entries in
            // DublicateCentroids and makes the topology invalid.
            var twice = new PolygonTopology(lines, new List<Point> { P(5, 5), P(6, 6), P(15, 5) });
            Assert.Equal(2, twice.DublicateCentroids.Count);
            Assert.False(twice.IsValid);
        }

        [Fact]
        public void PolygonTopology_fails_on_a_closed_line_that_forms_no_ring()
        {
            // The second line starts and ends at one point and encloses nothing; with the third
            // argument true the constructor throws.
            var lines = new List<LineString> { L("LINESTRING(0 0,0 10,10 10,10 0,0 0)"), L("LINESTRING(20 20,20 20)") };
            Assert.Throws<InvalidOperationException>(() => new PolygonTopology(lines, new List<Point>(), true));
        }

        [Fact]
        public void PolygonTopologyWithTables_keeps_the_polygons_missing_a_centroid_in_a_table()
        {
            var lines = new List<LineString> { L("LINESTRING(10 0,0 0,0 10,10 10)"), L("LINESTRING(10 0,20 0,20 10,10 10)"),
                L("LINESTRING(10 0,10 10)") };
            var centroids = new FeatureDataTable();
            centroids.Columns.Add("KAEK", typeof(string));
            FeatureDataRow row = centroids.NewRow();
            row["KAEK"] = "050120";
            row.Geometry = new Point(5, 5);
            centroids.AddRow(row);

            // The KAEK row at (5,5) matches the left face, so the right face goes to the
            // missing-centroid table.
            var topology = new PolygonTopologyWithTables(lines, centroids, "KAEK");
            Assert.Equal(15, topology.PolygonMissingCentroidTable[0].Geometry.Centroid.X, 9);
            Assert.Equal(1, topology.PolygonMissingCentroidTable.Count);
        }

        static LinearRingWithPointNames LabelledSquare(double size)
        {
            var type = new PointNameType();
            // Corners run clockwise from the origin, and each label carries its 1-based index.
            var corners = new[] { new Coordinate(0, 0), new Coordinate(0, size), new Coordinate(size, size), new Coordinate(size, 0) }
                .Select((c, i) => new CoordinateWithLabel(c, "Σ" + (i + 1), type)).ToList();
            // Repeating the first corner closes the ring.
            corners.Add(corners[0]);
            return new LinearRingWithPointNames(corners.ToArray());
        }

        [Fact]
        public void CalculateLabelCenters_puts_the_first_vertex_label_outside_on_its_bisectrix()
        {
            var ring = LabelledSquare(100);
            ring.CalculateLabelCenters(2);
            var first = ring.Coordinates[0];
            Assert.True(first.Width > 0); // measured with no printer
            Assert.True(first.LabelCenter.X < 0);
            // The first vertex is the origin, with edges to (0,100) and (100,0); its bisectrix is
            // y = x, so a label outside the square has negative X equal to Y.
            Assert.Equal(first.LabelCenter.X, first.LabelCenter.Y, 9);
        }

        [Fact]
        public void Union_merges_overlapping_polygons()
        {
            var a = G("POLYGON((0 0,0 10,10 10,10 0,0 0))");
            // 100 + 100 minus the 25 overlap gives 175.
            Assert.Equal(175, new[] { a, G("POLYGON((5 5,5 15,15 15,15 5,5 5))") }.Union().Area, 9);
            // A single geometry comes back as the same instance, and an empty set gives null.
            Assert.Same(a, new[] { a }.Union());
            Assert.Null(new Geometry[0].Union());
        }

        [Fact]
        public void Angle_is_an_azimuth_and_translates_to_a_cad_angle()
        {
            var o = new Coordinate(0, 0);
            // Value is measured clockwise from +Y: north is 0, east is π/2 and north-west is 7π/4.
            Assert.Equal(0, new Angle(o, new Coordinate(0, 5)).Value, 12);
            Assert.Equal(Math.PI / 2, new Angle(o, new Coordinate(5, 0)).Value, 12);
            Assert.Equal(7 * Math.PI / 4, new Angle(o, new Coordinate(-5, 5)).Value, 12);
            // The CAD angle is counter-clockwise from +X, so east becomes 0 and west becomes π.
            Assert.Equal(0, Angle.TranslateToAutocad(new Angle(o, new Coordinate(5, 0))).RadValue, 12);
            Assert.Equal(Math.PI, Angle.TranslateToAutocad(new Angle(o, new Coordinate(-5, 0))).RadValue, 12);
            // π/4 − π/2 + π/2 leaves π/4.
            Assert.Equal(Math.PI / 4, (new Angle(Math.PI / 4) - new Angle(Math.PI / 2) + Math.PI / 2).Value, 12);
        }
    }
}
