using Jallavik.Cms.Search.Expressions;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Describes a refinement identifiable by a double value.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DecimalRefinementSpecification : BoundedRefinementSpecification<PropertyExpression, double>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalRefinementSpecification"/> class.
        /// </summary>
        public DecimalRefinementSpecification()
            : this((DecimalPropertyExpression)null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The DecimalPropertyExpression for this refinement.</param>
        public DecimalRefinementSpecification(DecimalPropertyExpression property)
            : this(property, new List<BoundedValue<double>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The DecimalPropertyExpression for this refinement.</param>
        /// <param name="thresholds">The thresholds.</param>
        DecimalRefinementSpecification(DecimalPropertyExpression property, ICollection<BoundedValue<double>> thresholds)
            : base(property, thresholds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The DecimalPropertyExpression for this refinement.</param>
        public DecimalRefinementSpecification(DecimalMultiValuePropertyExpression property)
            : this(property, new List<BoundedValue<double>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The DecimalPropertyExpression for this refinement.</param>
        /// <param name="thresholds">The thresholds.</param>
        public DecimalRefinementSpecification(DecimalMultiValuePropertyExpression property, ICollection<BoundedValue<double>> thresholds)
            : base(property, thresholds)
        {
        }
    }
}
