using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Holds a facet bucket that contains a unique value.
    /// </summary>
    [Serializable]
    [DataContract]
    public class UniqueFacetBucket<T> : FacetBucket
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="UniqueFacetBucket{T}"/> class.
        /// </summary>
        /// <param name="value">The bucket's text.</param>
        /// <param name="count">The count of the number of documents that matched this result.</param>
        public UniqueFacetBucket(T value, long count)
            : base(count)
        {
            // Value is stored without a null check; for reference types it may be null.
            Value = value;
        }

        /// <summary>
        /// Gets or sets the bucket's text.
        /// </summary>
        /// <value>
        /// The value.
        /// </value>
        [DataMember]
        public T Value { get; set; }
    }
}
