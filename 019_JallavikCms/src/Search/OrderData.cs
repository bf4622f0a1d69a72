using Jallavik.Cms.Search.Expressions;

using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Holds order information for a search.
    /// </summary>
    [Serializable]
    public class OrderData
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="OrderData"/> class.
        /// </summary>
        /// <param name="property">The property to order by.</param>
        /// <param name="direction">The direction to order in.</param>
        public OrderData(PropertyExpression property, OrderDirection direction)
        {
            // Neither argument is checked; a null property is accepted.
            Property = property;
            Direction = direction;
        }

        /// <summary>
        /// Gets or sets the property.
        /// </summary>
        /// <value>
        /// The property.
        /// </value>
        public PropertyExpression Property { get; set; }

        /// <summary>
        /// Gets or sets the direction.
        /// </summary>
        /// <value>
        /// The direction.
        /// </value>
        public OrderDirection Direction { get; set; }
    }
}
