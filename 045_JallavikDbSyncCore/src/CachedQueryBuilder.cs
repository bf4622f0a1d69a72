using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// This class contains the name of the table and its associated query builder instance.
    /// This is used for caching of QueryBuilders.
    /// </summary>
    public class CachedQueryBuilder<T> where T : class, IQueryBuilder
    {
        /// <summary>
        /// Name of the associated table which the querybuilder will handle.
        /// </summary>
        public string TableName { get; set; }

        /// <summary>
        /// QueryBuilder instance which is to be cached.
        /// </summary>
        public T Builder { get; set; }

        /// <summary>
        /// Returns the deep clone of the Query Builder.
        /// This is done to prevent the modification of the cache itself.
        /// </summary>
        public T GetBuilderCopy()
        {
            // The copy is made by serialization, so every builder type must be serializable.
            // Callers may mutate the copy without affecting the cached instance.
            return ObjectSerializer.DeepClone<T>(Builder);
        }
    }
}
