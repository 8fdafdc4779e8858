/*
 * Reads the features of a shapefile or a GeoJSON file, asks the user through editor prompts how to
 * draw them, and turns them into drawing entities. Both entry points first collect the column
 * names, numeric columns, geometry kind, codepage and drawing layers into a ParametersOptions.
 * GetReadOptions then turns that into a ReadOptions plus crop and hatch choices, and the
 * FeatureDataTable goes to ReadFeatures. ReadFeatures splits every feature into parts and
 * optionally filters or clips them against a crop polygon. AddEntities converts each part, sets
 * its layer and elevation, and adds hatches and centroid marks. A shapefile's encoding comes from
 * a .cpg beside it when that file names a known encoding, otherwise from the codepage the user
 * typed.
 */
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
        /// <summary>
        /// Holds the user's answers from GetReadOptions. Codepage stays null unless the file named
        /// no usable codepage; an empty string means the .dbf keeps the provider's default
        /// encoding.
        /// </summary>
        public class ReadOptions
        {
            public CentroidOption CentroidOption = new CentroidOption();
            public LayerToChoose LayerToChoose = new LayerToChoose();
            public ElevationOption ElevationOption = new ElevationOption();
            public string Codepage;
        }

        /// <summary>
        /// Describes what the file offers before any prompting. Cpg is null when no usable codepage
        /// was found, and that is what makes GetReadOptions ask for one.
        /// </summary>
        public class ParametersOptions
        {
            public ShapeGeometryTypeEnum ShpType;
            public List<string> ColumnNames = new List<string>();
            public string Cpg;
            public List<string> NumericColumnNames = new List<string>();
            public List<string> Layers = new List<string>();
        }

        /// <summary>
        /// GetReadOptions fills only one of the two fields. ShpLayer names a column whose
        /// per-feature value is the layer; DwgLayer is a single layer for every feature.
        /// ReadFeatures checks ShpLayer first.
        /// </summary>
        public class LayerToChoose
        {
            public string ShpLayer;
            public string DwgLayer;
        }

        /// <summary>
        /// Layer is used only for marks at polygon centroids; point features get their mark on the
        /// feature's own layer.
        /// </summary>
        public class CentroidOption
        {
            public CentroidTypeEnum CentroidType { get; set; }
            public string CentroidTextField;
            public string Layer { get; set; }
            public double TextHeight;
        }

        /// <summary>
        /// A non-empty ElevationFromShp names a numeric column read per feature, and it overrides
        /// DefaultElevation.
        /// </summary>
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
            OpenFileDialog openFileDialog = new OpenFileDialog() { Filter = "*.shp|*.shp" };
            if (openFileDialog.ShowDialog() != DialogResult.OK) return;
            string file = openFileDialog.FileName;

            // GetParameters returns null only for a file with no features; an unsupported shape
            // type throws instead.
            var parameters = GetParameters(file);
            if (parameters == null)
            {
                Active.Editor.WriteMessage("\nΤο Shapefile δεν περιέχει κανένα αντικείμενο");
                return;
            }

            if (!GetReadOptions(parameters, parameters.ShpType == ShapeGeometryTypeEnum.Polygon, out ReadOptions options, out PromptStatus promptStat, out NetTopologySuite.Geometries.Polygon geomPolygon, out bool cropOut, out bool createHatch))
                return;

            var entities = ReadFromShapefile(file, options, promptStat, cropOut, createHatch, geomPolygon);
            Active.AppendEntities(entities);
            Active.Editor.WriteMessage("\nΣχεδιάστηκαν {0} οντότητες", entities.Count);
        }

        /// <summary>
        /// Asks for a GeoJSON file and draws its features.
        /// </summary>
        public static void ReadFromJson()
        {
            OpenFileDialog openFileDialog = new OpenFileDialog() { Filter = "*.geojson;*.json|*.geojson;*.json" };
            if (openFileDialog.ShowDialog() != DialogResult.OK) return;

            var table = ReadJsonFeatures(openFileDialog.FileName);
            if (table.Count == 0)
            {
                Active.Editor.WriteMessage("\nΤο αρχείο δεν περιέχει κανένα αντικείμενο");
                return;
            }

            // GeoJSON text is UTF-8, so no codepage is asked
            var parameters = new ParametersOptions { Cpg = Encoding.UTF8.WebName, Layers = Active.ListofAllLayers() };
            // The numeric columns become the keywords offered by the elevation prompt.
            foreach (DataColumn dc in table.Columns)
            {
                if (IsNumeric(dc))
                {
                    parameters.NumericColumnNames.Add(dc.ColumnName);
                }
                parameters.ColumnNames.Add(dc.ColumnName);
            }
            // A file that mixes kinds counts as Point when any point exists, then as Polygon,
            // otherwise as Line. For example, polygons plus one point give Point, yet hasPolygons
            // stays true, so the hatch and centroid-layer prompts still appear.
            var types = table.Cast<FeatureDataRow>().Select(x => x.Geometry.OgcGeometryType).ToList();
            var hasPolygons = types.Any(x => x == OgcGeometryType.Polygon || x == OgcGeometryType.MultiPolygon);
            if (types.Any(x => x == OgcGeometryType.Point || x == OgcGeometryType.MultiPoint))
                parameters.ShpType = ShapeGeometryTypeEnum.Point;
            else if (hasPolygons)
                parameters.ShpType = ShapeGeometryTypeEnum.Polygon;
            else
                parameters.ShpType = ShapeGeometryTypeEnum.Line;

            if (!GetReadOptions(parameters, hasPolygons, out ReadOptions options, out PromptStatus promptStat, out NetTopologySuite.Geometries.Polygon geomPolygon, out bool cropOut, out bool createHatch))
                return;

            var entities = ReadFeatures(table, options, promptStat, cropOut, createHatch, geomPolygon);
            Active.AppendEntities(entities);
            Active.Editor.WriteMessage("\nΣχεδιάστηκαν {0} οντότητες", entities.Count);
        }

        /// <summary>
        /// The features of a GeoJSON file as a table: a column for each property name, a row with its geometry for each feature.
        /// </summary>
        internal static FeatureDataTable ReadJsonFeatures(string file)
        {
            NetTopologySuite.Features.FeatureCollection features;
            using (var reader = new Newtonsoft.Json.JsonTextReader(new StreamReader(file)))
            {
                features = GeoJsonSerializer.Create().Deserialize<NetTopologySuite.Features.FeatureCollection>(reader);
            }

            var table = new FeatureDataTable { TableName = Path.GetFileNameWithoutExtension(file) };
            // A column's type comes from the first feature that has that property. A bool stays
            // bool. Strings, dates, nulls and values that are not IConvertible make a string
            // column. Any other IConvertible, such as an integer, makes a double column. So a
            // property first seen as null is a string column for every row.
            foreach (var feature in features.Where(x => x.Attributes != null))
            {
                foreach (var name in feature.Attributes.GetNames().Where(x => !table.Columns.Contains(x)))
                {
                    var value = feature.Attributes[name];
                    var type = value is bool ? typeof(bool) : value is string || value is DateTime || value == null || !(value is IConvertible) ? typeof(string) : typeof(double);
                    table.Columns.Add(name, type);
                }
            }

            // Features without geometry get no row, even though their properties already shaped
            // the columns above.
            foreach (var feature in features.Where(x => x.Geometry != null))
            {
                var row = table.NewRow();
                row.Geometry = feature.Geometry;
                foreach (var name in feature.Attributes?.GetNames() ?? new string[0])
                {
                    var value = feature.Attributes[name];
                    // A null becomes DBNull, and a string column stores ToString() of whatever
                    // value arrives.
                    row[name] = value == null ? DBNull.Value : table.Columns[name].DataType == typeof(string) ? value.ToString() : value;
                }
                table.AddRow(row);
            }

            return table;
        }

        /// <summary>
        /// Asks through the editor how to read the features: their layer (from a column or a drawing layer), their
        /// centroid mark (and its layer when there are polygons), elevation, codepage (when the file names none),
        /// an optional crop polygon and a hatch. False when the user cancels.
        /// </summary>
        private static bool GetReadOptions(ParametersOptions parameters, bool hasPolygons, out ReadOptions options, out PromptStatus promptStat, out NetTopologySuite.Geometries.Polygon geomPolygon, out bool cropOut, out bool createHatch)
        {
            // Every out value gets a default first, so each early false return leaves them all
            // defined. A promptStat of None with a null geomPolygon is what ReadFeatures reads as
            // no crop.
            options = new ReadOptions();
            promptStat = PromptStatus.None;
            geomPolygon = null;
            cropOut = false;
            createHatch = false;

            // GetKeyword returns null when the prompt is cancelled. Every prompt below treats null
            // or a non-OK status as cancelling the whole read.
            var layerFrom = GetKeyword("\nLayer των οντοτήτων από στήλη του αρχείου ή layer του σχεδίου", "Layer", "Column", "Layer");
            if (layerFrom == null) return false;
            if (layerFrom == "Column")
            {
                options.LayerToChoose.ShpLayer = GetKeyword("\nΣτήλη με το layer", null, parameters.ColumnNames.ToArray());
                if (options.LayerToChoose.ShpLayer == null) return false;
            }
            else
            {
                options.LayerToChoose.DwgLayer = GetLayer("\nLayer του σχεδίου", parameters.Layers);
                if (options.LayerToChoose.DwgLayer == null) return false;
            }

            // the points of a point file are drawn as their centroid mark, so it can't be None
            options.CentroidOption.CentroidType = CentroidTypeEnum.None;
            if (parameters.ShpType != ShapeGeometryTypeEnum.Line)
            {
                // The first entry is also the default: Point for point files and None for polygon
                // files.
                var types = parameters.ShpType == ShapeGeometryTypeEnum.Point
                    ? new[] { CentroidTypeEnum.Point.ToString(), CentroidTypeEnum.Text.ToString() }
                    : new[] { CentroidTypeEnum.None.ToString(), CentroidTypeEnum.Text.ToString(), CentroidTypeEnum.Point.ToString() };
                var centroid = GetKeyword("\nΚεντροειδές", types[0], types);
                if (centroid == null) return false;
                // Each keyword's text equals an enum member name, so Enum.Parse maps it straight
                // back.
                options.CentroidOption.CentroidType = (CentroidTypeEnum)Enum.Parse(typeof(CentroidTypeEnum), centroid);
            }

            if (options.CentroidOption.CentroidType == CentroidTypeEnum.Text)
            {
                options.CentroidOption.CentroidTextField = GetKeyword("\nΣτήλη του κειμένου", null, parameters.ColumnNames.ToArray());
                if (options.CentroidOption.CentroidTextField == null) return false;

                // The height must be positive; pressing Enter takes 1.
                var heightOpts = new PromptDoubleOptions("\nΎψος κειμένου") { AllowNegative = false, AllowZero = false, DefaultValue = 1 };
                var height = Active.Editor.GetDouble(heightOpts);
                if (height.Status != PromptStatus.OK) return false;
                options.CentroidOption.TextHeight = height.Value;
            }

            // Only data with polygons asks for a separate centroid layer; point marks are drawn on
            // the feature's layer.
            if (options.CentroidOption.CentroidType != CentroidTypeEnum.None && hasPolygons)
            {
                options.CentroidOption.Layer = GetLayer("\nLayer των κεντροειδών", parameters.Layers);
                if (options.CentroidOption.Layer == null) return false;
            }

            // Each numeric column is a keyword, so the user either types a number or picks a
            // column. A keyword answer stores the column name and leaves DefaultElevation at 0.
            var elevOpts = new PromptDoubleOptions("\nΥψόμετρο ή στήλη υψομέτρου") { DefaultValue = 0 };
            foreach (var column in parameters.NumericColumnNames)
            {
                elevOpts.Keywords.Add(column);
            }
            var elev = Active.Editor.GetDouble(elevOpts);
            if (elev.Status == PromptStatus.Keyword)
                options.ElevationOption.ElevationFromShp = elev.StringResult;
            else if (elev.Status == PromptStatus.OK)
                options.ElevationOption.DefaultElevation = elev.Value;
            else return false;

            // Asked only when the file named no usable codepage. The loop repeats until the answer
            // is either empty, meaning keep the .dbf default, or an exact name from GetEncodings.
            if (string.IsNullOrEmpty(parameters.Cpg))
            {
                var encodings = GetEncodings();
                do
                {
                    var cp = Active.Editor.GetString(new PromptStringOptions("\nCodepage του αρχείου (Enter: του .dbf)"));
                    if (cp.Status != PromptStatus.OK) return false;
                    options.Codepage = cp.StringResult;
                } while (!string.IsNullOrEmpty(options.Codepage) && !encodings.Contains(options.Codepage));
            }

            var cropOpts = new PromptEntityOptions("\nΕπιλέξτε κλειστή Polyline για αποκοπή <όλο το αρχείο>") { AllowNone = true };
            cropOpts.SetRejectMessage("\nΗ οντότητα που επιλέξατε δεν είναι Polyline");
            cropOpts.AddAllowedClass(typeof(Polyline), true);
            // Repeats until a closed polyline is picked. Enter ends the loop with no crop and
            // promptStat None; any other non-OK status cancels. promptStat keeps the last status,
            // so it is OK exactly when geomPolygon is set.
            while (geomPolygon == null)
            {
                var per = Active.Editor.GetEntity(cropOpts);
                promptStat = per.Status;
                if (per.Status == PromptStatus.None) break;
                if (per.Status != PromptStatus.OK) return false;

                using (Transaction t = Active.Database.TransactionManager.StartTransaction())
                {
                    var pl = (Polyline)t.GetObject(per.ObjectId, OpenMode.ForRead);
                    // A polyline whose start and end points coincide counts as closed even without
                    // the Closed flag.
                    if (pl.Closed || pl.StartPoint == pl.EndPoint)
                        geomPolygon = GetPolygon(pl);
                    else
                        Active.Editor.WriteMessage("\nΗ Polyline δεν είναι κλειστή");
                }
            }
            if (geomPolygon != null)
            {
                // Asked only when a crop boundary exists. Yes clips each part to the boundary; No
                // keeps whole parts that touch it.
                var crop = GetKeyword("\nΑποκοπή των οντοτήτων στο όριο", "No", "Yes", "No");
                if (crop == null) return false;
                cropOut = crop == "Yes";
            }

            if (hasPolygons)
            {
                var hatch = GetKeyword("\nΔημιουργία hatch", "No", "Yes", "No");
                if (hatch == null) return false;
                createHatch = hatch == "Yes";
            }

            return true;
        }

        /// <summary>
        /// Offers the keywords with an optional default, where null means none. Returns the chosen
        /// keyword, or null when the prompt status is not OK.
        /// </summary>
        private static string GetKeyword(string message, string defaultKeyword, params string[] keywords)
        {
            var opts = new PromptKeywordOptions(message);
            foreach (var keyword in keywords)
            {
                opts.Keywords.Add(keyword);
            }
            opts.Keywords.Default = defaultKeyword;
            var res = Active.Editor.GetKeywords(opts);
            return res.Status == PromptStatus.OK ? res.StringResult : null;
        }

        /// <summary>
        /// Asks a layer name (Enter: 0); a name the drawing lacks becomes a new layer.
        /// </summary>
        private static string GetLayer(string message, List<string> layers)
        {
            // Enter takes layer 0. Adding a newly created name to the caller's list, the same
            // parameters.Layers used by both layer prompts, keeps a later prompt from creating it
            // again.
            var res = Active.Editor.GetString(new PromptStringOptions(message) { AllowSpaces = true, DefaultValue = "0", UseDefaultValue = true });
            if (res.Status != PromptStatus.OK) return null;
            if (!layers.Contains(res.StringResult))
            {
                Active.CreateLayer(res.StringResult);
                layers.Add(res.StringResult);
            }
            return res.StringResult;
        }

        /// <summary>
        /// Returns null for a file with zero features. Column names are read from the table of the
        /// first feature. Shape types outside the point, line and polygon families throw.
        /// </summary>
        public static ParametersOptions GetParameters(string file)
        {
            var result = new ParametersOptions();

            // Replaces the process-wide NTS geometry services instance before any shapefile
            // geometry is built; ReadFromShapefile does the same.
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

            // Multipoint files count as Point, and ReadFeatures later splits out each of their
            // points.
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

        /// <summary>
        /// Opens the file with the chosen codepage, queries every feature, and draws the resulting
        /// table. A file with no features gives an empty list.
        /// </summary>
        public static List<Entity> ReadFromShapefile(string file, ReadOptions options, PromptStatus promptStat, bool cropOut, bool createHatch, NetTopologySuite.Geometries.Polygon geomPolygon = null)
        {
            NetTopologySuite.NtsGeometryServices.Instance = new NetTopologySuite.NtsGeometryServices();

            var shp = NewShapeFile(file, options.Codepage);

            var entities = new List<Entity>();

            if (shp.GetFeatureCount() == 0)
                return entities;
            
            // No crop polygon is passed, so the query box spans all coordinates; cropping happens
            // afterwards in ReadFeatures.
            var dataSet = ExecuteQueryShp(shp).dataSet;

            return ReadFeatures(dataSet.Tables[0], options, promptStat, cropOut, createHatch, geomPolygon);
        }

        /// <summary>
        /// The entities of a table's features, read with the options (the shapefile's and the GeoJSON file's alike).
        /// </summary>
        internal static List<Entity> ReadFeatures(FeatureDataTable table, ReadOptions options, PromptStatus promptStat, bool cropOut, bool createHatch, NetTopologySuite.Geometries.Polygon geomPolygon)
        {
            var entities = new List<Entity>();

            for (int i = 0; i < table.Rows.Count; i++)
            {
                var ft = (FeatureDataRow)table.Rows[i];
                string layer;

                // The layer column's value becomes the layer name and is created if needed. A name
                // that CreateLayer rejects falls back to layer 0.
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
                // Multi-part geometries are handled part by part. For example, a MultiPolygon of
                // three polygons yields three passes, each with the same layer and elevation.
                for (int j = 0; j < ShpGeometry.NumGeometries; j++)
                {
                    var geom = ShpGeometry.GetGeometryN(j);

                    IGeometry ActualGeometry = geom;
                    // A status of None means no crop boundary was picked. Otherwise the status was
                    // OK and geomPolygon is set.
                    if (promptStat == PromptStatus.None)
                    {
                        AddEntities(options, entities, ft, layer, elev, ActualGeometry,  createHatch);

                    }
                    else
                    {
                        // Parts that neither intersect nor lie inside the boundary are skipped.
                        if (geomPolygon.Intersects(geom) || geomPolygon.Contains(geom))
                        {
                            //we have to plot only the intersection polygon
                            if (cropOut)
                            {
                                // Clipping can change the geometry type; for example, a polygon
                                // cut into two pieces becomes a MultiPolygon. AddEntities then
                                // takes its general branch and adds no centroid marks for that
                                // part.
                                var intersectionResult = geomPolygon.Intersection(geom);

                                ActualGeometry = intersectionResult;
                            }

                            AddEntities(options, entities, ft, layer, elev, ActualGeometry, createHatch, cropOut);

                        } //if geom is fully/partially in an intersect region, then plot the shapefile polygon
                        else continue;
                        
                    }
                }
            }

            return entities;
        }
        /// <summary>
        /// Fills a new data set with the features that intersect the box. By default the box spans
        /// double.MinValue to double.MaxValue on both axes and covers everything; when geomPolygon
        /// is given, its envelope is used instead. The shapefile is opened and closed around the
        /// single query.
        /// </summary>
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
        private static void AddEntities(ReadOptions options, List<Entity> entities, FeatureDataRow ft, string layer, double elev, IGeometry geom, bool createHatch, bool cropOut = false)
        {
            // A point part becomes only a centroid mark on the feature's layer, and the interior
            // point of a point is the point itself.
            if (geom.OgcGeometryType == OgcGeometryType.Point)
            {
                // no centroid mark (None) draws nothing for a point
                var centroid = GetCentroid(geom.InteriorPoint.Coordinate, options, ft, layer, elev);
                if (centroid != null) entities.Add(centroid);
            }
            else if (geom.OgcGeometryType == OgcGeometryType.LineString)
            {
                // Each converted entity gets the layer and elevation. With createHatch, a hatch is
                // requested for each entity, built from a fresh conversion of the whole geometry.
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
                // Polygons and every other geometry type, including clipped collections, go
                // through the same conversion.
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

            // Centroid marks go on the centroid layer, one for each polygon extracted from the
            // geometry. Each sits at an interior point, so it lies inside even a concave polygon.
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

        /// <summary>
        /// Matches the exact runtime type name, so only a Polyline gets its Elevation set and only
        /// a DBPoint gets its Z replaced. Other entity types keep their own heights, and every
        /// entity is added to the list.
        /// </summary>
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
            // Drops a final coordinate that repeats the one before it in 2D, ignoring Z, before
            // the ring is built. For example, A B C A A becomes A B C A.
            if (coor.Last().Equals2D(coor.Skip(coor.Length - 2).FirstOrDefault()))
            {
                coor = coor.Take(coor.Length - 1).ToArray();
            }
            return new NetTopologySuite.Geometries.Polygon(new LinearRing(coor));
        }

        /// <summary>
        /// Builds a DBPoint or a DBText at the coordinate, lifted to the elevation. Text uses the
        /// row's value in the text column at the chosen height. None yields null; AddEntities skips
        /// null for points and checks for None before calling for polygons.
        /// </summary>
        private static Entity GetCentroid(Coordinate coordinate, ReadOptions options, FeatureDataRow ft, string layer, double elev)
        {
            Entity ent;
            var p = new Point3d(coordinate.X, coordinate.Y, elev);

            switch (options.CentroidOption.CentroidType)
            {
                case CentroidTypeEnum.Point:
                    ent = new DBPoint(p) { Layer = layer };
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

        /// <summary>
        /// True only for the built-in integer and floating types and for decimal. A null column,
        /// strings, dates and bools are not numeric.
        /// </summary>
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

        /// <summary>
        /// Reads the first line of the .cpg next to the .shp and returns it if it is an encoding
        /// name. Otherwise it retries with a windows- prefix, so a bare number N maps to windows-N
        /// when that name exists. A missing file or unknown text gives null.
        /// </summary>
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

        /// <summary>
        /// Returns the names reported by Encoding.GetEncodings on this machine, sorted. Callers
        /// match against them with case-sensitive Contains.
        /// </summary>
        public static List<string> GetEncodings()
        {
            return Encoding.GetEncodings().Select(x => x.Name).OrderBy(x => x).ToList();
        }

        /// <summary>
        /// An encoding named by the .cpg wins over the codepage argument. Without one, a non-empty
        /// codepage sets the encoding, and an unknown name throws "codepage not recognized". An
        /// empty or null codepage leaves the provider's default.
        /// </summary>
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
            else shp.Encoding = Encoding.GetEncoding(shp.CodepageFromCpg());

            return shp;
        }
    }
}
