/*
 * Builds the taxonomy-sync query for a table through its ITaxonomySyncQueryBuilder, looked up by
 * lower-cased table name in the lookup the base constructor fills.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    public class TaxonomySyncQueryBuilder : BaseSyncEntityQueryBuilder<ITaxonomySyncQueryBuilder>
    {
        public TaxonomySyncQueryBuilder(string dbVersion, Jallavik.FileSync.Common.CmsVersion? siteVersion)
            : base("Taxonomy", dbVersion, siteVersion)
        {
        }

        public string GenerateTaxonomySyncQuery(string tableName, string selectStatement, string taxonomyIdFilter)
        {
            try
            {
                return GetQueryBuilder(tableName.ToLower(), true).GenerateTaxonomySyncQuery(selectStatement, taxonomyIdFilter);
            }
            catch (TableNotHandledForSyncException)
            {
                // Runs only when the table has no builder. After the select statement is logged,
                // the exception propagates unchanged.
                ConsoleWriter.WriteLine("info", string.Format("The Select Statement is: {0}", selectStatement));
                throw;
            }
        }
    }
}
