        /*
         * Declares the enums used by the search UI: sort direction, the AND/OR combination of
         * taxonomy terms, text match operators, site search result types and user search modes.
         */
        using System;

using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Search.Models;

namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    /// Among these enums, only SortDirection is marked serializable.
    /// </summary>
    [Serializable]
    public enum SortDirection
    {
        Ascending,
        Descending
    }

    /// <summary>
    /// Enumerator that indicates if Taxonomy search is an AND or an OR expression.
    /// </summary>
    public enum TaxonomySearchType
    {
        And,
        Or
    }

    public enum TextOperator
    {
        /// <summary>
        /// Unselected is the zero value of TextOperator, so an uninitialised field reads as no
        /// operator chosen.
        /// </summary>
        Unselected,
        Contains,
        Equals,
        StartsWith
    }

    /// <summary>
    /// The values are explicit and not contiguous, and Office_Assets (101) is declared after
    /// Managed_Assets (102), so compare by value or name rather than by declaration order.
    /// </summary>
    public enum SiteSearchResultType
    {
        Content = 1,
        Forms = 2,
        Archive_Content = 3,
        Archive_Forms = 4,
        Library = 7,

        Managed_Assets = 102,
        Office_Assets = 101,
        Assets = 103,
        Multimedia = 104,
        Image_Assets = 106,

        /// <summary>
        /// Each archive asset value is its asset value plus 1000, for example Image_Assets 106 and
        /// Archive_Image_Assets 1106.
        /// </summary>
        Archive_Managed_Assets = 1102,
        Archive_Office_Assets = 1101,
        Archive_Multimedia = 1104,
        Archive_Image_Assets = 1106,

        Custom_Content = 9001,
        Custom_Forms = 9002,
        Custom_Documents = 9101,
        Custom_Images = 9106,
        Custom_MultiMedia = 9104,

        DiscussionTopic = 1111,
        CatalogEntry = 3333
    }

    public enum UserSearchType
    {
        None,
        Basic,
        Advanced,
        AllDirectory,
        DirectoryByLetter
    }
}
