using Jallavik.Cms.Search.Expressions;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Describes a refinement identifiable by a long value.
    /// </summary>
    [Serializable]
    [DataContract]
    public class IntegerRefinementSpecification : BoundedRefinementSpecification<PropertyExpression, long>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerRefinementSpecification"/> class.
        /// </summary>
        public IntegerRefinementSpecification()
            : this((IntegerPropertyExpression)null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The IntegerPropertyExpression for this refinement.</param>
        public IntegerRefinementSpecification(IntegerPropertyExpression property)
            : this(property, new List<BoundedValue<long>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The IntegerPropertyExpression for this refinement.</param>
        /// <param name="thresholds">The thresholds.</param>
        public IntegerRefinementSpecification(IntegerPropertyExpression property, ICollection<BoundedValue<long>> thresholds)
            : base(property, thresholds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The IntegerMultiValuePropertyExpression for this refinement.</param>
        public IntegerRefinementSpecification(IntegerMultiValuePropertyExpression property)
            : this(property, new List<BoundedValue<long>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The IntegerMultiValuePropertyExpression for this refinement.</param>
        /// <param name="thresholds">The thresholds.</param>
        public IntegerRefinementSpecification(IntegerMultiValuePropertyExpression property, ICollection<BoundedValue<long>> thresholds)
            : base(property, thresholds)
        {
        }
    }
}
