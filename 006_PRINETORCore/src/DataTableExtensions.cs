/*
 * Maps DataTable rows to objects and objects back to DataTables by reflection. AsEnumerable picks
 * one of three shapes from the element type: an ExpandoObject per row for non-primitive types
 * without public properties, the first column's value for primitive types, or a new T whose
 * writable properties are filled from same-named columns. ToObject applies that last shape to a
 * single row. Column values pass through the ChangeType extension, and a T implementing
 * ISelfTracking ends mapping in the Normal state, while the ToDataTable overloads build one column
 * per public property or a single named column.
 */
using PRINETOR.Core.Entities;
using System;
using System.Collections.Generic;
using System.Data;
using System.Dynamic;
using System.Linq;
using System.Reflection;

namespace PRINETOR.Core
{
    public static class DataTableExtensions
    {
        /// <summary>
        /// Being an iterator, it reads nothing until the result is enumerated, so even a null table
        /// fails only then; rows are mapped one at a time as the caller advances.
        /// </summary>
        public static IEnumerable<T> AsEnumerable<T>(this DataTable table) where T : new()
        {
            IList<PropertyInfo> properties = typeof(T).GetProperties().ToList<PropertyInfo>();

            // Since && binds tighter than ||, this means no properties and not primitive.
            // Primitive types such as int expose no public properties, so the IsPrimitive test is
            // what sends them to the next branch instead of the dynamic one.
            if (properties == null || properties.Count <= 0 && !typeof(T).IsPrimitive)
            {
                // dynamic
                foreach (DataRow item in table.Rows)
                {
                    yield return (T)(dynamic)DataTableExtensions.CreateItemFromRow(item, table.Columns);
                }
            }
            else if (typeof(T).IsPrimitive)
            {
                foreach (DataRow item in table.Rows)
                {
                    // Only the first column is used, and a DBNull value there makes
                    // Convert.ChangeType throw.
                    yield return (T)Convert.ChangeType(item.ItemArray[0], typeof(T));
                }
            }
            else
            {
                foreach (DataRow item in table.Rows)
                {
                    yield return DataTableExtensions.CreateItemFromRow<T>(item, properties);
                }
            }
        }

        public static T ToObject<T>(this DataRow dataRow) where T : new()
        {
            IList<PropertyInfo> properties = typeof(T).GetProperties().ToList<PropertyInfo>();

            return DataTableExtensions.CreateItemFromRow<T>(dataRow, properties);
        }

        private static object CreateItemFromRow(DataRow row, DataColumnCollection columns)
        {
            // Columns holding DBNull get no key at all, so readers of the result must test for a
            // missing member rather than a null one.
            IDictionary<string, object> result = new ExpandoObject() as IDictionary<string, object>;
            foreach (DataColumn c in columns)
            {
                if (DBNull.Value != row[c.ColumnName])
                    result[c.ColumnName] = row[c.ColumnName];
            }

            return result;
        }

        private static T CreateItemFromRow<T>(DataRow row, IList<PropertyInfo> properties) where T : new()
        {
            T result = new T();
            // Only writable properties that have a same-named column take part; all others keep
            // their constructed value.
            foreach (PropertyInfo prop in properties)
            {
                // As datatable is a dataset of all datatype so implicitly it will be of type System.Object.
                // So we need to convert the type of row.ItemArray[i] to the property type of the object so that the obects can be created
                if (prop.CanWrite && row.Table.Columns.Contains(prop.Name))
                {
                    // DBNull leaves the property at whatever the constructor gave it; other values
                    // are converted to the property type, with Nullable unwrapped, before being
                    // set.
                    if (DBNull.Value != row[prop.Name])
                        prop.SetValue(result, row[prop.Name].ChangeType(prop.PropertyType), null);
                }
            }

            // The state is assigned after every property setter has run, so it is Normal on return
            // whatever the setters did.
            if (typeof(T).GetInterfaces().Contains(typeof(ISelfTracking)))
                (result as ISelfTracking).ObjectState = ObjectState.Normal;

            return result;
        }

        /// <summary>
        /// Wrap các entity record thành kiểu DataTable.
        /// Mỗi dòng là một record.
        /// </summary>
        public static DataTable ToDataTable<T>(this IEnumerable<T> items) where T : new()
        {
            var dataTable = new DataTable(typeof(T).Name);
            // Columns follow the order reflection returns the properties in, and each row's values
            // are gathered in that same order, so column i always receives property i.
            var props = typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance);
            foreach (var prop in props)
            {
                // DataTable columns cannot have a Nullable type, so an int? property becomes an
                // int column.
                var type = prop.PropertyType.GetCoreType();
                dataTable.Columns.Add(prop.Name, type);
            }

            foreach (var item in items)
            {
                var values = new object[props.Length];
                for (var i = 0; i < props.Length; i++)
                {
                    values[i] = props[i].GetValue(item, null);
                }

                dataTable.Rows.Add(values);
            }

            return dataTable;
        }

        public static DataTable ToDataTable<T>(this IEnumerable<T> items, string columnName)
        {
            // Each item becomes a one-value row in a single caller-named column typed by T with
            // Nullable unwrapped; unlike the other overload, T needs no parameterless constructor.
            var dataTable = new DataTable();
            var type = typeof(T).GetCoreType();
            dataTable.Columns.Add(columnName, type);

            foreach (var item in items)
            {
                dataTable.Rows.Add(item);
            }

            return dataTable;
        }
    }
}
