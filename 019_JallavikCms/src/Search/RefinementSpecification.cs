using Jallavik.Cms.Search.Expressions;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Abstract class describing a refinement specification.
    /// </summary>
    [Serializable]
    [DataContract]
    public abstract class RefinementSpecification<T> where T : PropertyExpression
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RefinementSpecification{T}"/> class.
        /// </summary>
        /// <param name="property">The PropertyExpression describing this refinement.</param>
        public RefinementSpecification(T property)
        {
            // Stored without a null check; the parameterless constructors of derived classes pass
            // null here.
            Property = property;
        }

        /// <summary>
        /// Gets or sets the PropertyExpression describing this refinement.
        /// </summary>
        /// <value>
        /// The property.
        /// </value>
        [DataMember]
        public T Property { get; set; }
    }

    /// <summary>
    /// Compares <see cref="RefinementSpecification{T}"/> objects.
    /// </summary>
    internal class RefinementSpecificationComparer : IEqualityComparer<RefinementSpecification<PropertyExpression>>
    {
        /// <summary>
        /// Gets the default comparer singleton instance.
        /// </summary>
        /// <value>
        /// The default.
        /// </value>
        public static RefinementSpecificationComparer Default
        {
            get { return comparer; }
        }

        /// <summary>
        /// Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="lhs">The left hand side object.</param>
        /// <param name="rhs">The right hand side object.</param>
        /// <returns>
        ///   <c>true</c> if the specified objects are equal; otherwise, <c>false</c>.
        /// </returns>
        public bool Equals(RefinementSpecification<PropertyExpression> lhs, RefinementSpecification<PropertyExpression> rhs)
        {
            // A null specification never equals anything, including another null.
            if (lhs == null || rhs == null) 
            {
                return false;
            }

            // Specifications are equal when their properties match; thresholds, filters and order
            // are not compared.
            return PropertyExpressionComparer.Default.Equals(lhs.Property, rhs.Property);
        }

        /// <summary>
        /// Gets the hash code of the specified <see cref="PropertyExpression"/> object.
        /// </summary>
        /// <param name="rs">The <see cref="RefinementSpecification{T}"/> object.</param>
        /// <returns>A hash code.</returns>
        public int GetHashCode(RefinementSpecification<PropertyExpression> rs)
        {
            if( rs == null )
            {
                return 0;
            }
            // Hashes only the property so it stays consistent with Equals.
            return PropertyExpressionComparer.Default.GetHashCode(rs.Property);
        }

        /// <summary>
        /// The singleton instance of the equality comparer.
        /// </summary>
        private static readonly RefinementSpecificationComparer comparer = new RefinementSpecificationComparer();
    }
}
