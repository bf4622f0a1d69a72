using Jallavik.Cms.Search.Expressions;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Describes a refinement identified by a bounded value.
    /// </summary>
    /// <typeparam name="T">A PropertyExpression to describe the refinement.</typeparam>
    /// <typeparam name="U">The value of the identifying bound.</typeparam>
    [Serializable]
    [DataContract]
    public abstract class BoundedRefinementSpecification<T, U> : RefinementSpecification<T> where T : PropertyExpression
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BoundedRefinementSpecification{T, U}"/> class.
        /// </summary>
        /// <param name="property">The PropertyExpression that describes this refinement.</param>
        /// <param name="thresholds">The list of BoundedValues for this refinement.</param>
        protected BoundedRefinementSpecification(T property, ICollection<BoundedValue<U>> thresholds)
            : base(property)
        {
            // The thresholds collection is stored as given and may be null.
            Thresholds = thresholds;
        }

        /// <summary>
        /// Gets or sets the list of thresholds.
        /// </summary>
        /// <value>
        /// The thresholds.
        /// </value>
        [DataMember]
        public ICollection<BoundedValue<U>> Thresholds { get; set; }
    }
}
