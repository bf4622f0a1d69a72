/*
 * Product search controller. Views register through IController and pagers through IPageable.
 * Search then runs either a basic text query or a word-based advanced query, each with ordering
 * and refiners.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI
{
    public interface IProductSearchController : IController<IProductSearchView>, IPageable
    {
        void Search(string queryText, string advancedQueryText, SortableProperty orderBy, IEnumerable<Refinement> refiners);
        void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, string advancedQueryText,
           SortableProperty orderBy, IEnumerable<Refinement> refiners);
        void Initialize();
    }
}
