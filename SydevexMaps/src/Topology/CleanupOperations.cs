using System;
using System.Collections.Generic;
using System.Linq;
using NetTopologySuite;
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using NetTopologySuite.Precision;
using NetTopologySuite.Operation.Linemerge;
using NetTopologySuite.Algorithm;
using NetTopologySuite.Index.Strtree;
using NetTopologySuite.Operation.Polygonize;
using NetTopologySuite.Index;
using NetTopologySuite.Index.KdTree;
using Sydevex.Maps.Extensions;

namespace Sydevex.Maps.Topology
{
    /// <summary>
    /// contains the operations for 2d cleanup of linear geometries.
    /// </summary>
    public static class CleanupOperations
    {
        static NetTopologySuite.Geometries.GeometryFactory GeometryFactory
        { get { return new GeometryFactory(new PrecisionModel()); } }

        /// <summary>
        /// snaps the lines to themselves, then computes linecrossingnodes,then computessemiintersections, then cleaningdublicates, shortlines, dissolveing
        /// will conserve
        /// </summary>
        /// <param name="lines"></param>
        /// <param name="smalltolerance"></param>
        /// <param name="largetolerance"></param>
        /// <returns></returns>
        public static List<ILineString> CleanUp(this IEnumerable<ILineString> lines, double smalltolerance, double largetolerance,
            object priorityUserData = null)
        {
            //flatten into z zero 
            lines = Flatten(lines).Cast<ILineString>();
            //initial snap so that cleanup can function well on same overlapping geometries, 
            //this will snap the given lines to themselves, there are situations where lines are not snapped together
            //but are very close
            lines = Snap(lines, smalltolerance);
            //nodes all lines at their intersections:
            List<IGeometry> linegeom = lines.Select(x => x as IGeometry).ToList();
            lines = NodeLines(linegeom, linegeom, smalltolerance);
            //break lines at their crossings, explode to segments , then snap again
            List<LineSegmentData> segments = BreakCrossing(lines);
            //delete too short segements: required to stabilize the two  snapping operations
            segments = DeleteShort(segments, smalltolerance).Cast<LineSegmentData>().ToList();
            segments = Snap(segments, smalltolerance);

            //clean dublicates, using the user data as a priority
            //this means that if there is a dublicate, the one with same data as the priority will be kept
            //useful when a few layers are merged into the lines
            //, for example prefering an exterior wall over an interior wall
            if (priorityUserData != null)
            {
                IEnumerable<LineSegmentData> priority = segments.Where(x => x.UserData?.ToString() == priorityUserData.ToString());
                IEnumerable<LineSegmentData> nonpriority = segments.Where(x => x.UserData?.ToString() != priorityUserData.ToString());
                segments = DeleteDublicates(priority, smalltolerance); //delete dublicates only in the priority lines
                priority = segments.ToList();
                segments.AddRange(nonpriority);
                segments = DeleteDublicates(segments, priority, smalltolerance); 
            }
            else
            {
                segments = DeleteDublicates(segments, smalltolerance);
            }
            //merge the ones that overlap with each other thoroughly
            lines = DissolveSegments(segments);
            //remove dangles that are too short
            lines = DeleteDangles(lines, largetolerance);


            return lines.ToList();
        }

        /// <summary>
        /// computes dublicates only between the first line input
        /// </summary>
        /// <param name="lines"></param>
        /// <param name="smalltolerance"></param>
        /// <returns></returns>
        public static List<ILineString> DeleteDublicates(IEnumerable<ILineString> lines, IEnumerable<ILineString> lockedlines, double smalltolerance)
        {
            //conserve userdata that is inside linestring objects

            //explode the lines to segments
            List<LineSegmentData> segments = ExplodeToSegments(Flatten(lines).Cast<ILineString>().ToList());
            List<LineSegmentData> lockedsegments = ExplodeToSegments(Flatten(lockedlines).Cast<ILineString>().ToList());
            return DissolveSegmentsGrouped(DeleteDublicates(segments, lockedsegments, smalltolerance)).ToList();

        }

        public static List<ILineString> CleanUp(IEnumerable<IGeometry> geometries, double smalltolerance,
            double largetolerance)
        {
            List<ILineString> linestrings = new List<ILineString>();
            foreach(IGeometry g in geometries)
            {
                linestrings.AddRange(g.GetLineStrings());
            }
            return CleanUp(linestrings, smalltolerance, largetolerance);
        }

        /// <summary>
        /// flatten all geom to z zero
        /// </summary>
        /// <param name="geometries"></param>
        /// <returns></returns>
        public static List<IGeometry> Flatten(IEnumerable<IGeometry> geometries)
        {
            List<IGeometry> geomout = new List<IGeometry>();
            foreach (IGeometry geom in geometries)
            {
                IGeometry geomclone = geom.Copy();
                for (int i = 0; i < geomclone.Coordinates.Count(); i++)
                {
                    geomclone.Coordinates[i].CoordinateValue = new CoordinateZ(geomclone.Coordinates[i].X,
                        geomclone.Coordinates[i].Y, 0);
                }
                geomout.Add(geomclone);
            }
            return geomout;
        }

        public enum Orientation { CW, CCW }
        /// <summary>
        /// change origin so that the etc first segment is in the direction of origin
        /// </summary>
        /// <param name="ring"></param>
        /// <param name="origin"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        public static ILinearRing ChangeOrigin(ILinearRing ring, Coordinate origin, double tolerance, Orientation orientation)
        {
            ring = DeleteZeroLengthSegments(new IGeometry[] { ring }).First() as ILinearRing;
            List<Coordinate> coos = ring.Coordinates.ToList();
            Coordinate o = coos.Where(x => x.Distance(origin) < tolerance).OrderBy(x => x.Distance(origin)).FirstOrDefault();
            if (o == null) { throw new Exception("origin not in ring"); }
            int originindex = coos.IndexOf(o);
            return ChangeOrigin(ring, originindex, orientation);
        }


        /// <summary>
        /// change origin so that the etc first segment is in the direction of origin
        /// </summary>
        /// <param name="ring"></param>
        /// <param name="origin"></param>
        /// <returns></returns>
        public static ILinearRing ChangeOrigin(ILinearRing ring, int origin, Orientation orientation)
        {
            if (origin >= ring.Coordinates.Count())
            {
                throw new Exception("origin not in ring");
            }
            Coordinate o = ring.Coordinates[origin];
            ring = DeleteZeroLengthSegments(new IGeometry[] { ring }).First() as ILinearRing;
            //the origin's index in the ring without its repeated vertexes
            origin = Array.FindIndex(ring.Coordinates, x => x.Equals2D(o));
            Coordinate[] cs = ring.Coordinates;
            List<Coordinate> newcoos = new List<Coordinate>();
            for (int i = origin; i < cs.Length - 1; i++)
            {
                newcoos.Add(cs[i]);
            }
            for (int i = 0; i <= origin; i++)
            {
                newcoos.Add(cs[i]);
            }
            ring = new LinearRing(newcoos.ToArray());
            if ((orientation == Orientation.CCW && ring.IsCCW == false) || (orientation == Orientation.CW && ring.IsCCW == true))
            {
                ring = ring.Reverse() as ILinearRing;
            }
            return ring;
        }

        /// <summary>
        /// Snap every vertex to the nearest vertex in the set of vertexes
        /// </summary>
        /// <param name="lines"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        public static List<ILineString> Snap(IEnumerable<ILineString> lines, double tolerance)
        {
            KdTree<Coordinate> kdTree = new KdTree<Coordinate>();
            List<ILineString> outlines = new List<ILineString>();
            foreach (ILineString line in lines)
            {
                List<Coordinate> coos = new List<Coordinate>();
                for (int i = 0; i < line.NumPoints; i++)
                {
                    Coordinate coo = line.Coordinates[i];
                    coos.Add(SnapCoordinate(coo, kdTree, tolerance));
                }
                outlines.Add(new LineString(coos.ToArray()) { UserData = line.UserData });
            }
            return outlines;
        }

        public static List<LineSegmentData> Snap(IEnumerable<LineSegmentData> segments, double tolerance)
        {
            KdTree<Coordinate> kdTree = new KdTree<Coordinate>();
            List<LineSegmentData> outseg = new List<LineSegmentData>();
            foreach (LineSegmentData line in segments)
            {
                outseg.Add(new LineSegmentData(SnapCoordinate(line.P0, kdTree, tolerance), SnapCoordinate(line.P1, kdTree, tolerance), line.UserData));
            }
            return outseg;
        }

        /// <summary>
        /// nodes all lines which intersect , forms node set from all 1d geoms closest coordinates
        /// </summary>
        /// <param name="coos"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        public static List<ILineString> NodeLines(IEnumerable<IGeometry> baselines, IEnumerable<IGeometry> linestonode, double tolerance)
        {
            List<Coordinate> coos;
            return NodeLines(baselines, linestonode, tolerance, out coos);
        }


        /// <summary>
        /// nodes all lines which intersect , forms node set from all 1d geoms closest coordinates
        /// </summary>
        /// <param name="coos"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        public static List<ILineString> NodeLines(IEnumerable<IGeometry> baselines, IEnumerable<IGeometry> linestonode, double tolerance, out List<Coordinate> outCoords)
        {
            STRtree<Coordinate> tree = baselines.GetRTreeOfAllGeometryCoordinates();

            List<ILineString> outlines = new List<ILineString>();
            outCoords = new List<Coordinate>();
            foreach (IGeometry linestonodeg in linestonode)
            {
                foreach (ILineString iterator in linestonodeg.GetLineStrings())
                {
                    ILineString newline = GetNodedLine(iterator, tree, tolerance, ref outCoords);
                    newline.UserData = linestonodeg.UserData;
                    outlines.Add(newline);
                }
            }
            return outlines;
        }


        /// <summary>
        /// nodes all lines which intersect , forms node set from all 1d geoms closest coordinates
        /// </summary>
        /// <param name="coos"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        public static List<IGeometry> NodeGeometries(IEnumerable<IGeometry> baselines, IEnumerable<IGeometry> linestonode, double tolerance)
        {
            List<Coordinate> coos;
            return NodeGeometries(baselines, linestonode, tolerance, out coos);
        }


        /// <summary>
        /// nodes all lines and polygons which intersect , forms node set from all 1d geoms closest coordinates
        /// </summary>
        /// <param name="coos"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        public static List<IGeometry> NodeGeometries(IEnumerable<IGeometry> baselines, IEnumerable<IGeometry> GeometriesToNode, double tolerance, out List<Coordinate> outCoords)
        {
            STRtree<Coordinate> tree = baselines.GetRTreeOfAllGeometryCoordinates();
            outCoords = new List<Coordinate>();
            List<IGeometry> outgeoms = new List<IGeometry>();
            foreach (IGeometry geom in GeometriesToNode)
            {
                List<IGeometry> newgeom = new List<IGeometry>();
                for (int i = 0; i < geom.NumGeometries; i++)
                {
                    IGeometry geomn = geom.GetGeometryN(i);
                    if (geomn.OgcGeometryType == OgcGeometryType.LineString)
                    {
                        ILinearRing ring = geomn as ILinearRing;
                        if (ring != null)
                        {
                            newgeom.Add(GetNodedLine(ring, tree, tolerance, ref outCoords));
                        }
                        else
                        {
                            newgeom.Add(GetNodedLine(geomn as ILineString, tree, tolerance, ref outCoords));
                        }
                    }
                    else if (geomn.OgcGeometryType == OgcGeometryType.Polygon)
                    {
                        IPolygon poly = geomn as IPolygon;
                        ILinearRing shell = GetNodedLine(poly.Shell, tree, tolerance, ref outCoords) as ILinearRing;
                        List<ILinearRing> holes = new List<ILinearRing>();
                        foreach (ILinearRing hole in poly.Holes)
                        {
                            holes.Add(GetNodedLine(hole, tree, tolerance, ref outCoords) as ILinearRing);
                        }
                        newgeom.Add(new NetTopologySuite.Geometries.Polygon(shell, holes.ToArray()));
                    }
                }
                outgeoms.Add(newgeom.Union());
            }
            return outgeoms;
        }

        private static ILineString GetNodedLine(ILineString line, STRtree<Coordinate> tree, double tolerance, ref List<Coordinate> outCoords)
        {
            //create new coordinatelist for the new linestring
            List<Coordinate> newcoos = line.Coordinates.ToList().Where(x => x != null).ToList();
            //check if not a singular point 
            if (newcoos.Count > 1)
            {
                //iterate through the newline:
                int i = 0;
                do
                {
                    Coordinate p1 = newcoos[i];
                    Coordinate p2 = newcoos[i + 1];
                    //check if there is a close coordinate to either endpoint and snap them:
                    Coordinate cn1 = tree.Query(new Envelope(p1.X - tolerance, p1.X + tolerance,
                        p1.Y - tolerance, p1.Y + tolerance)).OrderBy(x => x.Distance(p1)).FirstOrDefault();
                    Coordinate cn2 = tree.Query(new Envelope(p2.X - tolerance, p2.X + tolerance,
                        p2.Y - tolerance, p2.Y + tolerance)).OrderBy(x => x.Distance(p2)).FirstOrDefault();
                    if (cn1 != null) { newcoos[i] = cn1; }
                    if (cn2 != null) { newcoos[i + 1] = cn2; }

                    //create an envelope which contains the possible closest coordinate:
                    LineSegment seg = new LineSegment(newcoos[i], newcoos[i + 1]);
                    Envelope env = new Envelope(seg.P0, seg.P1);
                    env.ExpandBy(tolerance);
                    Coordinate cn = tree.Query(env).Where(x => x.Distance(seg.P0) >= tolerance && x.Distance(seg.P1) >= tolerance && seg.Distance(x) < tolerance).FirstOrDefault();
                    //if found, add to newline and create a new linestring for the next two vertexes
                    if (cn != null)
                    {
                        newcoos.Insert(i + 1, cn);
                        if (outCoords != null)
                        {
                            outCoords.Add(cn);
                        }
                    }
                    else
                    i++;                    
                    //or else loop up one step to do the next line
                } while (i < newcoos.Count - 1);

                if (line is ILinearRing)
                {
                    return new LinearRing(newcoos.ToArray());
                }
                else
                {
                    return new LineString(newcoos.ToArray());
                }
            }
            else
            {
                throw new Exception("linestring with less than 2 vertices!");
            }
        }


        /// <summary>
        /// removes all consecutive identical coordinates in each geometry. returns the union of the modified geometries 
        /// </summary>
        /// <param name="geometries"></param>
        /// <returns></returns>
        public static List<IGeometry> DeleteZeroLengthSegments(IEnumerable<IGeometry> geometries)
        {
            List<IGeometry> outgeoms = new List<IGeometry>();
            foreach (IGeometry geom in geometries)
            {
                List<IGeometry> newgeom = new List<IGeometry>();
                IGeometry outgeom;
                for (int i = 0; i < geom.NumGeometries; i++)
                {                    
                    IGeometry geomn = geom.GetGeometryN(i);
                    if (geomn.OgcGeometryType == OgcGeometryType.LineString)
                    {
                        newgeom.Add(DeleteZeroLengthSegments(geomn as ILineString));
                    }
                    else if (geomn.OgcGeometryType == OgcGeometryType.Polygon)
                    {
                        IPolygon poly = geomn as IPolygon;
                        ILinearRing shell = DeleteZeroLengthSegments(poly.ExteriorRing) as ILinearRing;
                        List<ILinearRing> holes = new List<ILinearRing>();
                        foreach (ILinearRing hole in poly.Holes)
                        {
                            holes.Add(DeleteZeroLengthSegments(hole) as ILinearRing);
                        }
                        newgeom.Add(new NetTopologySuite.Geometries.Polygon(shell,holes.ToArray()));
                    }
                    else
                    {
                        newgeom.Add(geomn);
                    }
                }
                newgeom = newgeom.Where(x => x != null).ToList();
                outgeom = newgeom.Union();
                if (outgeom != null)
                {
                    outgeom.UserData = geom.UserData;
                    outgeoms.Add(outgeom);
                }
            }            
            return outgeoms;
        }

        /// <summary>
        /// breaks all lines at their crossings, where a line ends at the crossing
        /// </summary>
        /// <param name="lineStrings"></param>
        public static List<LineSegmentData> BreakCrossing(IEnumerable<ILineString> lineStrings)
        {
            return BreakCrossing(ExplodeToSegments(lineStrings).ToList());
        }

        /// <summary>
        /// breaks all lines at their crossings, where a line ends at the crossing
        /// </summary>
        /// <param name="lineStrings"></param>
        public static List<LineSegmentData> BreakCrossing(List<LineSegmentData> segments)
        {
            double snaptolerance = 0.00000001; //tiny tolerance for snapping intersecting points 

            RobustLineIntersector isect = new RobustLineIntersector();
            isect.PrecisionModel = GeometryFactory.PrecisionModel;

            List<Coordinate> allsegmentcoos = new List<Coordinate>();
            foreach(LineSegmentData seg in segments)
            {
                allsegmentcoos.Add(seg.P0);
                allsegmentcoos.Add(seg.P1);
            }
            STRtree<LineSegmentData> rtreeseg = GetRTree(segments);
            List<Coordinate> coos = new List<Coordinate>();
            //compute intersecting points:
            foreach (LineSegmentData segment in segments)
            {
                Envelope env = new Envelope(segment.P0, segment.P1);
                foreach (LineSegmentData ints in rtreeseg.Query(env))
                {
                    isect.ComputeIntersection(segment.P0, segment.P1, ints.P0, ints.P1);
                    if (isect.HasIntersection && isect.IsInteriorIntersection())
                    {
                        Coordinate a = isect.GetIntersection(0);
                        a = new CoordinateZ(a.X, a.Y, 0);
                        coos.Add(a);
                    }
                }
            }
            //create a tree of all vertexes:
            STRtree<Coordinate> rtree = allsegmentcoos.GetRTree();
            int i = 0;
            while (i < coos.Count)
            {
                //check if some vertx is already there in the line strings:
                Coordinate coo = coos[i];
                Coordinate c = rtree.Query(new Envelope(coo.X - snaptolerance, coo.X + snaptolerance, coo.Y - snaptolerance, coo.Y + snaptolerance)).OrderBy(x => x.Distance(coo)).FirstOrDefault();
                if (c != null)
                {
                    coos.Remove(coo);
                }
                else { i++; }
            }
            allsegmentcoos.AddRange(coos);
            segments = ComputeSemiIntersections(segments,allsegmentcoos,snaptolerance);
            return segments;
        }

        /// <summary>
        /// deletes all the lines in _lines which are dangles and shorter than the given tolerance, will not delete closed lines
        /// </summary>
        /// <param name="tolerance"></param>
        public static List<ILineString> DeleteDangles(IEnumerable<ILineString> lineStrings, double tolerance)
        {
            Polygonizer poly = new Polygonizer();
            foreach (ILineString ls in lineStrings)
            {
                poly.Add(ls);
            }
            List<ILineString> dangles = poly.GetDangles().Where(x => x.Length < tolerance).ToList();
            List<ILineString> output = lineStrings.ToList();
            output.RemoveAll(x => dangles.Contains(x));
            return output;
        }

        public static List<ILineString> DissolveSegmentsGrouped(IEnumerable<LineSegmentData> segments)
        {
            List<ILineString> outlines = new List<ILineString>();
            IEnumerable<IGrouping<object, LineSegmentData>> groups = segments.GroupBy(x => x.UserData);
            PrecisionModel precisionmodel = new PrecisionModel(1000000);
            foreach (IGrouping<object, LineSegmentData> iterator in groups)
            {
                List<ILineString> dissolved = DissolveSegments(iterator.Cast<NetTopologySuite.Geometries.LineSegment>().ToList(), precisionmodel);
                dissolved.ForEach(x => x.UserData = iterator.Key);
                outlines.AddRange(dissolved);
            }
            return outlines;
        }

        /// <summary>
        /// dissolves createan optimized way of merging linear geometries which have large amounts of segments
        /// </summary>
        /// <param name="segments"></param>
        /// <returns></returns>
        public static List<ILineString> DissolveSegments(IEnumerable<LineSegmentData> segments)
        {
            List<ILineString> outsegs = new List<ILineString>();
            double integermultiplier = 1000000;
            PrecisionModel precisionmodel = new PrecisionModel(integermultiplier);
            double lockedSegmentTolerance = 1 / (integermultiplier * integermultiplier);

            STRtree<LineSegmentData> tree = GetRTree(segments);

            foreach (ILineString ls in DissolveSegments(segments.Cast<NetTopologySuite.Geometries.LineSegment>().ToList(), precisionmodel))
            {
                List<LineSegmentData> queried = new List<LineSegmentData>();
                foreach (LineSegmentData seg in ExplodeToSegments(ls))
                {
                    Envelope env = new Envelope(seg.P0, seg.P1);
                    env.ExpandBy(1 / integermultiplier);
                    foreach (LineSegmentData read in tree.Query(env))
                    {
                        //here also sort for userdata also as a prioritty mechanis, so the line with the data
                        //which we want to keep is dissolved into the new geometry
                        if ((read.P0.DistanceSquare(seg.P0) < lockedSegmentTolerance && read.P1.DistanceSquare(seg.P1) < lockedSegmentTolerance) ||
                            (read.P0.DistanceSquare(seg.P1) < lockedSegmentTolerance && read.P1.DistanceSquare(seg.P0) < lockedSegmentTolerance))                        
                        {
                            queried.Add(read);
                        }
                    }
                }
                outsegs.AddRange(DissolveSegmentsGrouped(queried));
            }
            return outsegs;
        }

        /// <summary>
        /// dissolve segments around a certain point
        /// </summary>
        /// <param name="segments"></param>
        /// <returns></returns>
        public static List<ILineString> DissolveSegments(IEnumerable<NetTopologySuite.Geometries.LineSegment> segments)
        {
            LineMerger lm = new LineMerger();
            //The strange thing about jts merger, is that you have to add all the linestrings to merger
            //and then extract from the object, it does not output anything while adding
            segments.ToList().ForEach(x => lm.Add(x.ToGeometry(GeometryFactory)));
            return lm.GetMergedLineStrings().Select(x => x as ILineString).ToList();
        }

        public static List<ILineString> DissolveSegments(IEnumerable<NetTopologySuite.Geometries.LineSegment> segments, PrecisionModel precisionModelForReduce)
        {
            LineMerger lm = new LineMerger();
            //The strange thing about jts merger, is that you have to add all the linestrings to merger
            //and then extract from the object, it does not output anything while adding
            segments.ToList().ForEach(x => lm.Add(NetTopologySuite.Precision.GeometryPrecisionReducer.Reduce(
                x.ToGeometry(GeometryFactory),precisionModelForReduce)));
            return lm.GetMergedLineStrings().Select(x => x as ILineString).ToList();
        }


        /// <summary>
        /// deletion of segments that are not longer than the tolerance
        /// </summary>
        /// <returns></returns>
        public static List<NetTopologySuite.Geometries.LineSegment> DeleteShort(IEnumerable<NetTopologySuite.Geometries.LineSegment> segments, double tolerance)
        {
            //keep the segments that are longer than the tolerance
            return segments.Where(x => x.Length > tolerance).ToList();
        }

        /// <summary>
        /// deletes segments that overlap, so that merger may remain conservative, 
        /// it is very crucial that afterwards all crossing line vertexes are connected together 
        /// with break crossing function and then dissolved together with some dissolve function
        /// User data is conserved for all kept segments
        /// </summary>
        /// <param name="segments"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        public static List<LineSegmentData> DeleteDublicates(IEnumerable<LineSegmentData> segments, double tolerance)
        {
            int removed;
            return DeleteDublicates(segments, tolerance, out removed);
        }

        public static List<LineSegmentData> DeleteDublicates(IEnumerable<LineSegmentData> segments, IEnumerable<LineSegmentData> lockedsegments,
            double tolerance)
        {
            List<NetTopologySuite.Geometries.LineSegment> cuts = segments.Select(x =>
                  x.P0.X <= x.P1.X ? new LineSegmentData(x.P0, x.P1, x.UserData) :
                  new LineSegmentData(x.P1, x.P0, x.UserData)).Cast<NetTopologySuite.Geometries.LineSegment>().ToList();
            List<NetTopologySuite.Geometries.LineSegment> locked = lockedsegments.Select(x =>
                  x.P0.X <= x.P1.X ? new LineSegmentData(x.P0, x.P1, x.UserData) :
                  new LineSegmentData(x.P1, x.P0, x.UserData)).Cast<NetTopologySuite.Geometries.LineSegment>().ToList();
            int removed;
            return DeleteDublicatesGivenOrderedSegments(cuts, locked, tolerance, out removed).Cast<LineSegmentData>().ToList();
        }

        public static List<LineSegmentData> DeleteDublicates(IEnumerable<LineSegmentData> segments, double tolerance, out int removed)
        {
            return DeleteDublicatesGivenOrderedSegments(segments.Select(x =>
                  x.P0.X <= x.P1.X ? new LineSegmentData(x.P0, x.P1,x.UserData) :
                  new LineSegmentData(x.P1, x.P0, x.UserData)).Cast<NetTopologySuite.Geometries.LineSegment>().ToList(), tolerance, out removed).Cast<LineSegmentData>().ToList();
        }

        public static List<NetTopologySuite.Geometries.LineSegment> DeleteDublicates(IEnumerable<NetTopologySuite.Geometries.LineSegment> segments, double tolerance, out int removed)
        {
            return DeleteDublicatesGivenOrderedSegments(segments.Select(x =>
                  x.P0.X <= x.P1.X ? new NetTopologySuite.Geometries.LineSegment(x.P0, x.P1) :
                  new NetTopologySuite.Geometries.LineSegment(x.P1, x.P0)).ToList(), tolerance, out removed);
        }

        /// <summary>
        /// explode to list of linesegs, 
        /// </summary>
        /// <param name="lineStrings"></param>
        /// <returns></returns>
        public static List<LineSegmentData> ExplodeToSegments(IEnumerable<ILineString> lineStrings)
        {
            List<LineSegmentData> segments = new List<LineSegmentData>();
            foreach (ILineString l in lineStrings)
            {
                segments.AddRange(ExplodeToSegments(l));
            }
            return segments;
        }

        public static List<LineSegmentData> ExplodeToSegments(ILineString ls)
        {
            List<LineSegmentData> segments = new List<LineSegmentData>();
            for (int i = 0; i < ls.NumPoints - 1; i++)
            {
                segments.Add(new LineSegmentData(ls.Coordinates[i], ls.Coordinates[i + 1], ls.UserData));
            }
            return segments;
        }

        /// <summary>
        /// Snaps the coordinate to a close other coordinate in the tree, 
        /// otherwise adds the coordinate to the tree if there are no close coordinates
        /// </summary>
        /// <param name="kdTree"></param>
        /// <param name="coo"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        private static Coordinate SnapCoordinate(Coordinate coo, KdTree<Coordinate> kdTree, double tolerance)
        {
            Envelope env = new Envelope(coo, coo);
            env.ExpandBy(tolerance);
            ICollection<KdNode<Coordinate>> kdNodes = kdTree.Query(env);
            if (kdNodes == null || kdNodes.Any() == false)
            {
                kdTree.Insert(coo);
                return coo;
            }
            //output the nearest node found
            return kdNodes.OrderBy(x => x.Coordinate.Distance(coo)).First().Coordinate;
        }

        /// <summary>
        /// deletes all points which are identical to each other in consecutive order
        /// </summary>
        /// <param name="geometry"></param>
        /// <returns></returns>
        private static ILineString DeleteZeroLengthSegments(ILineString poly)
        {
            List<Coordinate> coos = poly.Coordinates.ToList().Where(x => x != null).ToList();
            List<Coordinate> newpoly = new List<Coordinate>();
            for (int i = 0; i < coos.Count; i++)
            {
                //if only a few vertexes, or different vertex, add a new vertex
                if (newpoly.Any() == false || newpoly.Last().Equals2D(coos[i]) == false)
                {
                    newpoly.Add(coos[i]);
                }
            }
            if (newpoly.Count > 1)
            {
                if (poly is ILinearRing)
                {
                    LinearRing l = new LinearRing(newpoly.ToArray());
                    l.UserData = poly.UserData;
                    return l;
                }
                else
                {
                    LineString l = new LineString(newpoly.ToArray());
                    l.UserData = poly.UserData;
                    return l;
                }
            }
            else { return null; }
        }


        /// <summary>
        /// the segments have to be in order to work
        /// replaces all identical segments (within tolerance) with one segment, 
        /// </summary>
        /// <param name="segments"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        private static List<NetTopologySuite.Geometries.LineSegment> DeleteDublicatesGivenOrderedSegments(List<NetTopologySuite.Geometries.LineSegment> segments,
            double tolerance, out int removed)
        {            
            return DeleteDublicatesGivenOrderedSegments(segments, null, tolerance, out removed);
        }


        private static List<NetTopologySuite.Geometries.LineSegment> DeleteDublicatesGivenOrderedSegments(List<NetTopologySuite.Geometries.LineSegment> segments,
            List<NetTopologySuite.Geometries.LineSegment> lockedsegments, double tolerance, out int removed)
        {
            if(lockedsegments == null) { lockedsegments = new List<NetTopologySuite.Geometries.LineSegment>(); }
            if (segments.Any(x => x.P1.X < x.P0.X)) { throw new Exception("P0.X must be less or equal to P1.X"); }
            if (lockedsegments.Any(x => x.P1.X < x.P0.X)) { throw new Exception("P0.X must be less or equal to P1.X"); }

            SortedList<int, LineSegmentData> locked = new SortedList<int, LineSegmentData>();
            int i = 1;
            //add the locked segments to hash list for identifying if from cut or locked, initally not necessary to use datasegments,
            //but to ensure comparation capability regardless of the objext type.
            foreach(NetTopologySuite.Geometries.LineSegment leg in lockedsegments)
            {
                if (leg.GetType() == typeof(LineSegmentData))
                {
                    ((LineSegmentData)leg).Index = i;
                    locked.Add(i, (LineSegmentData)leg);
                    i++;
                }
            }
            List<NetTopologySuite.Geometries.LineSegment> sortedSegments = new List<NetTopologySuite.Geometries.LineSegment>(segments);
            sortedSegments.AddRange(lockedsegments);
            sortedSegments = sortedSegments
                .OrderBy(x => x.P0.X)
                .ThenBy(x => x.P0.Y)
                .ThenBy(x => x.P1.X)
                .ThenBy(x => x.P1.Y).ToList();
            Dictionary<int, NetTopologySuite.Geometries.LineSegment> processed = new Dictionary<int, NetTopologySuite.Geometries.LineSegment>();
            double tolerancesq = tolerance * tolerance;
            removed = 0;
            for (int i1 = 0; i1 < sortedSegments.Count; i1++)
            {
                NetTopologySuite.Geometries.LineSegment cseg = sortedSegments[i1];
                //get a range of segments :                
                int i2 = Math.Max(i1 - 1, 0);
                bool isdup = false;
                while (i2 > 0 && (cseg.P0.X - sortedSegments[i2].P0.X) < tolerance)
                {
                    i2--;
                    if (i2 <= 0) { break; }
                }
                NetTopologySuite.Geometries.LineSegment fseg = null;
                int dupeindex = 0;
                for (int i3 = i2; i3 < i1; i3++)
                {
                    fseg = sortedSegments[i3];
                    dupeindex = i3;
                    if ((cseg.P0.DistanceSquare(fseg.P0) < tolerancesq && cseg.P1.DistanceSquare(fseg.P1) < tolerancesq) || //both points distances under tolerance
                        (cseg.P0.DistanceSquare(fseg.P1) < tolerancesq && cseg.P1.DistanceSquare(fseg.P0) < tolerancesq))
                    {
                        isdup = true;
                        break;
                    }
                }
                if (isdup)
                {
                    if (cseg.GetType() == typeof(LineSegmentData)
                        && fseg.GetType() == typeof(LineSegmentData))
                    {
                        /* 
                        now its decided which one of the two segments is removed when dups are detected
                        if both are locked => both are left
                        if only one is locked, locked is kept , 
                        if none are locked, the one that has not been processed is removed*/
                        LineSegmentData curseg = (LineSegmentData)cseg;
                        LineSegmentData qseg =  (LineSegmentData)fseg;
                        if (locked.ContainsKey(curseg.Index) && locked.ContainsKey(qseg.Index))
                        {
                            processed.Add(i1, cseg);
                        }
                        else if (locked.ContainsKey(curseg.Index) 
                            && locked.ContainsKey(qseg.Index) == false) //switch out the locked one
                        {
                            processed.Add(i1, cseg);
                            processed.Remove(dupeindex);
                            removed++;
                        }
                        else
                        {
                            removed++;
                        }
                    }
                    else if (lockedsegments.Contains(cseg) && lockedsegments.Contains(fseg))
                    {
                        processed.Add(i1, cseg);
                    }
                    else if (lockedsegments.Contains(cseg)==true && lockedsegments.Contains(fseg)==false)
                    {
                        processed.Add(i1, cseg);
                        processed.Remove(dupeindex);
                        removed++;
                    }
                    else { removed++; }
                }
                else
                { processed.Add(i1, cseg); }
            }
            return processed.Values.ToList();
        }

        /// <summary>
        /// does not create intersections, just computes vertexes on segments which intersect
        /// this is the way to connect linestrings together to networks
        /// </summary>
        /// <param name="seg"></param>
        /// <param name="allpoints"></param>
        /// <param name="toler"></param>
        /// <returns></returns>
        private static List<LineSegmentData> ComputeSemiIntersections(List<LineSegmentData> segments,
            List<Coordinate> allpoints, double toler)
        {
            KdTree<Coordinate> kd = allpoints.GetKDTree(toler);
            SortedList<int, LineSegmentData> outsegs = new SortedList<int, LineSegmentData>();
            int i = 0;
            for (i = 0; i < segments.Count; i++)
            {
                LineSegmentData seg = segments[i];
                seg.Index = i;
                outsegs.Add(i, seg);
            }
            int maxindex = outsegs.Count;
            i = 0;
            while (i < outsegs.Count)
            {
                LineSegmentData seg = outsegs[outsegs.Keys[i]];
                Envelope env = new Envelope(seg.P0, seg.P1);
                env.ExpandBy(toler);
                KdNode<Coordinate> node = kd.Query(env).Where(x => x.Coordinate.Distance(seg.P0) >= toler && 
                   x.Coordinate.Distance(seg.P1) >= toler && seg.Distance( 
                    x.Coordinate) < toler).FirstOrDefault();
                if (node != null)
                {
                    maxindex++;
                    LineSegmentData s0 = new LineSegmentData(seg.P0, node.Coordinate,seg.UserData) { Index = maxindex };
                    maxindex++;
                    LineSegmentData s1 = new LineSegmentData(node.Coordinate, seg.P1, seg.UserData) { Index = maxindex };
                    outsegs.Remove(seg.Index);
                    outsegs.Add(s0.Index, s0);
                    outsegs.Add(s1.Index, s1);
                }
                else { i++; }
            }

            return outsegs.Values.ToList();
        }

        private static STRtree<LineSegmentData> GetRTree(IEnumerable<LineSegmentData> segments)
        {
            STRtree<LineSegmentData> rtree = new STRtree<LineSegmentData>();
            foreach (LineSegmentData seg in segments)
            {
                InsertIntoTree(rtree, seg);
            }
            return rtree;
        }

        private static void InsertIntoTree(STRtree<LineSegmentData> tree, LineSegmentData segment)
        {
            tree.Insert(new Envelope(segment.P0, segment.P1), segment);
        }

    }
}
