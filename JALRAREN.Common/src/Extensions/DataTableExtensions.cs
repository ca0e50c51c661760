using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;

namespace JALRAREN.Common.Extensions
{
    public static class DataTableExtensions
    {
        /// <summary>
        /// One T per row; each column fills the writable property of the same name, compared
        /// without regard to case. DBNull values and columns with no property are skipped.
        /// </summary>
        public static List<T> ToList<T>(this DataTable table) where T : new()
        {
            var columns = new List<KeyValuePair<DataColumn, PropertyInfo>>();
            foreach (DataColumn column in table.Columns)
            {
                PropertyInfo property = typeof(T).GetProperty(column.ColumnName, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (property != null && property.CanWrite)
                    columns.Add(new KeyValuePair<DataColumn, PropertyInfo>(column, property));
            }

            var list = new List<T>(table.Rows.Count);
            foreach (DataRow row in table.Rows)
            {
                object item = new T();
                foreach (var pair in columns)
                {
                    object value = row[pair.Key];
                    if (value == DBNull.Value) continue;
                    Type type = Nullable.GetUnderlyingType(pair.Value.PropertyType) ?? pair.Value.PropertyType;
                    pair.Value.SetValue(item, type.IsInstanceOfType(value) ? value : Convert.ChangeType(value, type));
                }
                list.Add((T)item);
            }
            return list;
        }
    }
}
