/*
 * Converts a collection of geometry-bearing objects into a SharpMap feature table through
 * reflection. Public properties of simple types become columns named after the property, one row
 * is added for each non-null item, and the geometry of each item is set on its row.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using GeoAPI.Geometries;
using SharpMap.Data;

namespace Sydevex.Maps.Topology
{
    public static class TopologyDataTable
    {
        public static FeatureDataTable GetTable<T>(IEnumerable<T> collection) where T : IWithGeometry
        {
            Type dataType = typeof(T);
            FeatureDataTable table = new FeatureDataTable() { TableName = dataType.Name };
            // Properties of any other type, such as collections or nested objects, are skipped and
            // get no column.
            PropertyInfo[] properties = dataType.GetProperties().Where(x => IsPropertyValid(x)).ToArray();
            AddColumns(table, properties);
            AddRows(collection, table, properties);
            return table;
        }

        private static void AddRows<T>(IEnumerable<T> collection, FeatureDataTable table, PropertyInfo[] properties) where T : IWithGeometry
        {
            foreach (var input in collection)
            {
                if (input == null) continue;
                FeatureDataRow row = table.NewRow();
                row.BeginEdit();
                foreach (var prop in properties)
                {
                    object o = prop.GetValue(input, null);
                    // Null property values are stored as DBNull, which DataTable requires for
                    // empty cells.
                    row[prop.Name] = o != null ? o : DBNull.Value;
                }
                var geo = input.GetGeometry();
                row.Geometry = geo;
                // Items without a geometry still get a row, with a null geometry.
                if (row.Geometry != null)
                    row.Geometry.SRID = geo != null ? geo.SRID : -1;
                row.EndEdit();
                table.Rows.Add(row);
            }
        }

        private static void AddColumns(FeatureDataTable table, PropertyInfo[] properties)
        {
            foreach (PropertyInfo propInfo in properties)
            {
                Type type = propInfo.PropertyType;
                if (type.IsGenericParameter)
                    type = type.GetGenericArguments()[0];
                // DataColumn does not accept Nullable types, so int? becomes an int column that
                // allows DBNull.
                if (TypeIsNullable(type))
                    type = Nullable.GetUnderlyingType(type);
                table.Columns.Add(propInfo.Name, type);
            }
        }

        private static bool IsPropertyValid(PropertyInfo property)
        {
            Type propType = property.PropertyType;
            // Only the exact IGeometry type passes; a property declared as a concrete geometry
            // type such as IPolygon is skipped.
            return propType.IsPrimitive || propType == typeof(string) || propType == typeof(DateTime) ||
                   TypeIsNullable(propType) || propType == typeof(IGeometry);
        }

        private static bool TypeIsNullable(Type type)
        {
            return Nullable.GetUnderlyingType(type) != null;
        }
    }
}
