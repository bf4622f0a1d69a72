namespace Jallavik.Cms.Content
{
    using Jallavik.Cms.Common;
    using System;

    /// <summary>
    /// Used for filtering library items by the properties specified by LibraryProperty, using criteria of the filter types specified.
    /// </summary>
    [Serializable]
    public class LibraryCriteria : Criteria<LibraryProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LibraryCriteria" /> class.
        /// </summary>
        public LibraryCriteria()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LibraryCriteria" /> class.
        /// </summary>
        /// <param name="orderByField">The order by field.</param>
        /// <param name="orderByDirection">The order by direction.</param>
        public LibraryCriteria(LibraryProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
}
