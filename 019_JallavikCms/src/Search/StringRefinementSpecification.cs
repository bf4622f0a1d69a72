using Jallavik.Cms.Search.Expressions;

using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Describes a refinement identifiable by a string value.
    /// </summary>
    [Serializable]
    [DataContract]
    public class StringRefinementSpecification : RefinementSpecification<PropertyExpression>
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="StringRefinementSpecification"/> class.
        /// </summary>
        public StringRefinementSpecification()
            : this((StringPropertyExpression)null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The StringPropertyExpression that identifies this refinement.</param>
        public StringRefinementSpecification(StringPropertyExpression property)
            : this(property, null, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The StringPropertyExpression that identifies this refinement.</param>
        /// <param name="filter">The filter statement for the result.</param>
        StringRefinementSpecification(StringPropertyExpression property, string filter)
            : this(property, filter, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The StringPropertyExpression that identifies this refinement.</param>
        /// <param name="order">The OrderData to define the ordering of the results.</param>
        StringRefinementSpecification(StringPropertyExpression property, RefinementOrderData order)
            : this(property, null, order)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The StringPropertyExpression that identifies this refinement.</param>
        /// <param name="filter">The filter statement for the result.</param>
        /// <param name="order">The OrderData to define the ordering of the results.</param>
        StringRefinementSpecification(StringPropertyExpression property, string filter, RefinementOrderData order)
            : base(property)
        {
            // Filter and order are stored unchecked; both may be null.
            Filter = filter;
            Order = order;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The StringPropertyExpression that identifies this refinement.</param>
        public StringRefinementSpecification(StringMultiValuePropertyExpression property)
            : this(property, null, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The StringPropertyExpression that identifies this refinement.</param>
        /// <param name="filter">The filter statement for the result.</param>
        StringRefinementSpecification(StringMultiValuePropertyExpression property, string filter)
            : this(property, filter, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The StringPropertyExpression that identifies this refinement.</param>
        /// <param name="order">The OrderData to define the ordering of the results.</param>
        StringRefinementSpecification(StringMultiValuePropertyExpression property, RefinementOrderData order)
            : this(property, null, order)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringRefinementSpecification"/> class.
        /// </summary>
        /// <param name="property">The StringPropertyExpression that identifies this refinement.</param>
        /// <param name="filter">The filter statement for the result.</param>
        /// <param name="order">The OrderData to define the ordering of the results.</param>
        StringRefinementSpecification(StringMultiValuePropertyExpression property, string filter, RefinementOrderData order)
            : base(property)
        {
            // Filter and order are stored unchecked; both may be null.
            Filter = filter;
            Order = order;
        }

        #endregion Constructors

        #region Fields

        /// <summary>
        /// Gets or sets the filter string.
        /// </summary>
        /// <value>
        /// The filter.
        /// </value>
        [DataMember]
        string Filter { get; set; }

        /// <summary>
        /// Gets or sets the order data.
        /// </summary>
        /// <value>
        /// The order.
        /// </value>
        [DataMember]
        RefinementOrderData Order { get; set; }

        #endregion Fields
    }
}
