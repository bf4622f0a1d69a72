using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Values are fixed and not contiguous, so stored favorites depend on 0 and 5.
    /// </summary>
    public enum FavoriteType
    {
        Content = 0,
        Url = 5,

        // The name part 009 (community) gives a link favorite.
        FavoriteLink = Url
    }

    public enum FavoriteItemProperty
    {
        /// <summary>
        /// The first member is lowercase, so name-based lookups must match it exactly.
        /// </summary>
        id,
        FavoriteTaxonomyId,
        FavoriteType,
        ObjectId,
        Title,
        Url,
        Description,
        UserId,

        // The names part 009 (community) gives these properties.
        Id = id,
        ObjectType = FavoriteType,
        TaxonomyId = FavoriteTaxonomyId
    }

    #region GroupBy
    /// <summary>
    /// The grouping function of one or more columns.
    /// </summary>
    public enum GroupByOperation
    {
        /// <summary>
        /// Group by no operation.
        /// </summary>
        None = 0,

        /// <summary>
        /// Group by sum function.
        /// </summary>
        Sum = 1
    }
    #endregion 
}
