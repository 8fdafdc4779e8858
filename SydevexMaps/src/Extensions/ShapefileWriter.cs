namespace Sydevex.Maps.Extensions
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.IO;

    using GeoAPI.Geometries;
    using OgcGeometryType = NetTopologySuite.Geometries.OgcGeometryType;
    using OSGeo.OGR;
    using OSGeo.OSR;
    using OSGeo.GDAL;
    using System.Data;
    using SharpMap.Data;

    public static class ShapefileWriter
    {
        public static string[] ShapeFileExtensions
        {
            get { return new string[] { ".shp",".dbf",".shx",".idx",".prj"  }; }             
        }

        public static void WriteShapeFile(this FeatureDataTable table, string filename)
        {
            // Register all known configured GDAL drivers.            
            GdalConfiguration.ConfigureGdal();
            Gdal.SetConfigOption("GDAL_FILENAME_IS_UTF8", "NO");
            Gdal.SetConfigOption("SHAPE_ENCODING", "");

            if (table == null || table.Count == 0)
                return;

            wkbGeometryType gt = GetGeometryType(table[0].Geometry.OgcGeometryType);

            // Register ogr disk-based file format drivers and requests that the library automatically load plugins from the lib/ogdplugins 
            // directory in the installation root. This is necessary to get OGR 'plugins' loaded, like the free software based 
            // TIGER/Line and MITAB translator.
            Ogr.RegisterAll();

            OSGeo.OGR.Driver shapeDriver = Ogr.GetDriverByName("ESRI Shapefile");

            if (File.Exists(filename))
            {
                if (!DeleteShapefile(filename))
                    throw new IOException(string.Format("Could not delete existing file '{0}'. File is locked by another process", filename));
            }

            // Create the data source and the shapefile itself.
            DataSource dataSource;
            try { dataSource = shapeDriver.CreateDataSource(filename, null); }
            catch(Exception ex) { throw ex; }           
            OSGeo.OGR.Layer layer = dataSource.CreateLayer(Path.GetFileNameWithoutExtension(filename), null, gt, null);

            // Sanitize column names                                    
            List<string> columnnames = SanitizeColumnNames(table, 10);            

            // Add attribute fields and types to the data source

            // writing data type and size first
            for (int i = 0; i < table.Columns.Count; i++)
            {                
                FieldDefn shapeField = new FieldDefn(columnnames[i], GetFieldType(table.Columns[i].DataType));
                layer.CreateField(shapeField, 1);
            }
            
            // For each row of the table.            
            for (int i = 0; i < table.Count; i++)
            {
                Feature f = new Feature(layer.GetLayerDefn());

                for (int j = 0; j < table.Columns.Count; j++)
                {
                    Type t = table.Columns[j].DataType;

                    if (System.DBNull.Value == table[i][j])
                    {
                        f.SetField(j, string.Empty);
                        continue;
                    }
                    if (t == typeof(string))
                        f.SetField(j, (string)table[i][j]);
                    else if (t == typeof(short) || t == typeof(int) || t == typeof(long))
                        f.SetField(j, Convert.ToInt32(table[i][j]));
                    else if (t == typeof(double) || t == typeof(float))
                        f.SetField(j, Convert.ToDouble(table[i][j]));
                    else if (t == typeof(DateTime))
                    {
                        DateTime dt = (DateTime)table[i][j];
                        f.SetField(j, dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second, 0);
                    }
                }

                // Create the geometry and set the feature geometry (2D WKT: a Z that is NaN, as on arc points, fails in OGR).
                Geometry geom = Geometry.CreateFromWkt(new NetTopologySuite.IO.WKTWriter(2).Write(table[i].Geometry));
                f.SetGeometry(geom);

                // Add the feature to the layer.
                layer.CreateFeature(f);

                // Destroy the feature.
                f.Dispose();
            }

            // Destroy the layer and data source.
            layer.Dispose();
            dataSource.Dispose();
        }

        public static bool DeleteShapefile(string ShapeFile)
        {
            var shapefilestodelete = Directory.GetFiles(Path.GetDirectoryName(Path.GetFullPath(ShapeFile))).Where(x => Path.GetFileNameWithoutExtension(ShapeFile) == Path.GetFileNameWithoutExtension(x) && ShapeFileExtensions.Contains(Path.GetExtension(x).ToLower())).ToList();
            foreach (var item in shapefilestodelete)
            {
                if (IsFileLocked(new FileInfo(item)))
                    return false;
            }
            foreach (var item in shapefilestodelete)
            {
                File.Delete(item);
            }
            return true;
        }

        private static bool IsFileLocked(FileInfo file)
        {
            try
            {
                using (FileStream stream = file.Open(FileMode.Open, FileAccess.Read, FileShare.None))
                {
                    stream.Close();
                }
            }
            catch (IOException)
            {
                //the file is unavailable because it is:
                //still being written to
                //or being processed by another thread
                //or does not exist (has already been processed)
                return true;
            }
            //file is not locked
            return false;
        }

        /// <summary>
        /// Converts a .NET geometry type into an OgrGeometryType
        /// </summary>
        /// <param name="geometryType">Geometry type</param>
        /// <returns>wkbGeometryType corresponding to the given geometry type</returns>
        private static wkbGeometryType GetGeometryType(OgcGeometryType geometryType)
        {
            switch (geometryType)
            {
                case OgcGeometryType.Point:
                    return wkbGeometryType.wkbPoint;
                case OgcGeometryType.LineString:
                    return wkbGeometryType.wkbLineString;
                case OgcGeometryType.MultiLineString:
                    return wkbGeometryType.wkbMultiLineString;
                case OgcGeometryType.Polygon:
                    return wkbGeometryType.wkbMultiPolygon;
                case OgcGeometryType.MultiPolygon:
                    return wkbGeometryType.wkbMultiPolygon;
                default:
                    throw new NotImplementedException();
            }            
        }

        private static FieldType GetFieldType(Type type)
        {
            if (type == typeof(string))
                return FieldType.OFTString;

            if (type == typeof(short) || type == typeof(int) || type == typeof(long))
                return FieldType.OFTInteger;

            if (type == typeof(DateTime))
                return FieldType.OFTDateTime;

            if (type == typeof(double) || type == typeof(float))
                return FieldType.OFTReal;
            
            throw new NotImplementedException();
        }
               

        private static List<string> SanitizeColumnNames(DataTable table, int maxlength)
        {            
            List<string> columnNames = new List<string>();
            //collect names
            for (int i = 0; i < table.Columns.Count; i++)
            {
                columnNames.Add(table.Columns[i].ColumnName);
            }
            //sanitize            

            List<string> result = columnNames.ToList();
            int digitstoremove = 2;
            while (result.Any(x=>x.Length > maxlength))
            {
                result = columnNames.ToList();
                foreach (var group in columnNames.Select((x, index) => new { Name = x, Index = index }).Where(x => x.Name.Length > maxlength).GroupBy(x => x.Name.Substring(0, maxlength - digitstoremove)))
                {
                    int counter = 0;
                    foreach (var item in group)
                    {
                        result[item.Index] = group.Key + "_" + counter.ToString("D" + (digitstoremove - 1).ToString());
                        counter++;
                    }                    
                }
                digitstoremove++;
            }
            return result;
        }
    } 
}
