/*
 * Builds polygons around given interior points from a set of line strings. The public GetPolygons
 * splits the lines into segments and indexes them in an STR tree. It then queries a box around the
 * points whose margin starts at 10 and doubles each pass. It stops once enough polygons are found
 * or the box covers maxEnvelope. A final pass re-queries using the envelope of those polygons. The
 * private GetPolygons breaks crossings, removes duplicates, drops short segments, polygonizes the
 * rest and keeps the polygons that an interior point intersects.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Sydevex.Maps.Topology;
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using NetTopologySuite.Index.Strtree;
using NetTopologySuite.Operation.Polygonize;

namespace KtimaDGM.Classes
{
    public static class Polygonizer
    {

        public static List<IGeometry> GetPolygons(List<Coordinate> InteriorPoints, Envelope maxEnvelope , List<LineString> linestoSearch)
        {
            // Starting margin around the points' bounding box; it doubles every pass, so a point
            // at (100,200) gives boxes 90..110, then 80..120, then 60..140.
            int offset = 10;
            
                STRtree<LineSegmentData> rtree = GetRTree(Sydevex.Maps.Topology.CleanupOperations.ExplodeToSegments(linestoSearch.Cast<ILineString>()));
                // An empty InteriorPoints list makes the Min and Max calls below throw
                // InvalidOperationException.
                double envOri = Math.Max(maxEnvelope.Width, maxEnvelope.Height);
                            
                Envelope env;
                List<IGeometry> polygons=new List<IGeometry>();
                do
                {
                    var c1 = new Coordinate(InteriorPoints.Min(x => x.X) - offset,
                                            InteriorPoints.Min(x => x.Y) - offset);
                    var c2 = new Coordinate(InteriorPoints.Max(x => x.X) + offset,
                                            InteriorPoints.Max(x => x.Y) + offset);
                    env = new Envelope(c1.X, c2.X, c1.Y, c2.Y);
                    List<LineSegmentData> segs = rtree.Query(env).ToList();

                    polygons= GetPolygons(InteriorPoints, segs);
                    offset *= 2;
                } while (polygons.Count<InteriorPoints.Count && !env.Contains(maxEnvelope));

                var gcoll = new GeometryCollection(polygons.ToArray());
                List<LineSegmentData> segs2 = rtree.Query(gcoll.EnvelopeInternal).ToList();
                // Repeats the polygonizing with every segment that touches the found polygons'
                // envelope, so those polygons are rebuilt from the full surrounding line work.
                polygons = GetPolygons(InteriorPoints, segs2);

                return polygons;
        
        }

        private static List<IGeometry> GetPolygons(List<Coordinate> InteriorPoints, List<LineSegmentData> lines)
        {
            List<IGeometry> geos = new List<IGeometry>();
            
            var brOvs = Sydevex.Maps.Topology.CleanupOperations.BreakCrossing(lines);
            int removed;

            //clean dubplicates and tiny lines
            var segs = Sydevex.Maps.Topology.CleanupOperations.DeleteDublicates(brOvs, 2d / Active.LowPrecision, out removed);
                var polygonizer = new NetTopologySuite.Operation.Polygonize.Polygonizer();
                foreach (var seg in segs)
                {
                    // Segments no longer than 1 / LowPrecision are left out of polygonizing.
                    if (seg.Length > (1d / Active.LowPrecision))
                        polygonizer.Add(seg.ToGeometry(Active.LowGeometryFactory));
                }


                foreach (var polygon in polygonizer.GetPolygons().ToList())
                {
                    foreach (Coordinate c in InteriorPoints)
                    {
                        // A polygon is added once for each point it intersects, so one polygon
                        // that holds two points appears twice in the result.
                        if (polygon.Intersects(new Point(c.X, c.Y)))
                            geos.Add(polygon);

                    }

                }

            return geos;

        }


        private static STRtree<LineSegmentData> GetRTree(IEnumerable<LineSegmentData> segments)
        {
            STRtree<LineSegmentData> rtree = new STRtree<LineSegmentData>();

            foreach (LineSegmentData seg in segments)
            {
                // The envelope spans the segment's two end points.
                Envelope env = new Envelope(seg.P0, seg.P1);
                rtree.Insert(env, seg);
            }

            return rtree;
        }
    }
}
