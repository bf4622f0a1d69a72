using Jallavik.Cms.Search.Expressions;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Holds information on returned refinements from a search.
    /// </summary>
    [Serializable]
    [DataContract]
    public class RefinementInfo
    {
        /// <summary>
        /// The refined property.
        /// </summary>
        protected PropertyExpression property;

        /// <summary>
        /// The refinement specification.
        /// </summary>
        protected RefinementSpecification<PropertyExpression> specification;

        /// <summary>
        /// The refinements.
        /// </summary>
        protected List<Refinement> refinements;

        /// <summary>
        /// Gets or sets the specification.
        /// </summary>
        /// <value>
        /// The specification.
        /// </value>
        [DataMember]
        public RefinementSpecification<PropertyExpression> Specification
        {
            get { return specification; }
            set { specification = value; }
        }

        /// <summary>
        /// Gets the refinements.
        /// </summary>
        /// <value>
        /// The refinements.
        /// </value>
        [DataMember]
        public List<Refinement> Refinements
        {
            get { return refinements; }
            private set { refinements = value; }
        }

        /// <summary>
        /// Gets or sets the property.
        /// </summary>
        /// <value>
        /// The property.
        /// </value>
        [DataMember]
        public PropertyExpression Property
        {
            get { return property; }
            private set { property = value; }
        }

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="RefinementInfo"/> class.
        /// </summary>
        public RefinementInfo()
        {
            // Starts with an empty list, so Refinements is never null after this constructor,
            // while Property and Specification stay null.
            Refinements = new List<Refinement>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RefinementInfo"/> class.
        /// </summary>
        /// <param name="specification">The refinement specification.</param>
        /// <exception cref="ArgumentNullException">Thrown when the specification parameter is null.</exception>
        public RefinementInfo(RefinementSpecification<PropertyExpression> specification)
        {
            if (specification == null)
            {
                // The message text is passed as the parameter name argument, because the
                // single-string ArgumentNullException constructor takes a parameter name.
                throw new ArgumentNullException("The argument 'specification' cannot be null.");
            }

            Refinements = new List<Refinement>();

            Specification = specification;
            // Property is copied from the specification once; changing Specification.Property
            // afterwards does not update it.
            Property = specification.Property;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RefinementInfo"/> class.
        /// </summary>
        /// <param name="refinement">The refinement.</param>
        public RefinementInfo(Refinement refinement)
            : this(new List<Refinement> { refinement })
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RefinementInfo"/> class.
        /// </summary>
        /// <param name="refinements">The refinements.</param>
        /// <exception cref="ArgumentNullException">Thrown when the refinements parameter is null.</exception>
        /// <exception cref="ArgumentException">
        /// Thrown when the refinements parameter is an empty collection or contains refinement data for multiple properties.
        /// </exception>
        public RefinementInfo(List<Refinement> refinements)
        {
            if (refinements == null)
            {
                throw new ArgumentNullException("The argument 'refinements' cannot be null.");
            }

            if (refinements.Count == 0)
            {
                throw new ArgumentException("The argument 'refinements' cannot be an empty collection.");
            }

            // The first refinement defines the property, and every other entry must match it under
            // PropertyExpressionComparer, for example two refinements on the same property pass
            // and one on a different property throws.
            Property = refinements.First().Property;
            if (!refinements.All(r => PropertyExpressionComparer.Default.Equals(Property, r.Property)))
            {
                throw new ArgumentException("Refinement collection can only contain data for a single refinement property.");
            }

            // The caller's list is kept as is rather than copied, so later changes to it show up
            // here.
            Refinements = refinements;
        }

        #endregion Constructors
    }

    /// <summary>
    /// Compares <see cref="RefinementInfo"/> objects.
    /// </summary>
    internal class RefinementInfoComparer : IEqualityComparer<RefinementInfo>
    {
        /// <summary>
        /// Gets the default comparer singleton instance.
        /// </summary>
        /// <value>
        /// The default.
        /// </value>
        public static RefinementInfoComparer Default
        {
            get { return comparer; }
        }

        /// <summary>
        /// Compares the specified left hand side.
        /// </summary>
        /// <param name="lhs">The left hand side.</param>
        /// <param name="rhs">The right hand side.</param>
        /// <returns>
        ///   <c>true</c> if ... is equal; otherwise, <c>false</c>.
        /// </returns>
        public bool Equals(RefinementInfo lhs, RefinementInfo rhs)
        {
            // An instance with neither refinements nor a specification never equals anything, not
            // even itself.
            if (lhs == null || rhs == null || (lhs.Refinements == null && lhs.Specification == null) || (rhs.Refinements == null && rhs.Specification == null))
            {
                return false;
            }

            // Two instances are equal when their properties match; their refinement lists and
            // specifications are not compared.
            return PropertyExpressionComparer.Default.Equals(lhs.Property, rhs.Property);
        }

        /// <summary>
        /// Gets the hash code of the specified <see cref="RefinementInfo"/> object.
        /// </summary>
        /// <param name="ri">The <see cref="RefinementInfo"/> object.</param>
        /// <returns>A hash code.</returns>
        public int GetHashCode(RefinementInfo ri)
        {
            if( ri == null )
            {
                return 0;
            }
            // Hashes only the property, matching Equals so equal instances hash alike.
            return PropertyExpressionComparer.Default.GetHashCode(ri.Property);
        }

        /// <summary>
        /// The singleton instance of the equality comparer.
        /// </summary>
        private static readonly RefinementInfoComparer comparer = new RefinementInfoComparer();
    }
}
