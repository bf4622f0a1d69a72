using Jallavik.Cms.Search.Expressions;

using Jallavik.Cms.Framework.UI.MVC.Interfaces;
using Jallavik.Cms.Framework.UI.Models;

namespace Jallavik.Cms.Framework.UI.Search.Models
{
    /// <summary>
    /// An enumerator specifying the Search type
    /// </summary>
    public enum SearchMode
    {
        /// <summary>
        /// Basic Full Text Search
        /// </summary>
        Basic,
        /// <summary>
        /// Advanced Stemmed search
        /// </summary>
        Advanced,
    }
}
