// Stand-in for SharpMap's SharpMap.Data feature tables (SharpMap is not served): a DataTable whose rows each
// carry a geometry, and a DataSet of such tables.
using System;
using System.Collections;
using System.Data;
using NetTopologySuite.Geometries;

namespace SharpMap.Data
{
    public class FeatureDataRow : DataRow
    {
        protected internal FeatureDataRow(DataRowBuilder rb) : base(rb) { }

        public Geometry Geometry { get; set; }
    }

    public class FeatureDataTable : DataTable, IEnumerable
    {
        public FeatureDataTable() { }

        public int Count => Rows.Count;

        public FeatureDataRow this[int index] => (FeatureDataRow)Rows[index];

        public new FeatureDataRow NewRow() => (FeatureDataRow)base.NewRow();

        public void AddRow(FeatureDataRow row) => Rows.Add(row);

        public new FeatureDataTable Clone() => (FeatureDataTable)base.Clone();

        /// <summary>Copies the row's values and its geometry.</summary>
        public new void ImportRow(DataRow row)
        {
            base.ImportRow(row);
            if (row is FeatureDataRow feature && Rows.Count > 0)
                this[Rows.Count - 1].Geometry = feature.Geometry;
        }

        public IEnumerator GetEnumerator() => Rows.GetEnumerator();

        protected override DataTable CreateInstance() => new FeatureDataTable();

        protected override Type GetRowType() => typeof(FeatureDataRow);

        protected override DataRow NewRowFromBuilder(DataRowBuilder builder) => new FeatureDataRow(builder);
    }

    public class FeatureDataSet : DataSet
    {
        public FeatureDataSet() { Tables = new FeatureTableCollection(base.Tables); }

        public new FeatureTableCollection Tables { get; }

        public class FeatureTableCollection : IEnumerable
        {
            readonly DataTableCollection tables;
            internal FeatureTableCollection(DataTableCollection tables) { this.tables = tables; }

            public FeatureDataTable this[int index] => (FeatureDataTable)tables[index];
            public int Count => tables.Count;
            public void Add(FeatureDataTable table) => tables.Add(table);
            public IEnumerator GetEnumerator() => tables.GetEnumerator();
        }
    }
}
