/*
 * Builds IN filters from parallel lists of taxonomy ids and language ids against the taxonomy_id
 * and taxonomy_language_id columns. Both lists must hold the same number of integers for Create to
 * succeed.
 */
using System.Collections.Generic;

namespace Jallavik.DbSync.Core
{
    public class TaxonomySyncFilterTemplate : BaseSyncFilterTemplate
    {
        public TaxonomySyncFilterTemplate(List<string> taxonomyIds, List<string> taxonomyLanguages)
            : base(taxonomyIds, taxonomyLanguages) { }

        protected override string Column1Name
        {
            get
            {
                return "taxonomy_id";
            }
        }

        protected override string Column2Name
        {
            get
            {
                return "taxonomy_language_id";
            }
        }
    }
}
