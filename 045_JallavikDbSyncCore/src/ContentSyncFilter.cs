/*
 * Content flavour of BaseSyncFilter. Its default column names, content_id and content_language,
 * match ContentSyncFilterTemplate, so a clause built there can have its aliases and column names
 * replaced here. Generate only forwards to the base.
 */
namespace Jallavik.DbSync.Core
{
    class ContentSyncFilter : BaseSyncFilter<ContentSyncFilter>
    {
        internal override string Generate(string aliasName, string whereClause, string contentIdColumnName = null, string contentLanguageColumnName = null, string langAliasName = null)
        {
            return base.Generate(aliasName, whereClause, contentIdColumnName, contentLanguageColumnName, langAliasName);
        }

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
