using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>Encapsulates the fields and sorting options for retrieving CatalogEntries.</summary>
    /// <seealso cref="ContentCriteria">ContentCriteria</seealso>
    public class CatalogEntryCriteria : Criteria<EntryProperty>
    {
        /// <summary>Create a default instance of CatalogEntryCriteria</summary>
        public CatalogEntryCriteria()
            : this(EntryProperty.Id, EkEnumeration.OrderByDirection.Ascending)
        { }

        /// <summary>Create an instance of CatalogEntryCriteria with custom result ordering</summary>
        /// <param name="entryProperty">Field to sort on</param>
        /// <param name="orderByDirection">Sort direction to order results</param>
        public CatalogEntryCriteria(EntryProperty entryProperty, EkEnumeration.OrderByDirection orderByDirection)
            : base(entryProperty, orderByDirection)
        { }
    }
}
