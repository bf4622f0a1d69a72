using Jallavik.Cms.Search.Expressions;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Describes a refinement identifiable by a DateTime value.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DateRefinementSpecification : BoundedRefinementSpecification<PropertyExpression, DateTime>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DateRefinementSpecification"/> class.
        /// </summary>
        public DateRefinementSpecification()
            : this((DatePropertyExpression)null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The DatePropertyExpression for this refinement.</param>
        public DateRefinementSpecification(DatePropertyExpression property)
            : this(property, new List<BoundedValue<DateTime>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The DatePropertyExpression for this refinement.</param>
        /// <param name="thresholds">The thresholds.</param>
        public DateRefinementSpecification(DatePropertyExpression property, ICollection<BoundedValue<DateTime>> thresholds)
            : base(property, thresholds)
        {
        }
        
        /// <summary>
        /// Initializes a new instance of the <see cref="DateRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The DatePropertyExpression for this refinement.</param>
        public DateRefinementSpecification(DateMultiValuePropertyExpression property)
            : this(property, new List<BoundedValue<DateTime>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The DatePropertyExpression for this refinement.</param>
        /// <param name="thresholds">The thresholds.</param>
        public DateRefinementSpecification(DateMultiValuePropertyExpression property, ICollection<BoundedValue<DateTime>> thresholds)
            : base(property, thresholds)
        {
        }
    }
}
