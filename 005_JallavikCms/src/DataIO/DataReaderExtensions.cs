namespace Jallavik.Cms.Common
{
    using System;
    using System.Data.Common;

    /// <summary>
    /// Lets the DALs read a column only where the view they query provides it.
    /// </summary>
    internal static class DataReaderExtensions
    {
        /// <summary>
        /// True when the current result set has a column of that name (compared without case).
        /// </summary>
        public static bool HasColumn(this DbDataReader reader, string columnName)
        {
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (string.Equals(reader.GetName(i), columnName, StringComparison.OrdinalIgnoreCase))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
