using System.Data;
using System.Data.SqlClient;

namespace Jallavik.Cms
{
    /// <summary>
    /// Helpers for building nullable SQL parameters.
    /// </summary>
    public static class SqlDbParameter
    {
        /// <summary>Parameter sizes, named by the SQL type and size they stand for.</summary>
        public const int s_Size_Bit_1 = 1;
        public const int s_Size_Integer_4 = 4;
        public const int s_Size_Long_8 = 8;
        public const int s_Size_String_200 = 200;
        public const int s_Size_String_510 = 510;
        public const int s_Size_String_4000 = 4000;

        /// <summary>
        /// Creates an input parameter.
        /// </summary>
        public static SqlParameter SqlInParameter(string name, object value, DbType type)
        {
            // Every helper marks the parameter nullable. To send SQL NULL, pass DBNull.Value,
            // because a C# null value is not sent as NULL.
            return new SqlParameter()
            {
                Direction = ParameterDirection.Input,
                DbType = type,
                ParameterName = name,
                Value = value,
                IsNullable = true
            };
        }

        /// <summary>
        /// Creates an input parameter of the given size.
        /// </summary>
        public static SqlParameter SqlInParameter(string name, object value, DbType type, int size)
        {
            return new SqlParameter()
            {
                Direction = ParameterDirection.Input,
                DbType = type,
                ParameterName = name,
                Value = value,
                Size = size,
                IsNullable = true
            };
        }

        /// <summary>
        /// Creates an output parameter of the given size.
        /// </summary>
        public static SqlParameter SqlOutParameter(string name, object value, DbType type, int size)
        {
            // Value is still assigned for output; Size must be large enough for string results or
            // they are truncated.
            return new SqlParameter()
            {
                Direction = ParameterDirection.Output,
                DbType = type,
                ParameterName = name,
                Value = value,
                Size = size,
                IsNullable = true
            };
        }

        /// <summary>
        /// Creates an input/output parameter of the given size.
        /// </summary>
        public static SqlParameter SqlInOutParameter(string name, object value, DbType type, int size)
        {
            return new SqlParameter()
            {
                Direction = ParameterDirection.InputOutput,
                DbType = type,
                ParameterName = name,
                Value = value,
                Size = size,
                IsNullable = true
            };
        }

        /// <summary>
        /// Creates a parameter with the given direction and size.
        /// </summary>
        public static SqlParameter SqlCreateParameter(string name, object value, DbType type, int size, ParameterDirection direction)
        {
            return new SqlParameter()
            {
                Direction = direction,
                DbType = type,
                ParameterName = name,
                Value = value,
                Size = size,
                IsNullable = true
            };
        }
    }
}
