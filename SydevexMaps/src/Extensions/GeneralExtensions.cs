/*
 * Geometry and layer helpers built on NetTopologySuite and SharpMap. They attach coordinate
 * transformations to layers, turn a 3D line into distance/elevation profiles, reproject envelopes
 * and turn them into polygons. Other helpers flatten multi-part geometries into their parts, pull
 * out line strings and rings, and copy feature tables into lists. Explode is the base that
 * Explode<T> and GetLineStrings build on.
 */
namespace Sydevex.Maps.Extensions
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using NetTopologySuite;
    using NetTopologySuite.Geometries;
    using NetTopologySuite.IO;
    using GeoAPI.Geometries;
    using SharpMap.Data;
    using Sydevex.Maps.Transforms;
    using ProjNet.CoordinateSystems;
    using GeoAPI.CoordinateSystems.Transformations;
    using SharpMap.Layers;
    using ProjNet.CoordinateSystems.Transformations;
    using GeoAPI.CoordinateSystems;


    public static class GeneralExtensions
    {
        /// <summary>
        /// Transforms layer from layerProjection to mapProjection and assign these transformations to input layer
        /// </summary>
        /// <param name="layer"></param>
        /// <param name="layerCoordinateSystem"></param>
        /// <param name="mapCoordinateSystem"></param>
        public static void AssignTransformationToMapCS(this Layer layer, ICoordinateSystem layerCoordinateSystem = null, ICoordinateSystem mapCoordinateSystem = null)
        {
            if (layerCoordinateSystem == null)
            {
                layerCoordinateSystem = Predefined.GreekGrid;
            }
            if (mapCoordinateSystem == null)
            {
                mapCoordinateSystem = ProjectedCoordinateSystem.WebMercator;
            }

            ProjNet.CoordinateSystems.Transformations.CoordinateTransformationFactory transformFactory = new ProjNet.CoordinateSystems.Transformations.CoordinateTransformationFactory();
            // Both directions are built so that the layer can map data to the map and map queries
            // back to the data.
            ICoordinateTransformation transform = transformFactory.CreateFromCoordinateSystems(layerCoordinateSystem, mapCoordinateSystem);
            ICoordinateTransformation reversetransform = transformFactory.CreateFromCoordinateSystems(mapCoordinateSystem, layerCoordinateSystem);

            // The SRID is set before the type check, so a layer of an unsupported type keeps this
            // new SRID when the exception is thrown.
            layer.SRID = (int)layerCoordinateSystem.AuthorityCode;
            if (layer is VectorLayer || layer is LabelLayer)
            {
                layer.CoordinateTransformation = transform;
                layer.ReverseCoordinateTransformation = reversetransform;                
            }
            else if (layer is GdalRasterLayer)
            {
                GdalRasterLayer raster = (GdalRasterLayer)layer;
                raster.Projection = layerCoordinateSystem.WKT;
                raster.ReprojectToCoordinateSystem(mapCoordinateSystem);
            }
            else
                throw new System.NotImplementedException();
        }

        /// <summary>
        /// Turns a line with Z values into profile lines where X is the planar distance along the
        /// original line and Y is the elevation. A coordinate with NaN Z splits the profile, and a
        /// run with a single valid point is dropped.
        /// </summary>
        public static List<ILineString> GetProfile(this ILineString line)
        {
            List<ILineString> result = new List<ILineString>();
            // Distance is added whenever i advances, so this always holds the along-line distance
            // to coordinate i. Example: (0,0,NaN),(3,4,10),(6,8,12) skips the first point at
            // distance 0 and gives one profile (5,10),(10,12).
            double prevAccumDist = 0.0;

            int i = 0;
            while (i < line.NumPoints)
            {
                // Skips coordinates with NaN Z while still adding their segment lengths, so later
                // profile X values stay true distances.
                while (i < line.NumPoints && double.IsNaN(line.Coordinates[i].Z))
                {
                    i++;
                    if(i< line.NumPoints)
                        prevAccumDist += line.Coordinates[i].Distance(line.Coordinates[i - 1]);
                }

                List<Coordinate> coords = new List<Coordinate>();
                while (i < line.NumPoints && !double.IsNaN(line.Coordinates[i].Z))
                {
                    coords.Add(new Coordinate(prevAccumDist, line.Coordinates[i].Z));
                    i++;
                    if (i < line.NumPoints)
                        prevAccumDist += line.Coordinates[i].Distance(line.Coordinates[i - 1]);
                }
                if (coords.Count > 1)
                    result.Add(new LineString(coords.ToArray()));

            }

            return result;
        }

        /// <summary>
        /// Only the four corners are transformed, and the result is the axis-aligned box around
        /// their images. Edges that curve under the transform are not sampled.
        /// </summary>
        public static Envelope Transform(this Envelope envelope, IMathTransform mathTransform)
        {            
            var ptsTrans = new List<Coordinate>() { 
                new Coordinate(envelope.MinX, envelope.MinY), 
                new Coordinate(envelope.MaxX, envelope.MinY),
                new Coordinate(envelope.MaxX, envelope.MaxY),
                new Coordinate(envelope.MinX, envelope.MaxY),
            }.Select(x => mathTransform.Transform(x.X, x.Y)).Select(t => new Coordinate(t.Item1, t.Item2)).ToArray();
            
            double minx = ptsTrans.Min(x => x.X);
            double miny = ptsTrans.Min(x => x.Y);
            
            double maxx = ptsTrans.Max(x => x.X);
            double maxy = ptsTrans.Max(x => x.Y);
            return new Envelope(minx, maxx, miny, maxy);
        }

        public static IPolygon ToPolygon(this Envelope env)
        {
            double minx = env.MinX;
            double miny = env.MinY;

            double maxx = env.MaxX;
            double maxy = env.MaxY;

            // The ring runs minx,miny up to maxy, across to maxx and back down, and repeats the
            // first point to close it.
            return new Polygon(new LinearRing(new Coordinate[] { new Coordinate(minx, miny), new Coordinate(minx, maxy), new Coordinate(maxx, maxy), new Coordinate(maxx, miny), new Coordinate(minx, miny) }));
        }

        /// <summary>
        /// Squared planar distance without the square root, for comparing distances. Example: (0,0)
        /// to (3,4) gives 25.
        /// </summary>
        public static double DistanceSquare(this Coordinate coordinate, Coordinate other)
        {
            double dx = coordinate.X - other.X;
            double dy = coordinate.Y - other.Y;
            return dx * dx + dy * dy;
        }

        public static IGeometry Union(this IEnumerable<IGeometry> geometries)
        {
            // The sequence may be enumerated several times here. A single geometry is returned as
            // the same instance without a union, and an empty sequence gives null.
            if (geometries.Count() > 1)
                return new NetTopologySuite.Geometries.GeometryCollection(geometries.ToArray()).Union();
            else if (geometries.Count() == 1)
                return geometries.First();
            else
                return null;
        }

        /// <summary>
        /// Copies the rows in index order.
        /// </summary>
        public static List<FeatureDataRow> ToList(this FeatureDataTable table)
        {
            List<FeatureDataRow> result = new List<FeatureDataRow>();
            for(int i =0; i< table.Count; i++)
            {
                result.Add(table[i]);
            }
            return result;
        }
        
        /// <summary>
        /// Copies each row's geometry in index order; a row without geometry adds its null value.
        /// </summary>
        public static List<IGeometry> ToGeometryList(this FeatureDataTable table)
        {
            List<IGeometry> result = new List<IGeometry>();
            for (int i = 0; i < table.Count; i++)
            {
                result.Add(table[i].Geometry);
            }
            return result;
        }

        /// <summary>
        /// Flattens a geometry into its parts by recursing into any part with more than one member,
        /// and drops empty parts. A part with one member is kept as it is, even if it is itself a
        /// collection. The type filter applies only to the kept parts, and each part gets its
        /// immediate parent's UserData, replacing its own.
        /// </summary>
        public static List<IGeometry> Explode(this IGeometry geom, OgcGeometryType? oftype = null)
        {
            if (geom == null) return null;
            List<IGeometry> l = new List<IGeometry>();
            for (int n = 0; n <= geom.NumGeometries - 1; n++)
            {
                IGeometry g = geom.GetGeometryN(n);
                if (g.NumGeometries > 1)
                    l.AddRange(Explode(g, oftype));
                else
                {
                    if (oftype.HasValue && oftype != g.OgcGeometryType)
                        continue;

                    if (!g.IsEmpty)
                    {
                        g.UserData = geom.UserData;
                        l.Add(g);
                    }
                }
            }
            return l;
        }

        /// <summary>
        /// Explodes with no type filter, then keeps the parts assignable to T.
        /// </summary>
        public static List<T> Explode<T>(this IGeometry geom) where T : IGeometry
        {
            return Explode(geom).OfType<T>().ToList();
        }
        
        /// <summary>
        /// Returns all the linestring/polygon exterior/polygon interor of geomertry
        /// </summary>
        /// <param name="geometry"></param>
        /// <returns></returns>
        public static List<ILineString> GetLineStrings(this IGeometry geometry)
        {
            if (geometry == null) return null;
                List<ILineString> lineStrings = new List<ILineString>();

            foreach (var item in geometry.Explode(OgcGeometryType.Polygon).Cast<IPolygon>())
            {
                lineStrings.Add(item.ExteriorRing);
                lineStrings.AddRange(item.InteriorRings);
            }

            foreach (var item in geometry.Explode().OfType<ILineString>())
            {
                lineStrings.Add(item);
            }
            return lineStrings;
        }
     }
}
