using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Contains valid values for the SearchProvider.Type property.
    /// </summary>
    [Serializable]
    public class SearchProviderType
    {
        /// <summary>
        /// Values stored in SearchProvider.Type. The constructors use -1, which is outside this
        /// list.
        /// </summary>
        public const int MsSearchServer = 0;
    }
}
