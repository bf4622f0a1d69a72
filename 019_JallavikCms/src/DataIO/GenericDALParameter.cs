using System;
using System.Data;
using System.Linq;

namespace Jallavik.Cms.DataIO
{
    /// <summary>
    /// GenericDALparameter is a generic container for parameters coming from the DAL or going into the DAL
    /// 
    /// </summary>
    [Serializable]
    public class GenericDALParameter
    {
        /// <summary>
        /// Size is passed as given. Its meaning follows the DbType, for example string length.
        /// </summary>
        public GenericDALParameter(ParameterDirection direction, string name, object value, DbType type, int size)
        {
            this.Direction = direction;
            this.Name = name;
            this.Value = value;
            this.Type = type;
            this.Size = size;
        }
        public ParameterDirection Direction { get; set; }
        public string Name { get; set; }
        public object Value { get; set; }
        public DbType Type { get; set; }
        public int Size { get; set; }
    }
}
