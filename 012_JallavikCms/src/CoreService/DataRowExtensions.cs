using System;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// Declares extensions to row extensions.
    /// </summary>
    public static class DataRowExtensions
    {
        /// <summary>
        /// Assigns an value to a named field.
        /// </summary>
        /// <typeparam name="T">Type</typeparam>
        /// <param name="row">DataRow</param>
        /// <param name="columnName">string</param>
        /// <param name="columnValue">string</param>
        /// <returns>bool</returns>
        public static bool SetValue<T>(this System.Data.DataRow row, string columnName, T columnValue)
        {
            bool success = false;
            // The write happens only if the column exists and its DataType equals T exactly. An
            // int written to a long column is refused and returns false rather than converted.
            if (row.Table.Columns.Contains(columnName) && row.Table.Columns[columnName].DataType == typeof(T))
            {
                row[columnName] = columnValue;
                success = true;
            }
            return success;
        }

        /// <summary>
        /// Assigns an value to a named field.
        /// </summary>
        /// <param name="row">DataRow</param>
        /// <param name="columnName">string</param>
        /// <param name="columnValue">string</param>
        /// <returns>bool</returns>
        public static bool SetValue(this System.Data.DataRow row, string columnName, object columnValue)
        {
            bool success = false;
            // Null or DBNull clears the field by writing DBNull.Value where the column allows
            // nulls. Any other value's type must match exactly, as in the generic overload.
            if (row.Table.Columns.Contains(columnName) && (columnValue == null || columnValue is DBNull ? row.Table.Columns[columnName].AllowDBNull : row.Table.Columns[columnName].DataType == columnValue.GetType()))
            {
                row[columnName] = columnValue ?? DBNull.Value;
                success = true;
            }
            return success;
        }

        /// <summary>
        /// Retrieves a named field's value in a specific type.
        /// </summary>
        /// <typeparam name="T">Type</typeparam>
        /// <param name="row">DataRow</param>
        /// <param name="columnName">string</param>
        /// <returns>T</returns>
        public static T GetValue<T>(this System.Data.DataRow row, string columnName) where T : class
        {
            // A null result is ambiguous: the column may be missing, its type may differ, or the
            // stored value may be DBNull, which fails the "as" cast.
            if (row.Table.Columns.Contains(columnName) && row.Table.Columns[columnName].DataType == typeof(T))
            {
                return row[columnName] as T;
            }
            return null;
        }

        /// <summary>
        /// Gets a named field's value
        /// </summary>
        /// <param name="row">DataRow</param>
        /// <param name="columnName">string</param>
        /// <returns>object</returns>
        public static object GetValue(this System.Data.DataRow row, string columnName)
        {
            // Returns null only when the column is missing. A present but empty field comes back
            // as DBNull.Value.
            if (row.Table.Columns.Contains(columnName))
            {
                return row[columnName];
            }
            return null;
        }
    }
}
