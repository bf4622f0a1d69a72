using System;
using System.Data;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Reads typed column values from the current record of a data reader. The nullable Parse*
    /// methods give null for DBNull or a missing column; the Parse*Native* methods give the type's
    /// default instead.
    /// </summary>
    public class DBValueParser
    {
        private readonly IDataReader _reader;

        public DBValueParser(IDataReader dataReader)
        {
            _reader = dataReader;
        }

        /// <summary>True when the record has a column of that name (case-insensitive).</summary>
        public bool DbColumnExists(string columnName)
        {
            for (int i = 0; i < _reader.FieldCount; i++)
            {
                if (string.Equals(_reader.GetName(i), columnName, StringComparison.OrdinalIgnoreCase)) return true;
            }
            return false;
        }

        /// <summary>The raw value of the column, or null for DBNull or a missing column.</summary>
        protected object GetRawValue(string columnName)
        {
            if (!DbColumnExists(columnName)) return null;
            object value = _reader[columnName];
            return value == null || value == DBNull.Value ? null : value;
        }

        public string ParseStringValue(string columnName)
        {
            object value = GetRawValue(columnName);
            return value == null ? null : value.ToString();
        }

        public int? ParseIntValue(string columnName)
        {
            object value = GetRawValue(columnName);
            return value == null ? (int?)null : Convert.ToInt32(value);
        }

        public long? ParseLongValue(string columnName)
        {
            object value = GetRawValue(columnName);
            return value == null ? (long?)null : Convert.ToInt64(value);
        }

        public bool? ParseBoolValue(string columnName)
        {
            object value = GetRawValue(columnName);
            return value == null ? (bool?)null : ToBool(value);
        }

        public Guid? ParseNullableGuidValue(string columnName)
        {
            object value = GetRawValue(columnName);
            if (value == null) return null;
            return value is Guid ? (Guid)value : new Guid(value.ToString());
        }

        public int ParseNativeIntValue(string columnName) { return ParseIntValue(columnName) ?? 0; }

        public long ParseNativeLongValue(string columnName) { return ParseLongValue(columnName) ?? 0; }

        public bool ParseNativeBoolValue(string columnName) { return ParseBoolValue(columnName) ?? false; }

        /// <summary>
        /// The column's integer value for an enumeration whose values run from minValue to maxValue;
        /// null, or a value outside that range, gives minValue.
        /// </summary>
        protected int HandleNullEnumValue(string columnName, int maxValue, int minValue)
        {
            int? value = ParseIntValue(columnName);
            if (!value.HasValue || value.Value < minValue || value.Value > maxValue) return minValue;
            return value.Value;
        }

        /// <summary>An integer from a stored procedure's return or output value (0 when it is not one).</summary>
        public static int ParseIntRawValue(object rawValue)
        {
            if (rawValue == null || rawValue == DBNull.Value) return 0;
            int value;
            return int.TryParse(rawValue.ToString().Trim(), out value) ? value : 0;
        }

        /// <summary>A Guid for a DataSet cell: DBNull when there is none.</summary>
        public static object ParseDataSetGuidValue(Guid? value)
        {
            return value.HasValue ? (object)value.Value : DBNull.Value;
        }

        private static bool ToBool(object value)
        {
            if (value is bool) return (bool)value;
            string text = value.ToString().Trim();
            bool result;
            if (bool.TryParse(text, out result)) return result;
            long number;
            return long.TryParse(text, out number) && number != 0;
        }
    }

    /// <summary>Reads the impediment a folder-syncable check returns.</summary>
    public class ImpedimentValueParser : DBValueParser
    {
        public ImpedimentValueParser(IDataReader dataReader) : base(dataReader) { }

        /// <summary>The impediment of the column; null or a missing column gives None.</summary>
        public ContentOrFolderSync.Impediment ParseImpedimentValue(string columnName)
        {
            int? value = ParseIntValue(columnName);
            return value.HasValue ? (ContentOrFolderSync.Impediment)value.Value : ContentOrFolderSync.Impediment.None;
        }
    }
}
