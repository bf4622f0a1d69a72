/*
 * Builds IN filters from parallel lists of content ids and language ids against the content_id and
 * content_language columns. Both lists must hold the same number of integers for Create to
 * succeed.
 */
using System.Collections.Generic;

namespace Jallavik.DbSync.Core
{
    public class ContentSyncFilterTemplate : BaseSyncFilterTemplate
    {
        public ContentSyncFilterTemplate(List<string> contentIds, List<string> contentLanguages)
            : base(contentIds, contentLanguages) { }

        protected override string Column1Name
        {
            get
            {
                return "content_id";
            }
        }

        protected override string Column2Name
        {
            get
            {
                return "content_language";
            }
        }
    }
}
