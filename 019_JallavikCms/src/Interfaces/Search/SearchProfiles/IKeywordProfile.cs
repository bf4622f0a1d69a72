namespace Jallavik.Cms.Interfaces.Search.SearchProfiles
{
    using System.Collections.Generic;

    /// <summary>
    /// Define a KeywordProfile
    /// </summary>
    public interface IKeywordProfile
    {
        /// <summary>
        /// The term to which this profile applies.
        /// </summary>
        string Term { get; set; }

        /// <summary>
        /// Promotions applied when a query contains this profile's term.
        /// </summary>
        ICollection<IPromotion> Promotions { get; set; }
    }
}
