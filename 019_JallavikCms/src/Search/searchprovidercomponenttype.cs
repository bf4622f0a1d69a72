using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Contains valid values for the SearchProviderComponent.Type property.
    /// </summary>
    [Serializable]
    public class SearchProviderComponentType
    {
        /// <summary>
        /// Values stored in SearchProviderComponent.Type, which stays an int, so these must not be
        /// renumbered once persisted.
        /// </summary>
        public const int Content = 0;
        public const int Query = 1;
    }
}
