/*
 * Builds NetTopologySuite spatial indexes from coordinates, geometries or feature rows, and reads
 * their contents back as lists. The lists come from a query with an envelope spanning the whole
 * double range. A KdTree or STRtree built here should be filled before it is queried.
 */
namespace Sydevex.Maps.Extensions
{
    using System.Collections.Generic;
    using System.Linq;

    using NetTopologySuite.Geometries;
    using NetTopologySuite.IO;
    using GeoAPI.Geometries;
    using NetTopologySuite.Index.Strtree;
    using NetTopologySuite.Index.KdTree;
    using SharpMap.Data;

    public static class IndexExtensions
    {
        /// <summary>
        /// A point within toler of one already inserted is merged into that node, so ToList can
        /// return fewer coordinates than were inserted.
        /// </summary>
        public static KdTree<Coordinate> GetKDTree(this IEnumerable<Coordinate> points, double toler)
        {
            KdTree<Coordinate> kdtree = new KdTree<Coordinate>(toler);
            foreach (var item in points)            
                kdtree.Insert(item, item);           
            return kdtree;
        }

        public static STRtree<Coordinate> GetRTree(this IEnumerable<Coordinate> coordinates)
        {
            // An STRtree is packed on its first query and rejects inserts after that, so all items
            // go in first.
            STRtree<Coordinate> rtree = new STRtree<Coordinate>();
            foreach (var item in coordinates)            
                rtree.Insert(new Envelope(item, item), item);
            return rtree;
        }

        public static STRtree<IGeometry> GetRTree(this IEnumerable<IGeometry> geometries)
        {
            STRtree<IGeometry> rtree = new STRtree<IGeometry>();
            foreach(var item in geometries)
            {
                rtree.Insert(item.EnvelopeInternal, item);
            }
            return rtree;
        }

        public static STRtree<FeatureDataRow> GetRTree(this FeatureDataTable featuredatatable)
        {
            STRtree<FeatureDataRow> rtree = new STRtree<FeatureDataRow>();
            // Each row is indexed by its geometry's envelope, so every row must have a geometry.
            foreach (FeatureDataRow item in featuredatatable.Rows)
            {
                rtree.Insert(item.Geometry.EnvelopeInternal, item);
            }
            return rtree;
        }

        public static STRtree<Coordinate> GetRTreeOfAllGeometryCoordinates(this IEnumerable<IGeometry> geometries)
        {
            List<Coordinate> coordinates = new List<Coordinate>();
            foreach (var item in geometries)
            {
                coordinates.AddRange(item.Coordinates);
            }
            // Duplicate coordinates from different geometries are each inserted, unlike in the
            // KdTree.
            return GetRTree(coordinates);
        }
        
        public static List<Coordinate> ToList(this KdTree<Coordinate> tree)
        {
            // An envelope from double.MinValue to double.MaxValue on both axes covers every stored
            // node; the coordinate stored as each node's data is returned.
            var env = new Envelope(double.MinValue, double.MaxValue, double.MinValue, double.MaxValue);
            return tree.Query(env).Select(x => x.Data).ToList();
        }
        
        public static List<IGeometry> ToList(this STRtree<IGeometry> tree)
        {
            var env = new Envelope(double.MinValue, double.MaxValue, double.MinValue, double.MaxValue);
            return tree.Query(env).Select(x => x).ToList();
        }      
    }
}
