using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.IO;
using System.Text;
using System.Windows.Forms;
using GeoAPI.Geometries;
using GeoAPI.IO;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO;
using SharpMap.Data;
using SharpMap.Data.Providers;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.EditorInput;
using Gssoft.Gscad.Geometry;
using ShapeType = SharpMap.Data.Providers.ShapeType;
using Gssoft.Gscad.Colors;

namespace KtimaDGM
{
    public static class ShapefileUtil
    {
        public class ReadOptions
        {
            public CentroidOption CentroidOption = new CentroidOption();
            public LayerToChoose LayerToChoose = new LayerToChoose();
            public ElevationOption ElevationOption = new ElevationOption();
            public string Codepage;
        }

        public class ParametersOptions
        {
            public ShapeGeometryTypeEnum ShpType;
            public List<string> ColumnNames = new List<string>();
            public string Cpg;
            public List<string> NumericColumnNames = new List<string>();
            public List<string> Layers = new List<string>();
        }

        public class LayerToChoose
        {
            public string ShpLayer;
            public string DwgLayer;
        }

        public class CentroidOption
        {
            public CentroidTypeEnum CentroidType { get; set; }
            public string CentroidTextField;
            public string Layer { get; set; }
            public double TextHeight;
        }

        public class ElevationOption
        {
            public string ElevationFromShp { get; set; }
            public double DefaultElevation { get; set; }
        }

        public enum ShapeGeometryTypeEnum
        {
            Polygon,
            Line,
            Point
        }

        public enum CentroidTypeEnum
        {
            Text,
            Point,
            None
        }

        /// <summary>
        /// Asks for a shapefile and the options to read it with, and draws its features.
        /// </summary>
        public static void ReadFromShapeFile()
        {
            throw new NotImplementedException("KTM_ReadFromShapefile");
        }

        /// <summary>
        /// Asks for a GeoJSON file and draws its features.
        /// </summary>
        public static void ReadFromJson()
        {
            throw new NotImplementedException("KTM_ReadFromJson");
        }

        public static ParametersOptions GetParameters(string file)
        {
            var result = new ParametersOptions();

            NetTopologySuite.NtsGeometryServices.Instance = new NetTopologySuite.NtsGeometryServices();

            var shp = new ShapeFile(file);
            var shpType = shp.ShapeType;

            if (shp.GetFeatureCount() == 0) return null;

            foreach (DataColumn dc in shp.GetFeature(0).Table.Columns)
            {

                if (IsNumeric(dc))
                {
                    result.NumericColumnNames.Add(dc.ColumnName);
                }

                result.ColumnNames.Add(dc.ColumnName);
            }

            switch (shpType)
            {
                case ShapeType.Point:
                case ShapeType.PointM:
                case ShapeType.PointZ:
                case ShapeType.Multipoint:
                case ShapeType.MultiPointM:
                case ShapeType.MultiPointZ:
                    result.ShpType = ShapeGeometryTypeEnum.Point;
                    break;
                case ShapeType.PolyLine:
                case ShapeType.PolyLineM:
                case ShapeType.PolyLineZ:
                    result.ShpType = ShapeGeometryTypeEnum.Line;
                    break;

                case ShapeType.Polygon:
                case ShapeType.PolygonM:
                case ShapeType.PolygonZ:
                    result.ShpType = ShapeGeometryTypeEnum.Polygon;
                    break;
                default:
                    throw new Exception("Shapefile is null or multipatch, it isn't being supperted");
            }

            result.Cpg = shp.CodepageFromCpg();
            result.Layers = Active.ListofAllLayers();
            return result;
        }

        public static List<Entity> ReadFromShapefile(string file, ReadOptions options, PromptStatus promptStat, bool cropOut, bool createHatch, NetTopologySuite.Geometries.Polygon geomPolygon = null)
        {
            NetTopologySuite.NtsGeometryServices.Instance = new NetTopologySuite.NtsGeometryServices();

            var shp = NewShapeFile(file, options.Codepage);

            var entities = new List<Entity>();

            if (shp.GetFeatureCount() == 0)
                return entities;
            
            var dataSet = ExecuteQueryShp(shp).dataSet;

            for (int i = 0; i < dataSet.Tables[0].Rows.Count; i++)
            {
                var ft = (FeatureDataRow)dataSet.Tables[0].Rows[i];
                string layer;

                if (!string.IsNullOrEmpty(options.LayerToChoose.ShpLayer))
                {
                    layer = ft[options.LayerToChoose.ShpLayer].ToString();
                    try
                    {
                        Active.CreateLayer(layer);
                    }
                    catch (Exception)
                    {
                       layer = "0";
                    }
                }
                else
                {
                    layer = options.LayerToChoose.DwgLayer;
                }

                double elev;

                if (!string.IsNullOrEmpty(options.ElevationOption.ElevationFromShp))
                {
                    elev = Convert.ToDouble(ft[options.ElevationOption.ElevationFromShp]);
                }
                else
                {
                    elev = options.ElevationOption.DefaultElevation;
                }
                IGeometry ShpGeometry = ft.Geometry;
                for (int j = 0; j < ShpGeometry.NumGeometries; j++)
                {
                    var geom = ShpGeometry.GetGeometryN(j);

                    IGeometry ActualGeometry = geom;
                    if (promptStat == PromptStatus.None)
                    {
                        entsListFromBox(options, entities, ft, layer, elev, ActualGeometry,  createHatch);

                    }
                    else
                    {
                        if (geomPolygon.Intersects(geom) || geomPolygon.Contains(geom))
                        {
                            //we have to plot only the intersection polygon
                            if (cropOut)
                            {
                                var intersectionResult = geomPolygon.Intersection(geom);

                                ActualGeometry = intersectionResult;
                            }

                            entsListFromBox(options, entities, ft, layer, elev, ActualGeometry, createHatch, cropOut);

                        } //if geom is fully/partially in an intersect region, then plot the shapefile polygon
                        else continue;
                        
                    }
                }
            }

            return entities;
        }
        public static (ShapeFile shapeFile, FeatureDataSet dataSet) ExecuteQueryShp(ShapeFile shp, NetTopologySuite.Geometries.Polygon geomPolygon = null)
        {
            FeatureDataSet ds = new FeatureDataSet();

            var boundingBox = new Envelope(new Envelope(Double.MinValue, Double.MaxValue, Double.MinValue, Double.MaxValue));

            if(geomPolygon != null)
                boundingBox = geomPolygon.EnvelopeInternal;


            using (shp)
            {
                shp.DoTrueIntersectionQuery = true;
                shp.Open();
                if(geomPolygon==null)
                    shp.ExecuteIntersectionQuery(boundingBox, ds);
                shp.Close();
            }

            return (shp,ds);
        }


        /// <summary>
        /// Add entity to list of entities
        /// </summary>
        /// <param name="options"></param>
        /// <param name="entities"></param>
        /// <param name="ft"></param>
        /// <param name="layer"></param>
        /// <param name="elev"></param>
        /// <param name="geom"></param>
        /// <param name="cropOut"></param>
        /// <param name="createHatch"></param>
        private static void entsListFromBox(ReadOptions options, List<Entity> entities, FeatureDataRow ft, string layer, double elev, IGeometry geom, bool createHatch, bool cropOut = false)
        {
            if (geom.OgcGeometryType == OgcGeometryType.Point)
            {
                entities.Add(GetCentroid(geom.InteriorPoint.Coordinate, options, ft, layer, elev));
            }
            else if (geom.OgcGeometryType == OgcGeometryType.LineString)
            {
                foreach (var ent in Active.LowReverseConverter.GetEntities(geom))
                {
                    //first write the layer
                    AppendLayerAndElevationToEnt(entities, elev, ent, layer);
                    if (createHatch)
                    {
                        Active.CreateHatch(layer, "SOLID", 1, Active.LowReverseConverter.GetEntities(geom).Cast<Polyline>().ToList());
                    }
                }
            }
            else
            {
                foreach (var ent in Active.LowReverseConverter.GetEntities(geom))
                {
                    //first write the layer
                    AppendLayerAndElevationToEnt(entities, elev, ent, layer);
                        if (createHatch)
                        {
                            Active.CreateHatch(layer, "SOLID", 1, Active.LowReverseConverter.GetEntities(geom).Cast<Polyline>().ToList());
                        }
                 }
            }

            if (geom.OgcGeometryType == OgcGeometryType.Polygon)
            {
                if (options.CentroidOption.CentroidType != CentroidTypeEnum.None)
                {
                    foreach (var polygon in Classes.Dasika.ExtractPolygons(geom))
                    {
                        entities.Add(GetCentroid(polygon.InteriorPoint.Coordinate, options, ft, options.CentroidOption.Layer, elev));
                    }
                }
            }
        }

        private static void AppendLayerAndElevationToEnt(List<Entity> entities, double elev, Entity ent, string layer)
        {
            ent.Layer = layer;

            switch (ent.GetType().Name)
            {
                case "Polyline":
                    ((Polyline)ent).Elevation = elev;
                    break;
                case "DBPoint":
                    ((DBPoint)ent).Position = new Point3d(((DBPoint)ent).Position.X, ((DBPoint)ent).Position.Y, elev);
                    break;
            }
            entities.Add(ent);
        }

        private static NetTopologySuite.Geometries.Polygon GetPolygon(Polyline pl)
        {
            var coor = Active.LowConverter.GetGeometry(pl).Coordinates;
            if (coor.Last().Equals2D(coor.Skip(coor.Length - 2).FirstOrDefault()))
            {
                coor = coor.Take(coor.Length - 1).ToArray();
            }
            return new NetTopologySuite.Geometries.Polygon(new LinearRing(coor));
        }

        private static Entity GetCentroid(Coordinate coordinate, ReadOptions options, FeatureDataRow ft, string layer, double elev)
        {
            Entity ent;
            var p = new Point3d(coordinate.X, coordinate.Y, elev);

            switch (options.CentroidOption.CentroidType)
            {
                case CentroidTypeEnum.Point:
                    ent = new DBPoint(p);
                    break;
                case CentroidTypeEnum.Text:
                    ent = new DBText
                    {
                        Position = p,
                        Layer = layer,
                        TextString = ft[options.CentroidOption.CentroidTextField].ToString(),
                        Height = options.CentroidOption.TextHeight
                    };
                    break;
                default:
                    return null;
            }

            return ent;
        }

        private static bool IsNumeric(DataColumn col)
        {
            if (col == null)
                return false;

            var numericTypes = new[]
            {
                typeof(byte), typeof(decimal), typeof(double),
                typeof(short), typeof(int), typeof(long), typeof(sbyte),
                typeof(float), typeof(ushort), typeof(uint), typeof(ulong)
            };

            return numericTypes.Contains(col.DataType);
        }

        private static string CodepageFromCpg(this SharpMap.Data.Providers.ShapeFile shp)
        {
            var pathsf = shp.Filename;
            var pathcpg = Path.Combine(Path.GetDirectoryName(pathsf), Path.GetFileNameWithoutExtension(pathsf)) +
                          ".cpg";

            if (File.Exists(pathcpg))
            {
                using (var sr = new StreamReader(pathcpg))
                {
                    var cpg = sr.ReadLine();
                    sr.Close();

                    if (GetEncodings().Contains(cpg)) return cpg;
                    if (GetEncodings().Contains("windows-" + cpg)) return "windows-" + cpg;
                }
            }

            return null;
        }

        public static List<string> GetEncodings()
        {
            return Encoding.GetEncodings().Select(x => x.Name).OrderBy(x => x).ToList();
        }

        public static ShapeFile NewShapeFile(string file, string codepage = "")
        {
            var shp = new ShapeFile(file);

            string cpgPath = null;

            if (!string.IsNullOrEmpty(shp.CodepageFromCpg()))
            {
                cpgPath =
                    Path.Combine(Path.GetDirectoryName(file), Path.GetFileNameWithoutExtension(file)) + ".cpg";
            }

            if (string.IsNullOrEmpty(cpgPath))
            {
                if (!string.IsNullOrEmpty(codepage))
                {
                    try
                    {
                        shp.Encoding = Encoding.GetEncoding(codepage);
                    }
                    catch (Exception)
                    {
                        throw new Exception("codepage not recognized");
                    }
                }
            }
            else shp.Encoding = Encoding.GetEncoding(codepage);

            return shp;
        }
    }
}
