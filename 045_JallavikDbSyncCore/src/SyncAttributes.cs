using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// Marks the release a class or member of the sync code came from.
    /// </summary>
    [Serializable]
    [AttributeUsage(AttributeTargets.All, AllowMultiple = false, Inherited = false)]
    public sealed class CodeOriginAttribute : Attribute
    {
        public enum OriginVersion
        {
            Pre86RTMIn85RTM,
            PreJalvaviaIn86RTM,
            Post86RTMForJalvavia
        }

        private readonly OriginVersion origin;

        public CodeOriginAttribute(OriginVersion origin)
        {
            this.origin = origin;
        }

        public OriginVersion Origin
        {
            get { return origin; }
        }
    }

    /// <summary>
    /// Marks a static class that links a table name (TableName) to a factory of its query builder
    /// (CreateQueryBuilder). DatabaseSyncReflector finds the linkers by this attribute.
    /// </summary>
    [Serializable]
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = false)]
    public sealed class LinkerClassAttribute : Attribute
    {
    }

    /// <summary>
    /// Marks a class that builds the sync queries of one table.
    /// </summary>
    [Serializable]
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = false)]
    public sealed class QueryBuilderClassAttribute : Attribute
    {
    }

    /// <summary>
    /// Names the feature a class or member was written for.
    /// </summary>
    [Serializable]
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true, Inherited = false)]
    public sealed class ImplementedForAttribute : Attribute
    {
        private readonly string feature;

        public ImplementedForAttribute(string feature)
        {
            this.feature = feature;
        }

        public string Feature
        {
            get { return feature; }
        }
    }

    /// <summary>
    /// Common base of the per-entity query builder interfaces (IContentSyncQueryBuilder, ...).
    /// </summary>
    public interface IQueryBuilder
    {
    }
}
