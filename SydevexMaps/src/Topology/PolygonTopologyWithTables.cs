/*
 * Extends the polygon-centroid check with an attribute table of centroid rows and a key column.
 * After the base analysis has run, it builds a spatial index over the table rows and uses it to
 * find the source row for each centroid by exact point equality within a small tolerance box. From
 * that lookup it builds result tables that share the input schema, and it flags single centroids
 * whose key value is repeated elsewhere in the table.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Sydevex.Maps.Extensions;
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using NetTopologySuite.Index.Strtree;
using SharpMap.Data;

namespace Sydevex.Maps.Topology
{
    public class PolygonTopologyWithTables : PolygonTopology
    {
        /// <summary>
        /// The lookup box spans the point ±0.001 in each axis, so it is 0.002 wide, in the table's
        /// coordinate units.
        /// </summary>
        private static double _tolerance = 0.001;

        private readonly FeatureDataTable _cTable;
        private STRtree<FeatureDataRow> _ctableIndex;
        private readonly List<IPoint> _dublicateIds = new List<IPoint>();

        public ReadOnlyCollection<IPoint> DublicateIds => _dublicateIds.AsReadOnly();

        public FeatureDataTable MissingCentroidsTable { get; private set; }
        public FeatureDataTable DublicateCentroidsTable { get; private set; }
        public FeatureDataTable PolygonSingleCentroidTable { get; private set; }
        public FeatureDataTable PolygonMissingCentroidTable { get; private set; }
        public FeatureDataTable DublicateIdsTable { get; private set; }


        public override bool IsValid => base.IsValid && DublicateIds.Count == 0;

        public string KeyField { get; private set; }

        public PolygonTopologyWithTables(List<ILineString> lines, FeatureDataTable centroidTable, string keyfield,
            bool extractPolygonsFromClosedLinestring, int srid = -1) : base(lines,
            ExtractCentroidsFromTable(centroidTable), extractPolygonsFromClosedLinestring, srid)
        {
            _cTable = centroidTable;
            // The index must exist before the table-building calls below, since each of them looks
            // up rows through it.
            _ctableIndex = _cTable.GetRTree();
            KeyField = keyfield;
            MissingCentroidsTable = CreateTableFromPoints(MissingCentroids);
            DublicateCentroidsTable = CreateTableFromPoints(DublicateCentroids);
            PolygonSingleCentroidTable = CreateTableFromDictionary();
            PolygonMissingCentroidTable = CreateTableFromPolygons(PolygonsMissingCentroid);
            _dublicateIds = GetKeyErrors();
            DublicateIdsTable = CreateTableFromPoints(DublicateIds);
        }

        public PolygonTopologyWithTables(List<ILineString> lines, FeatureDataTable centroidTable, string keyfield,
            int srid = -1) : this(lines, centroidTable, keyfield, false, srid)
        {
        }

        /// <summary>
        /// Keys that are DBNull or "0" are ignored. For keys A, A, B, 0, 0 only A is a duplicate.
        /// Points whose rows carry a duplicate key are then kept only when they are also the single
        /// centroid of some polygon. Without the key column the result is empty.
        /// </summary>
        private List<IPoint> GetKeyErrors()
        {
            List<string> keys = new List<string>();
            bool hasKeyField = _cTable.Columns.Contains(KeyField);
            if (hasKeyField)
            {
                foreach (FeatureDataRow x in _cTable.Rows)
                {
                    if (x[KeyField] != System.DBNull.Value && x[KeyField].ToString() != "0")
                    {
                        keys.Add(x[KeyField].ToString());
                    }
                }
            }

            var dublicateKeys = keys.GroupBy(x => x).Where(x => x.Count() > 1).ToLookup(x => x.Key);
            List<IPoint> eligible = new List<IPoint>();
            if (hasKeyField)
            {
                foreach (FeatureDataRow x in _cTable.Rows)
                {
                    if (x[KeyField] != System.DBNull.Value && dublicateKeys.Contains(x[KeyField].ToString()))
                    {
                        eligible.Add((IPoint) x.Geometry);
                    }
                }
            }

            var eligibleRTree = eligible.GetRTree();
            List<IPoint> suspiciousCentoids = new List<IPoint>();
            foreach (var point in _singleCentroidPolygonsDict.Values)
            {
                if (eligibleRTree.Query(GetEnvelope(point.Coordinate)).Any(x => x.Equals(point)))
                {
                    suspiciousCentoids.Add(point);
                }
            }

            return suspiciousCentoids;
        }


        private FeatureDataTable CreateTableFromDictionary()
        {
            // Clone copies the schema without rows, so each result table starts empty with the
            // input's columns.
            FeatureDataTable table = _cTable.Clone();
            foreach (KeyValuePair<IPolygon, IPoint> kvp in _singleCentroidPolygonsDict)
            {
                var polygon = kvp.Key;
                var centroid = kvp.Value;
                FeatureDataRow row = GetRowFromCentroidTable(centroid);

                table.ImportRow(row);
                ((FeatureDataRow) table.Rows[table.Rows.Count - 1]).Geometry = polygon;
            }

            return table;
        }

        private FeatureDataTable CreateTableFromPolygons(IEnumerable<IPolygon> polygons)
        {
            FeatureDataTable table = _cTable.Clone();
            foreach (var polygon in polygons)
            {
                // These rows hold only the polygon, and every attribute column is left at its
                // default.
                FeatureDataRow row = table.NewRow();
                row.Geometry = polygon;
                table.AddRow(row);
            }

            return table;
        }

        private FeatureDataTable CreateTableFromPoints(IEnumerable<IPoint> points)
        {
            FeatureDataTable table = _cTable.Clone();
            foreach (var point in points)
            {
                FeatureDataRow row = GetRowFromCentroidTable(point);
                // Points with no matching table row, such as computed interior points, are left
                // out of the table.
                if (row != null)
                    table.ImportRow(row);
            }

            return table;
        }

        private FeatureDataRow GetRowFromCentroidTable(IPoint centroid)
        {
            // Returns the first row in the tolerance box whose point is exactly equal, or null;
            // when the table holds identical points, which row comes back depends on the index
            // order.
            foreach (var row in _ctableIndex.Query(GetEnvelope(centroid.Coordinate)))
            {
                if (centroid.Equals((IPoint) row.Geometry))
                    return row;
            }

            return null;
        }

        private static List<IPoint> ExtractCentroidsFromTable(FeatureDataTable table)
        {
            List<IPoint> points = new List<IPoint>();

            foreach (FeatureDataRow x in table)
            {
                points.Add((IPoint) x.Geometry);
            }

            return points;
        }

        private static Envelope GetEnvelope(Coordinate coordinate)
        {
            Envelope e = new Envelope(coordinate);
            e.ExpandBy(_tolerance);
            return e;
        }

        public override string ResultsAsString()
        {
            return base.ResultsAsString() + $"Duplicate Ids: {_dublicateIds.Count}\n";
        }
    }
}
