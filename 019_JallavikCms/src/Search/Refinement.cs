using Jallavik.Cms.Search.Expressions;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Describes opaque refinement data.
    /// </summary>
    [Serializable]
    [DataContract]
    public class Refinement
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Refinement"/> class.
        /// </summary>
        public Refinement()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Refinement"/> class.
        /// </summary>
        /// <param name="property">The property data being refined.</param>
        /// <param name="data">A serialized instance of the refinement's Uri (as a string).</param>
        public Refinement(PropertyExpression property, string data)
        {
            // Neither argument is checked.
            Property = property;
            Data = data;
        }

        /// <summary>
        /// Gets the quantitative data describing this refinement element.
        /// </summary>
        /// <value>
        /// The property.
        /// </value>
        [DataMember]
        public PropertyExpression Property { get; set; }

        /// <summary>
        /// Gets a URL fragment that refines the results to this region.
        /// </summary>
        /// <value>
        /// The URL query string.
        /// </value>
        [DataMember]
        public string Data { get; set; }
    }

    /// <summary>
    /// Compares <see cref="Refinement"/> objects.
    /// </summary>
    internal class RefinementComparer : IEqualityComparer<Refinement>
    {
        /// <summary>
        /// Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="lhs">The left hand side object.</param>
        /// <param name="rhs">The right hand side object.</param>
        /// <returns>
        ///   <c>true</c> if the specified objects are equal; otherwise, <c>false</c>.
        /// </returns>
        public bool Equals(Refinement lhs, Refinement rhs)
        {
            // Refinements are equal when their properties match; Data is not compared, so two
            // refinements on one property with different data count as equal.
            return lhs != null && rhs != null && pComparer.Equals(lhs.Property, rhs.Property);
        }

        /// <summary>
        /// Gets the hash code of <see cref="Refinement"/> object.
        /// </summary>
        /// <param name="r">The <see cref="Refinement"/> object.</param>
        /// <returns>A hash code.</returns>
        public int GetHashCode(Refinement r)
        {
            if (r == null)
            {
                return 0;
            }
            return pComparer.GetHashCode(r.Property);
        }
        /// <summary>
        /// Each comparer creates its own PropertyExpressionComparer instead of using the shared
        /// default.
        /// </summary>
        PropertyExpressionComparer pComparer = new PropertyExpressionComparer();
    }
}
