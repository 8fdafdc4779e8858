// Stand-in for SharpMap's shapefile provider SharpMap.Data.Providers.ShapeFile (SharpMap is not served): reads
// the .shp/.shx/.dbf (and .cpg) through NetTopologySuite.IO.Esri.Shapefile. The file is read when first needed
// and again after Close, so members work without Open and after Dispose.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using NetTopologySuite.Geometries;
using NetTopologySuite.Index.Strtree;
using NetTopologySuite.IO.Esri;
using NetTopologySuite.IO.Esri.Dbf.Fields;
using NetTopologySuite.IO.Esri.Shapefiles.Readers;
using EsriShapefile = NetTopologySuite.IO.Esri.Shapefile;

namespace SharpMap.Data.Providers
{
    /// <summary>Shape types as the .shp header numbers them.</summary>
    public enum ShapeType
    {
        Null = 0,
        Point = 1,
        PolyLine = 3,
        Polygon = 5,
        Multipoint = 8,
        PointZ = 11,
        PolyLineZ = 13,
        PolygonZ = 15,
        MultiPointZ = 18,
        PointM = 21,
        PolyLineM = 23,
        PolygonM = 25,
        MultiPointM = 28,
        MultiPatch = 31,
    }

    public class ShapeFile : IDisposable
    {
        Encoding encoding;
        FeatureDataTable schema;            // columns: Oid, then the .dbf fields
        List<Geometry> geometries;
        List<object[]> values;
        STRtree<int> index;

        public ShapeFile(string filename)
        {
            Filename = filename;
        }

        public string Filename { get; }

        /// <summary>The .dbf encoding; null reads it from the .cpg (or the .dbf header).</summary>
        public Encoding Encoding
        {
            get => encoding;
            set { encoding = value; Close(); }
        }

        /// <summary>When set, a query keeps only features whose geometry meets the box, not just its envelope.</summary>
        public bool DoTrueIntersectionQuery { get; set; }

        public ShapeType ShapeType
        {
            get
            {
                using (var stream = File.OpenRead(Filename))
                {
                    var header = new byte[36];
                    if (stream.Read(header, 0, 36) < 36) throw new InvalidDataException("Not a shapefile: " + Filename);
                    return (ShapeType)BitConverter.ToInt32(header, 32);
                }
            }
        }

        public void Open() => Load();

        /// <summary>Lets go of what was read; the next call reads the file again.</summary>
        public void Close()
        {
            schema = null;
            geometries = null;
            values = null;
            index = null;
        }

        public void Dispose() => Close();

        public int GetFeatureCount()
        {
            Load();
            return geometries.Count;
        }

        public FeatureDataRow GetFeature(uint rowId)
        {
            Load();
            FeatureDataTable table = schema.Clone();
            return AddRow(table, (int)rowId);
        }

        public void RebuildSpatialIndex()
        {
            Close();
            Load();
        }

        /// <summary>Adds a table of the features whose envelope (or geometry, see DoTrueIntersectionQuery) meets the box.</summary>
        public void ExecuteIntersectionQuery(Envelope box, FeatureDataSet ds)
        {
            Load();
            FeatureDataTable table = schema.Clone();
            Geometry boxGeometry = null;
            foreach (int i in index.Query(box).OrderBy(x => x))
            {
                Geometry g = geometries[i];
                if (DoTrueIntersectionQuery && !box.Contains(g.EnvelopeInternal))
                {
                    boxGeometry = boxGeometry ?? g.Factory.ToGeometry(box);
                    if (!boxGeometry.Intersects(g)) continue;
                }
                AddRow(table, i);
            }
            ds.Tables.Add(table);
        }

        FeatureDataRow AddRow(FeatureDataTable table, int i)
        {
            FeatureDataRow row = table.NewRow();
            row.ItemArray = values[i];
            row.Geometry = geometries[i];
            table.AddRow(row);
            return row;
        }

        void Load()
        {
            if (geometries != null) return;
            var options = new ShapefileReaderOptions { Encoding = encoding };
            using (ShapefileReader reader = EsriShapefile.OpenRead(Filename, options))
            {
                var table = new FeatureDataTable { TableName = Path.GetFileNameWithoutExtension(Filename) };
                table.Columns.Add("Oid", typeof(uint));
                foreach (DbfField field in reader.Fields)
                    table.Columns.Add(field.Name, ColumnType(field));

                var geoms = new List<Geometry>();
                var rows = new List<object[]>();
                var tree = new STRtree<int>();
                while (reader.Read(out bool deleted, out var feature))
                {
                    if (deleted) continue;
                    var row = new object[reader.Fields.Count + 1];
                    row[0] = (uint)geoms.Count;
                    for (int f = 0; f < reader.Fields.Count; f++)
                        row[f + 1] = reader.Fields[f].Value ?? DBNull.Value;
                    if (!feature.Geometry.EnvelopeInternal.IsNull)
                        tree.Insert(feature.Geometry.EnvelopeInternal, geoms.Count);
                    geoms.Add(feature.Geometry);
                    rows.Add(row);
                }
                schema = table;
                values = rows;
                index = tree;
                geometries = geoms;
            }
        }

        static Type ColumnType(DbfField field)
        {
            switch (field)
            {
                case DbfCharacterField _: return typeof(string);
                case DbfDateField _: return typeof(DateTime);
                case DbfLogicalField _: return typeof(bool);
                case DbfNumericInt32Field _: return typeof(int);
                case DbfNumericInt64Field _: return typeof(long);
                case DbfNumericDecimalField _: return typeof(decimal);
                default: return typeof(double);
            }
        }
    }
}
